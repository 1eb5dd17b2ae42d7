using System;
using System.IO;
using System.Xml;

namespace TORVATRA.Driver.Common.IndexOperation.Updaters
{
    /// <summary>
    /// A Service class
    /// </summary>
    public class MainIndexInfoUpdater : IUpdater
    {
        private const string TYPE_NODE = "/Types";
        private const string ID_ATTRIBUTE = "Id";
        private const string VERSION_ATTRIBUTE = "Version";

        private string _id = string.Empty;
        private string _version = string.Empty;

        /// <summary>
        /// Main Indexinfo updater class ctor.
        /// </summary>
        /// <param name="indexId">Index Id</param>
        /// <param name="indexVersion">Index version</param>
        public MainIndexInfoUpdater(string indexId, string indexVersion)
            : base()
        {
            _id = indexId;
            _version = indexVersion;
        }

        /// <summary>
        /// Update the main index file info.
        /// </summary>
        /// <param name="fileStream">the file stream</param>
        public void Update(Stream fileStream)
        {
            try
            {
                XmlDocument document = new XmlDocument();

                // Load reads from the current position; the stream must be both readable and
                // writable for the rewrite below.
                document.Load(fileStream);

                if (!string.IsNullOrEmpty(_id))
                {
                    // An empty id or version leaves that attribute unchanged; a missing attribute is
                    // added (an index may carry no Id); a missing node throws, and the exception
                    // reaches the caller, leaving the file untouched.
                    ((XmlElement)document.SelectSingleNode(TYPE_NODE)).SetAttribute(ID_ATTRIBUTE, _id);
                }

                if (!string.IsNullOrEmpty(_version))
                {
                    ((XmlElement)document.SelectSingleNode(TYPE_NODE)).SetAttribute(VERSION_ATTRIBUTE, _version);
                }

                // Truncating before Save stops a shorter document from leaving stale bytes of the
                // old one at the end.
                fileStream.SetLength(0);
                document.Save(fileStream);
            }
            catch
            {
                throw;
            }
        }
    }
}
