using System;
using System.IO;
using System.Linq;
using System.Xml;
using System.Xml.Serialization;
using Melrovex.DescriptionReader;
using Melrovex.DescriptionReader.Data;
using Melrovex.DescriptionReader.Exceptions;

namespace Melrovex.DescriptionReader
{
    /// <summary>
    /// This is a class for Parsing of Text/Xml File.
    /// </summary>
    public static class DescriptionFileReader
    {
        [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
        static GroupContainer mContainer;
        /// <summary>
        /// This is  used to check the reason for the failure of Parsing the Xml/text file.
        /// </summary>
        public static DescriptionReaderErrorType LastError;

        /// <summary>
        /// This is used to evaluate whether it can write to the file.
        /// </summary>
        public static bool CannotWriteToFile;

        /// <summary>
        ///  This property is used to get the read content of Xml/Text file.
        /// </summary>
        public static GroupContainer Container
        {
            get { return mContainer; }
        }

        /// <summary>
        /// This method is used to Read and store the text file Contents.
        /// </summary>
        /// <param name="filePath"> The target file.</param>
        /// <returns>This method returns the GroupContainer class which holds the content of text file. </returns>
        public static GroupContainer GetGroupsFromTextFile(string filePath)
        {
            LastError = DescriptionReaderErrorType.None;
            if (string.IsNullOrEmpty(filePath))
            {
                throw new ArgumentNullException("filePath");
            }

            StreamReader reader = null;
            try
            {
                reader = new StreamReader((Stream)new FileStream(filePath, FileMode.Open, FileAccess.Read));
                var line = string.Empty;
                // The container is replaced before parsing, so a file that fails part-way leaves
                // Container holding the groups read so far while this method returns null.
                mContainer = new GroupContainer();
                // The version of a text-built container is the current date, so it carries no
                // version from the file itself.
                mContainer.Version = DateTime.Today.ToUniversalTime().ToShortDateString();
                mContainer.GroupList = new System.Collections.Generic.List<Data.Group>();
                Group group = null;
                GroupType groupType = null;
                string description = null;
                int start = -1, index = -1;

                while (!reader.EndOfStream)
                {
                    //Reading Groups In Text File.
                    line = reader.ReadLine();
                    // The first line of each block is the group name; the lines after it, up to a
                    // blank line or end of file, are its types.
                    group = new Data.Group(line.Trim());
                    line = reader.ReadLine();
                    //Reading Types in Groups.
                    while (!string.IsNullOrEmpty(line))
                    {
                        // Name and description are split at the first double space, so a type line
                        // without two spaces in a row throws and fails the whole file as
                        // GenralError.
                        string name = line.Substring(0, line.IndexOf("  ")).Trim();
                        // The description keeps everything from the double space on, trimmed; for
                        // "Foo  Bar [x] baz" it becomes "Bar [x] baz" before the bracket removal.
                        description = line.Substring(line.IndexOf("  ")).Trim();
                        start = description.IndexOf('[');
                        index = description.IndexOf(']');
                        // Only the first bracketed span is removed, and only when ']' comes after
                        // '['; "Bar [x] baz" becomes "Bar  baz" with the inner spaces left as they
                        // are.
                        if (start >= 0 && index > start && index < description.Length)
                        {
                            description = description.Remove(start, index - start + 1);
                        }
                        groupType = new GroupType(name, description);
                        group.TypesList.Add(groupType);
                        line = reader.ReadLine();
                    }
                    // A group is added even when it has no types, for example when a group line is
                    // followed directly by a blank line.
                    mContainer.GroupList.Add(group);
                }
                // Every caller-visible result sets LastError: None on success, otherwise the
                // category of the exception caught below.
                LastError = DescriptionReaderErrorType.None;
                return mContainer;
            }
            catch (XmlException ex)
            {
                Logger.Debug(ex.ToString());
                LastError = DescriptionReaderErrorType.XmlError;
                return null;
            }
            catch (InvalidOperationException invalidOpEx)
            {
                Logger.Debug(invalidOpEx.ToString());
                LastError = DescriptionReaderErrorType.InvalidOperation;
                return null;
            }
            catch (Exception e)
            {
                Logger.Debug(e.ToString());
                LastError = DescriptionReaderErrorType.GenralError;
                return null;
            }
            finally
            {
                if (reader != null)
                {
                    reader.Close();
                    reader = null;
                }
            }
        }

        /// <summary>
        /// This method is used to get the Xml file contents. 
        /// </summary>
        /// <param name="filePath">The target file.</param>
        /// <returns>This method returns the Grouped element that holds the content of the Xml file.</returns>
        public static GroupContainer GetGroupsFromXMLFile(string filePath)
        {
            LastError = DescriptionReaderErrorType.None;
            if (string.IsNullOrEmpty(filePath))
            {
                throw new ArgumentNullException("filePath");
            }

            FileStream fstream = null;
            try
            {
                // A missing file is reported as GenralError with no exception and no log entry.
                if (!File.Exists(filePath))
                {
                    LastError = DescriptionReaderErrorType.GenralError;
                    return null;
                }
                //Open a filestream to read from a file.
                fstream = new FileStream(filePath, FileMode.Open, FileAccess.Read);
                // The stream is disposed in the finally block only after deserialization has run,
                // so the result never depends on an open file.
                return GetGroupsFromXMLStream(fstream);
            }
            catch (Exception e)
            {
                Logger.Debug(e.ToString());
                LastError = DescriptionReaderErrorType.GenralError;
            }
            finally
            {
                if (fstream != null)
                {
                    fstream.Dispose();
                }
            }
            return null;
        }

        /// <summary>
        /// This method is used to Read and store the Xml stream content. 
        /// </summary>
        /// <param name="stream"> The target xml file content.</param>
        /// <returns>This method returns the Grouped element that holds the content of the Xml Stream content.</returns>
        public static GroupContainer GetGroupsFromXMLStream(Stream stream)
        {
            LastError =DescriptionReaderErrorType.None;
            if (stream == null)
            {
                throw new ArgumentNullException("fstream");
            }

            try
            {
                var xmlSerializer = new XmlSerializer(typeof(GroupContainer));
                //read the file using deserialization.
                mContainer = xmlSerializer.Deserialize(stream) as GroupContainer;
                // On failure mContainer keeps its previous value, because the assignment never
                // happens.
                return mContainer;
            }
            catch (XmlException ex)
            {
                Logger.Debug(ex.ToString());
                LastError = DescriptionReaderErrorType.XmlError;
            }
            catch (InvalidOperationException invalidOpEx)
            {
                Logger.Debug(invalidOpEx.ToString());
                LastError= DescriptionReaderErrorType.InvalidOperation;
            }
            catch (Exception e)
            {
                Logger.Debug(e.ToString());
                LastError= DescriptionReaderErrorType.GenralError;
            }

            return null;
        }

        /// <summary>
        /// This method is used to Write to a Xml File.
        /// </summary>
        /// <param name="filePath"> The target file.</param>
        public static void WriteGroupXMLFile(string filePath)
        {
            // Writes whatever was loaded last; if nothing was loaded, or the last load failed
            // before any assignment, this may be null.
            WriteGroupXMLFile(filePath, mContainer);
        }

        /// <summary>
        /// This method is used to write a  Grouped element into a Xml file.
        /// </summary>
        /// <param name="filePath"></param>
        /// <param name="container"></param>
        /// <exception cref="ArgumentNullException">Filepath is null</exception>
        public static void WriteGroupXMLFile(string filePath, GroupContainer container)
        {
            if (string.IsNullOrEmpty(filePath))
            {
                throw new ArgumentNullException("filePath");
            }

            FileStream fstream = null;
            try
            {
                var xmlSerializer = new XmlSerializer(typeof(GroupContainer));
                //write the file using serialization.
                fstream = new FileStream(filePath, FileMode.Create);
                xmlSerializer.Serialize(fstream, container);
                // CannotWriteToFile is only updated here, so it reflects the most recent write
                // attempt alone.
                CannotWriteToFile = false;//Successfully completed
            }
            catch (Exception e)
            {
                Logger.Debug(e.ToString());
                CannotWriteToFile = true;
            }
            finally
            {
                if (fstream != null)
                {
                    fstream.Close();
                }
            }
        }
    }
}
