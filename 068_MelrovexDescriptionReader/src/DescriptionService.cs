/*
 * Builds name-to-version maps from XML description data: one from any stream by scanning every
 * element, and one from a folder by reading the Version attribute on the GroupContainer root of
 * each matching file. Both public methods clear, then refill, the shared static LastErrors map, so
 * it reflects only the latest call. Failures are logged and recorded rather than thrown, and
 * entries collected before a failure are still returned.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Xml;
using Melrovex.DescriptionReader;
using Melrovex.DescriptionReader.Data;
using Melrovex.DescriptionReader.Exceptions;

namespace Melrovex.DescriptionReader
{
    public class DescriptionService
    {
        /// <summary>
        /// Keyed by the failing file's full path for folder scans, or by the empty string for a
        /// stream scan.
        /// </summary>
        public static Dictionary<string, DescriptionReaderErrorType> LastErrors
            = new Dictionary<string, DescriptionReaderErrorType>();

        public static Dictionary<string, string> GetRemoteDescriptions(Stream stream)
        {
            LastErrors.Clear();

            Dictionary<string, string> list = new Dictionary<string, string>();
            XmlReader xRead = null;
            try
            {
                // Closing this reader later leaves the caller's stream open, since the default
                // reader settings do not close their input.
                xRead = XmlReader.Create(stream);
                while (xRead.Read())
                {
                    // Any element at any depth qualifies, and attribute names match
                    // case-insensitively, so <Group name="A" VERSION="2"> yields the entry A -> 2.
                    if (xRead.NodeType == XmlNodeType.Element && xRead.HasAttributes)
                    {
                        string _version = string.Empty;
                        string _name = string.Empty;
                        for (int i = 0; i < xRead.AttributeCount; i++)
                        {
                            xRead.MoveToAttribute(i);
                            if (xRead.Name.Equals("Version", StringComparison.InvariantCultureIgnoreCase))
                                _version = xRead.Value;
                            if (xRead.Name.Equals("Name", StringComparison.InvariantCultureIgnoreCase))
                                _name = xRead.Value;
                        }
                        // An element missing either attribute is skipped. A repeated name makes
                        // Add throw, which the general catch turns into GenralError, ending the
                        // scan.
                        if (!string.IsNullOrEmpty(_version) && !string.IsNullOrEmpty(_name))
                        {
                            list.Add(_name, _version);
                            _version = string.Empty;
                            _name = string.Empty;
                        }
                    }
                    // Moves the reader back from its last attribute to the element, so the next
                    // Read advances past it.
                    xRead.MoveToElement();
                }
            }
            catch (InvalidOperationException invalidOpEx)
            {
                Logger.Debug(invalidOpEx.ToString());
                LastErrors.Add(string.Empty, DescriptionReaderErrorType.InvalidOperation);
            }
            catch (XmlException ex)
            {
                Logger.Debug(ex.ToString());
                LastErrors.Add(string.Empty, DescriptionReaderErrorType.XmlError);
            }
            catch (Exception ex)
            {
                Logger.Debug(ex.ToString());
                LastErrors.Add(string.Empty, DescriptionReaderErrorType.GenralError);
            }
            finally
            {
                if (xRead != null && xRead.ReadState != System.Xml.ReadState.Closed)
                {
                    xRead.Close();
                }
            }
            return list;
        }

        public static Dictionary<string, string> GetLocalDescriptions(string folderPath)
        {
            LastErrors.Clear();
            Dictionary<string, string> list = new Dictionary<string, string>();
            // A missing folder or no matching file gives an empty result with no error recorded.
            // The pattern needs a hyphen in the name and searches the top folder only.
            if (Directory.Exists(folderPath))
            {
                string[] files = Directory.GetFiles(folderPath, "*-*.xml", SearchOption.TopDirectoryOnly);
                if (files.Length > 0)
                {
                    foreach (string file in files)
                        AddFile(file, list);
                }
            }
            return list;
        }

        /// <summary>
        /// A failure in one file is recorded under its path and does not stop the caller's loop
        /// over the other files.
        /// </summary>
        private static void AddFile(string fileName, Dictionary<string, string> dictionary)
        {
            XmlReader xRead = null;
            try
            {
                if (!string.IsNullOrEmpty(fileName))
                {
                    xRead = XmlReader.Create(fileName);
                    while (xRead.Read())
                    {
                        // The name must equal the class name exactly, which is the root element
                        // XmlSerializer writes for GroupContainer by default.
                        if (xRead.NodeType == XmlNodeType.Element && xRead.HasAttributes && xRead.Name.Equals(typeof(GroupContainer).Name))
                        {
                            string _version = string.Empty;
                            for (int i = 0; i < xRead.AttributeCount; i++)
                            {
                                xRead.MoveToAttribute(i);
                                if (xRead.Name.Equals("Version", StringComparison.InvariantCultureIgnoreCase))
                                    _version = xRead.Value;
                            }
                            if (!string.IsNullOrEmpty(_version))
                            {
                                // Keyed by the bare file name, so folder\Pumps-1.xml gives
                                // Pumps-1.xml. A second versioned root in the same file makes Add
                                // throw, recording GenralError.
                                dictionary.Add(Path.GetFileName(fileName), _version);
                                _version = string.Empty;
                            }
                        }
                        xRead.MoveToElement();
                    }
                }
            }
            catch (XmlException ex)
            {
                Logger.Debug(ex.ToString());
                LastErrors.Add(fileName, DescriptionReaderErrorType.XmlError);
            }
            catch (InvalidOperationException invalidOpEx)
            {
                Logger.Debug(invalidOpEx.ToString());
                LastErrors.Add(fileName, DescriptionReaderErrorType.InvalidOperation);
            }
            catch (Exception e)
            {
                Logger.Debug(e.ToString());
                LastErrors.Add(fileName, DescriptionReaderErrorType.GenralError);
            }
            finally
            {
                if (xRead != null && xRead.ReadState != System.Xml.ReadState.Closed)
                {
                    xRead.Close();
                }
            }
        }
    }
}
