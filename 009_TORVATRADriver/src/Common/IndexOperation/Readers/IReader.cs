using System.Linq;
using System.IO;

namespace TORVATRA.Driver.Common.IndexOperation.Readers
{
    /// <summary>
    /// Reads index data from a stream positioned at the start of the document.
    /// </summary>
    public interface IReader
    {
        /// <summary>
        /// read data from data document
        /// </summary>
        /// <param name="data">the data document</param>
        void ReadData(Stream data);
    }
}
