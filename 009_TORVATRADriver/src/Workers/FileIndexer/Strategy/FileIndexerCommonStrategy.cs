/*
 * Rebuilds an XML index of element types next to a given index file path. Index first empties the
 * directory that will hold the index file, or creates it. It then writes a Types root with a
 * version and an id. For each element that is an IType, it adds a Type entry with its languages.
 * WriteDetails writes a per-type details file into a protocol subfolder, WriteDescription copies
 * description files, and progress goes to the owning background operation. A cancellation request
 * deletes the whole index directory and stops.
 */
using System;
using Melrovex.Globalization;
using System.Collections.ObjectModel;
using System.IO;
using System.Reflection;
using System.Text;
using System.Xml;
using Melrovex.Common;
using TORVATRA.Driver.Abstract;
using TORVATRA.Driver.Common;
using TORVATRA.Driver.Element;
using TORVATRA.Driver.Interface;
using TORVATRA.Driver.Workers.Interface;
using TORVATRA.Driver.Workers.Interface.Strategy;
using TORVATRA.Logger;

namespace TORVATRA.Driver.Workers.FileIndexer.Strategy
{
    /// <summary>
    /// The index strategy with common handling.
    /// </summary>
    public class FileIndexerCommonStrategy : AbstractFileIndexerStrategy, IIndexStrategy
    {
        #region Constructor

        /// <summary>
        /// The owner is what Index later polls for cancellation and reports progress to.
        /// </summary>
        public FileIndexerCommonStrategy(string rootDirectory, BackgroundOperation owner)
            : base(rootDirectory, owner)
        {
        }

        #endregion

        #region Methods

        /// <inheritdoc />
        public void Index(string indexFilePath, string indexId, string indexVersion,
            ReadOnlyCollection<IElement> elementList)
        {
            if (elementList == null)
                throw new ArgumentNullException("elementList");

            DirectoryInfo indexDirectory = new DirectoryInfo(Path.GetDirectoryName(indexFilePath));

            // Empty index Directory
            if (indexDirectory.Exists)
            {
                // Files that appear in the description file list are kept only when they sit
                // directly in the index directory; same-named files in subfolders are deleted.
                FileInfo[] fileInfos = indexDirectory.GetFiles("*.*", SearchOption.AllDirectories);
                var listOfDescriptionFiles = Commons.GetDescriptionsFileNames();
                foreach (FileInfo file in fileInfos)
                {
                    if (listOfDescriptionFiles.Contains(file.Name) &&
                        string.Equals(indexDirectory.Name, file.Directory.Name))
                        continue;

                    // FileInfo.Delete throws on a read-only file, so the flag is cleared first.
                    if (file.IsReadOnly)
                        file.IsReadOnly = false;

                    file.Delete();
                }
                // Subfolders, such as the protocol folders from an earlier run, are removed
                // recursively, leaving only the kept description files.
                foreach (var di in indexDirectory.GetDirectories())
                    di.Delete(true);
            }
            else
                indexDirectory.Create();

            FileStream fileStream = null;
            XmlWriter xmlWriter = null;
            try
            {
                // FileMode.Create truncates an existing index file rather than appending.
                fileStream = new FileStream(indexFilePath, FileMode.Create);
                xmlWriter = new XmlTextWriter(fileStream, Encoding.UTF8);
                xmlWriter.WriteStartDocument();
                xmlWriter.WriteStartElement("Types");

                // An empty or null version falls back to the version of the executing assembly.
                if (!string.IsNullOrEmpty(indexVersion))
                    xmlWriter.WriteAttributeString("Version", indexVersion);
                else
                    xmlWriter.WriteAttributeString("Version", Assembly.GetExecutingAssembly().GetName().Version.ToString());

                // Without a caller-supplied id, every call produces a new GUID, so repeated runs
                // get different ids.
                string id = string.IsNullOrEmpty(indexId) ? Guid.NewGuid().ToString() : indexId;
                xmlWriter.WriteAttributeString("Id", id);

                int element = 0;
                foreach (IElement iElement in elementList)
                {
                    // Check for Cancel
                    if (Owner.CancellationPending)
                    {
                        // The writer is closed before the directory is deleted so its open file
                        // handle does not block deletion; no partial index is left behind.
                        xmlWriter.Close();
                        IOServices.DeleteDirectory(Path.GetDirectoryName(indexFilePath));
                        return;
                    }

                    // Elements that are not IType get no Type entry but still trigger the
                    // description copy and a progress report.
                    var type = iElement as IType;
                    if (type != null)
                    {
                        xmlWriter.WriteStartElement("Type");
                        xmlWriter.WriteAttributeString("Name", type.Name);
                        xmlWriter.WriteAttributeString("Protocol", type.Protocol);
                        if (type.Suppliers != null)
                            xmlWriter.WriteAttributeString("Suppliers", type.Suppliers);

                        bool isFoundtLanJsonInAS103 = false;
                        long sizeOfLandeInASDuplicate = 0;
                        foreach (Language language in type.AvalibleLanguagesAsReadOnly)
                        {
                            xmlWriter.WriteStartElement("Lang");
                            xmlWriter.WriteAttributeString("Name", language.Name);
                            xmlWriter.WriteAttributeString("Size", language.Size.ToString());
                            xmlWriter.WriteEndElement();

                            // Names are compared lower-cased, so "DE" and "de" both match; if
                            // several match, the last one's size wins.
                            if (language.Name.ToLower().Equals("de"))
                                sizeOfLandeInASDuplicate = language.Size;

                            if (language.Name.ToLower().Equals("en"))
                                isFoundtLanJsonInAS103 = true;
                        }
                        // For the exact protocol string "IEC870-5-103", a missing "en" is
                        // substituted from "de". Example: languages de (1200) and fr (800) add an
                        // extra Lang with Name "en", Size "1200" and Using "de". If de has size 0
                        // or "en" exists, nothing is added.
                        if (!isFoundtLanJsonInAS103 && sizeOfLandeInASDuplicate != 0 && type.Protocol.Equals("IEC870-5-103"))
                        {
                            xmlWriter.WriteStartElement("Lang");
                            xmlWriter.WriteAttributeString("Name", "en");
                            xmlWriter.WriteAttributeString("Size", sizeOfLandeInASDuplicate.ToString());
                            xmlWriter.WriteAttributeString("Using", "de");
                            xmlWriter.WriteEndElement();
                        }
                        isFoundtLanJsonInAS103 = false;
                        sizeOfLandeInASDuplicate = 0;
                        // Details go to a separate file, so this call does not affect the main
                        // writer and can run while the Type element is still open.
                        WriteDetails(Path.GetDirectoryName(indexFilePath), type);
                        xmlWriter.WriteEndElement();
                    }
                    // This runs once per element, but files that already exist are not copied
                    // again, so only the first call copies anything.
                    WriteDescription(indexDirectory.FullName);
                    // The count includes every element, not only types; for the third of ten
                    // elements the message reads like "Indexed 3 Of 10 Types" in the current
                    // resource language.
                    var details = string.Format("{0} {1} {2} {3} {4}",
                        LanguageResources.GetString("Indexed").Trim(),
                        ++element,
                        LanguageResources.GetString("Of").Trim(),
                        elementList.Count,
                        LanguageResources.GetString("Types").Trim());
                    // A percentage of -1 passes only the text, not a numeric progress value.
                    Owner.ReportProgress(-1, details);

                }
                xmlWriter.WriteEndElement();
                xmlWriter.WriteEndDocument();
            }
            catch (Exception e)
            {
                // Errors are logged at debug level and rethrown, so the caller sees the failure.
                TORVATRALog.Debug(e.ToString());
                // A bare throw keeps the original stack trace.
                throw;
            }
            finally
            {
                // The finally block also runs after the cancel path's early return.
                if (xmlWriter != null)
                    xmlWriter.Close();
                if (fileStream != null)
                    fileStream.Dispose();
            }
        }

        /// <summary>
        /// Writes the details of the type into a xml document.
        /// </summary>
        /// <param name="indexDirectory">Index document directory.</param>
        /// <param name="type">Document type.</param>
        private void WriteDetails(string indexDirectory, IType type)
        {
            // Details files are grouped by protocol under the index directory, which matches the
            // subfolders Index deletes on the next run.
            var path = Path.Combine(indexDirectory, type.Protocol);
            XmlTextWriter detailsWriter = null;
            try
            {
                if (!Directory.Exists(path))
                    Directory.CreateDirectory(path);

                // The file is named after the type, and XmlTextWriter replaces any existing file
                // with that name.
                detailsWriter = new XmlTextWriter(Path.Combine(path, type.Name + ".xml"), Encoding.UTF8);
                detailsWriter.WriteStartDocument();
                // Spaces are stripped because XML element names cannot contain them.
                detailsWriter.WriteStartElement(type.Name.Replace(" ", string.Empty));
                // Every model file must derive from AbstractModelFile, or the cast throws
                // InvalidCastException; errors here reach Index's catch block.
                foreach (IModelFile iDetail in type.ModelFilesAsReadOnly)
                    ((AbstractModelFile)iDetail).WriteXml(detailsWriter);

                detailsWriter.WriteEndElement();
            }
            finally
            {
                if (detailsWriter != null)
                    detailsWriter.Close();
            }
        }

        /// <summary>
        /// Copies the description files into the index directory.
        /// </summary>
        /// <param name="indexPath">Directory of index file</param>
        private void WriteDescription(string indexPath)
        {
            // The source is the IndexPath folder under the common folder, not the index directory.
            var descriptionDir = new DirectoryInfo(Path.Combine(Melrovex.Common.Environment.GetFolderPath(MelrovexFolder.Common), Commons.IndexPath));
            try
            {
                foreach (var file in descriptionDir.GetFiles("descriptions*.xml"))
                {
                    var destinationPath = Path.Combine(indexPath, Path.GetFileName(file.FullName));
                    // Existing copies are never overwritten, so the description files kept during
                    // cleanup stay unchanged.
                    if (!File.Exists(destinationPath))
                        File.Copy(file.FullName, destinationPath);
                }
            }
            catch
            {
                // ignored
            }
        }

        #endregion
    }
}
