using System;
using System.Linq;
using TORVATRA.Driver.Common.IndexOperation.Readers;
using TORVATRA.Driver.Common.IndexOperation.Updaters;
using System.IO;

namespace TORVATRA.Driver.Common.IndexOperation
{
    /// <summary>
    /// A Service class
    /// </summary>
    public class MainIndexData : IndexData
    {
        /// <summary>
        /// read information from an index
        /// </summary>
        public Stream xmlDataDocument
        {
            get;
            set;
        }

        /// <summary>
        /// Main index data class ctor.
        /// </summary>
        /// <param name="mainIndexPath">The main index path.</param>
        public MainIndexData(string mainIndexPath)
            : this(mainIndexPath, FileMode.Open, FileAccess.Read)
        {
        }

        /// <summary>
        /// Main index data class ctor.
        /// </summary>
        /// <param name="mainIndexPath">The main index path.</param>
        public MainIndexData(string mainIndexPath, FileAccess accessMode)
            : this(mainIndexPath, FileMode.Open, accessMode)
        {
        }

        /// <summary>
        /// Main index data class ctor.
        /// </summary>
        /// <param name="mainIndexPath">The main index path.</param>
        public MainIndexData(string mainIndexPath, FileMode fileMode, FileAccess accessMode)
        {
            // The stream stays open for the life of this object and is closed only by Dispose; the
            // one-argument constructor opens it read-only, so Update would fail on it.
            xmlDataDocument = new FileStream(mainIndexPath, fileMode, accessMode);
        }

        /// <summary>
        /// read data from index
        /// </summary>
        /// <param name="reader">Reader class implemantation</param>
        public override void Read(IReader reader)
        {
            // Read and Update both share this one stream and start from its current position, so a
            // second operation may need the position reset first.
            reader.ReadData(xmlDataDocument);
        }

        /// <summary>
        /// update data in index
        /// </summary>
        /// <param name="updater">Updater class implemantation</param>
        public override void Update(IUpdater updater)
        {
            updater.Update(xmlDataDocument);
        }

        /// <summary>
        /// Performs application-defined tasks associated with freeing, releasing, or resetting unmanaged resources.
        /// </summary>
        public override void Dispose()
        {
            if (xmlDataDocument != null)
            {
                // The stream is not set to null, so a later Read or Update hits a closed stream.
                xmlDataDocument.Close();
            }

            GC.SuppressFinalize(this);
        }
    }
}
