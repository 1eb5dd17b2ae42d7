/*
 * Decides what a file folder may hold, reading the folder from the collection's owner. A user-data
 * folder takes files only. Otherwise a child folder needs the S30 flag, and a file must first pass
 * a model check between device ancestors, then either the data-model name rule for protocol 3
 * folders of type 1 or a protocol and extension-filter match. ModelIdFromFirstDigit is shared with
 * the connection visitor.
 */
using System;
using System.Globalization;
using System.IO;
using System.Text.RegularExpressions;
using Studio.Data.Model.Configuration;

namespace Studio.Data.Model.ElementCollectionVisitors
{
    public class DataFileFolderCollectionVisitor : AbstractCollectionVisitor
    {
        public override bool CheckCompatibility(IElementCollection collection, IElement element)
        {
            var folder = collection.Parent as DataFileFolder;
            if (folder != null)
            {
                // User-data folders skip every protocol, model and filter check.
                if (folder.IsUserDataFolder)
                {
                    return element is DataFile;
                }

                if (element is DataFileFolder childFolder)
                {
                    // return true if current folder is S30 folder
                    return childFolder.IsS30RelatedFolder;
                }

                // When both files sit under devices, non-EPro devices must share the model id from
                // its first digit on. When there is no digit, the whole trimmed model id is compared.
                if (element is DataFile file)
                {
                    if (file.Parent != null)
                    {
                        var deviceChild = file.GetFirstParentByType<DataDevice>();

                        if (deviceChild != null)
                        {
                            var deviceParrent = folder.GetFirstParentByType<DataDevice>();

                            if (deviceParrent != null)
                            {
                                if ((!deviceChild.IsEProDevice && !deviceParrent.IsEProDevice) &&
                                    (ModelIdFromFirstDigit(deviceChild.ModelId) !=
                                     ModelIdFromFirstDigit(deviceParrent.ModelId)))
                                {
                                    return false;
                                }
                            }
                        }
                    }

                    string fileExtension = string.Empty;
                    string folderExtension = string.Empty;

                    if (file != null)
                    {
                        // Lower-casing both sides with invariant culture makes the filter
                        // comparison case-insensitive, e.g. "Report.XML" becomes ".xml".
                        fileExtension = Path.GetExtension(file.Name).ToLower(CultureInfo.InvariantCulture);
                    }

                    if ((folder.Filter != null))
                    {
                        folderExtension = folder.Filter.ToLower(CultureInfo.InvariantCulture);
                    }

                    // check for DataModel file
                    if (folder.ProtocolType == 3)
                    {
                        if (folder.FolderTypeId == 1)
                        {
                            // A data-model file here is decided by its name alone and returns at
                            // once, never reaching the protocol and extension checks below; other
                            // files in such folders fall through to them.
                            if (file.DataFileType is DataFileType.DataModelFile)
                            {
                                // Check cid filename.
                                var device = folder.GetFirstParentByType<DataDevice>();
                                // ExpectedDatamodelName is used as a case-insensitive regular
                                // expression that may match anywhere in the file name; a missing
                                // device or an empty pattern refuses the file.
                                return device != null && !string.IsNullOrEmpty(device.ExpectedDatamodelName) &&
                                       Regex.IsMatch(file.Name, device.ExpectedDatamodelName,
                                           RegexOptions.IgnoreCase);
                            }
                        }
                    }

                    // Differing protocol types refuse the file whatever its extension.
                    if (folder.ProtocolType == file.ProtocolType)
                    {
                        if (folderExtension.Equals("*.*"))
                        {
                            return true;
                        }

                        // The filter is a lower-cased string searched for the extension, so filter
                        // "*.cid;*.xml" accepts "a.XML" because it contains ".xml".
                        return folderExtension.Contains(fileExtension);
                    }
                }
            }

            return false;
        }

        /// <summary>
        /// Example: "  XY45-B " trims to "XY45-B", the first digit sits at index 2, giving "45-B";
        /// "ABC" has no digit and is returned whole.
        /// </summary>
        internal static string ModelIdFromFirstDigit(string modelId)
        {
            var trimmed = modelId.Trim();
            int index = trimmed.IndexOfAny("1234567890".ToCharArray());
            return index < 0 ? trimmed : trimmed.Substring(index);
        }
    }
}
