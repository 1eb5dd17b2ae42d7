using System;
using System.Xml;
using System.IO;

namespace TORVATRA.Driver.Common.IndexOperation.Readers
{
    /// <summary>
    /// A Service class
    /// </summary>
    public class MainIndexInfoReader : IReader
    {
        private string _id = string.Empty;
        private string _version = string.Empty;

        /// <summary>
        /// Gets or sets the id of the main index.
        /// </summary>
        public string Id
        {
            get { return _id; }
            set { _id = value; }
        }

        /// <summary>
        /// Gets or sets the version of the main index.
        /// </summary>
        public string Version
        {
            get { return _version; }
            set { _version = value; }
        }

        /// <summary>
        /// Read the data in data document.
        /// </summary>
        /// <param name="documentStream">the data document</param>
        public void ReadData(Stream documentStream)
        {
            XmlReader reader = null;

            try
            {
                XmlReaderSettings settings = new XmlReaderSettings();
                settings.IgnoreWhitespace = true;

                reader = XmlReader.Create(documentStream, settings);

                // The first Read reaches the XML declaration and the second reaches the root
                // element, so this assumes the file starts with a declaration followed by the
                // Types element.
                reader.Read();
                reader.Read();

                // GetAttribute returns null for a missing attribute, so these fields can become
                // null.
                _version = reader.GetAttribute("Version");
                _id = reader.GetAttribute("Id");
            }
            catch (XmlException)
            {
            }
            finally
            {
                if (reader != null && reader.ReadState != ReadState.Closed)
                {
                    reader.Close();
                    reader = null;
                }
            }
        }
    }
}
