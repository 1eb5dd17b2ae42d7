using System.IO;

namespace TORVATRA.Driver.Common.IndexOperation.Updaters
{
    /// <summary>
    /// Interface for update operation of an index file.
    /// </summary>
    public interface IUpdater
    {
        /// <summary>
        /// Update the index file.
        /// </summary>
        /// <param name="fileStream">the filestream</param>
        void Update(Stream fileStream);
    }
}
