/*
 * Supplies the matching and comparison rules behind the compare tree. FindMatching walks a
 * collection or a subtree using IsMatch, which first requires corresponding parent chains via
 * IsInCorrespondingPath and then applies per-kind rules for storages, user data folders,
 * connections, devices and other elements. Comparable properties are compared and listed by
 * reflection over ComparableAttribute. File pairs are compared through their related files on
 * disk, checking length, last write time and MD5 checksum in turn. All members are static and keep
 * no state between calls.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Reflection;
using System.Security.Cryptography;
using Studio.Data.Facade.FilesManagement;
using Studio.Data.Facade.StorageManager;
using Studio.Data.Library.File;
using Studio.Data.Model;
using Studio.Data.Model.Configuration;

namespace Studio.View.Module.Systems.Managers.Compare
{
    internal static class CompareUtils
    {
        /// <summary>
        /// Returns the first match in enumeration order. When nothing matches, it returns an
        /// EmptyElement whose parent is the collection's parent, so callers get a placeholder
        /// instead of null.
        /// </summary>
        internal static IElement FindMatching(IElement element, IElementCollection collection)
        {
            foreach (var element2 in collection)
            {
                if (IsMatch(element, element2))
                {
                    return element2;
                }
            }
            return new EmptyElement(collection.Parent);
        }

        /// <summary>
        /// Searches depth-first: each child is tested, then its descendants, before moving to the
        /// next sibling. Unlike the collection overload, this one returns null when nothing in the
        /// subtree matches.
        /// </summary>
        internal static IElement FindMatching(IElement element, IElement parent)
        {
            foreach (var element2 in parent.Elements)
            {
                if (IsMatch(element, element2))
                {
                    return element2;
                }

                IElement foundElement = FindMatching(element, element2);
                if (foundElement != null)
                {
                    return foundElement;
                }

            }

            return null;
        }

        private static bool IsMatch(IElement element1, IElement element2)
        {
            // Checked first, so same-named elements under non-corresponding parents never pair up.
            if (!IsInCorrespondingPath(element1, element2))
            {
                return false;
            }

            if (element1 is DataStorage && element2 is DataStorage)
            {
                return true;
            }
            if (IsElementUDF(element1) && IsElementUDF(element2))
            {
                return true;
            }
            // Connections need the same TypeId by ordinal comparison and the same name ignoring
            // case.
            if (element1 is DataConnection && element2 is DataConnection &&
                element1.TypeId.Equals(element2.TypeId) && element1.Name.Equals(element2.Name, StringComparison.InvariantCultureIgnoreCase))
            {
                return true;
            }
            // If only one side is a device, the else branch finds a null cast and returns false,
            // so a device never matches a non-device.
            if (!(element1 is DataDevice) && !(element2 is DataDevice))
            {
                return element1.TypeId.Equals(element2.TypeId, StringComparison.InvariantCultureIgnoreCase) &&
                       element1.Name.Equals(element2.Name, StringComparison.InvariantCultureIgnoreCase);
            }
            else
            {
                var device1 = element1 as DataDevice;
                var device2 = element2 as DataDevice;
                return device1 != null && device2 != null && IsMatchedDevice(device1, device2);
            }
        }

        /// <summary>
        /// Devices without serials on both sides match by exact name, and a pair where only one
        /// side has a serial never matches. When both have a serial,
        /// StorageUtils.IsMatchingUniqueDevice decides.
        /// </summary>
        private static bool IsMatchedDevice(DataDevice device1, DataDevice device2)
        {
            if (!device1.TypeId.Equals(device2.TypeId))
            {
                return false;
            }
            if (string.IsNullOrEmpty(device1.Serial) && string.IsNullOrEmpty(device2.Serial))
            {
                return device1.Name.Equals(device2.Name);
            }
            return !string.IsNullOrEmpty(device1.Serial) && !string.IsNullOrEmpty(device2.Serial) &&
                   StorageUtils.IsMatchingUniqueDevice(device1, device2);
        }

        internal static bool IsElementUDF(IElement element)
        {
            DataFileFolder folder = element as DataFileFolder;
            return folder != null && folder.IsUserDataFolder;
        }

        /// <summary>
        /// Walks up both parent chains in step. Each level needs parent names equal ignoring case,
        /// a unique device match, or both parents being user data folders, and the recursion ends
        /// with true once both parents are storages. Example: A sits under Device1 in storage X,
        /// and B under device1 in storage Y. The names match ignoring case, and at the next level
        /// both parents are storages, so the result is true.
        /// </summary>
        internal static bool IsInCorrespondingPath(IElement element1, IElement element2)
        {
            //Storage elements doesn't have a name property. Therefore the next line is added to the statement.
            if (element1.Parent is DataStorage && element2.Parent is DataStorage)
            {
                return true;
            }

            var device1 = element1.Parent as DataDevice;
            var device2 = element2.Parent as DataDevice;
            return (element1.Parent.Name.Equals(element2.Parent.Name, StringComparison.InvariantCultureIgnoreCase)
                    || StorageUtils.IsMatchingUniqueDevice(device1, device2)
                    || (IsElementUDF(element1.Parent) && IsElementUDF(element2.Parent)))
                && IsInCorrespondingPath(element1.Parent, element2.Parent);
        }

        internal static bool ContainsMatchingElement(IElement element, IElementCollection collection)
        {
            return !(FindMatching(element, collection) is EmptyElement);
        }

        /// <summary>
        /// Two nulls are equal, one null is not, and objects of different runtime types are never
        /// equal. Otherwise each readable public property that declares ComparableAttribute itself
        /// is compared with object.Equals, and the first difference returns false.
        /// </summary>
        internal static bool AreComparablePropertiesEqual(object first, object second)
        {
            if (first == null && second == null) { return true; }
            if (first == null || second == null) { return false; }

            var type = first.GetType();

            if (second.GetType() != type) { return false; }

            var properties = type.GetProperties();

            foreach (var property in properties)
            {
                if (property.CanRead && property.IsDefined(typeof(ComparableAttribute), false))
                {
                    var propFirst = property.GetValue(first, null);
                    var propSecond = property.GetValue(second, null);
                    if (!Equals(propFirst, propSecond))
                    {
                        return false;
                    }
                }
            }
            return true;
        }

        /// <summary>
        /// Maps each comparable property's attribute Title to its value's ToString. Properties with
        /// an empty title or a null value are skipped, and a null element gives an empty map. Two
        /// properties sharing a title would make Add throw.
        /// </summary>
        internal static Dictionary<string, string> GetCompareParams(object element)
        {
            var result = new Dictionary<string, string>();

            if (element == null)
            {
                return result;
            }

            var type = element.GetType();
            var properties = type.GetProperties();

            foreach (var property in properties)
            {
                if (property.CanRead && property.IsDefined(typeof(ComparableAttribute), false))
                {
                    string title = string.Empty;
                    foreach (var attribute in property.GetCustomAttributes(true))
                    {
                        // When several ComparableAttribute instances apply, inherited ones
                        // included, the last one seen supplies the title.
                        if (attribute is ComparableAttribute comparableAtt)
                        {
                            title = comparableAtt.Title;
                        }
                    }
                    object value = property.GetValue(element, null);

                    if (!string.IsNullOrEmpty(title) && value != null)
                    {
                        result.Add(title, value.ToString());
                    }
                }
            }
            return result;
        }

        /// <summary>
        /// Gets both related-file lists from one FilesManager, using each file's own path and
        /// protocol type. If the first file has fewer related files than the second, the result is
        /// false. Otherwise each of the first file's related files is paired by name, ignoring
        /// case, with one of the second's; unpaired names are skipped, and any pair that differs on
        /// disk gives false. Example: 3 related files against 2 checks only the shared names, while
        /// 2 against 3 is false at once. Any exception yields true.
        /// </summary>
        internal static bool AreRelatedFilesSame(FileProxy file1, FileProxy file2)
        {
            try
            {
                FilesManager file1Manager = new FilesManager();
                file1Manager.RepairTypes();
                List<string> file1RelatedFiles = file1Manager.GetExistRelatedFiles(file1.Path, file1.TypedData.ProtocolType);
                List<string> file2RelatedFiles = file1Manager.GetExistRelatedFiles(file2.Path, file2.TypedData.ProtocolType);

                if (file1RelatedFiles.Count < file2RelatedFiles.Count)
                {
                    return false; ;
                }

                foreach (var file1RelatedFilePath in file1RelatedFiles)
                {
                    string file1Name = Path.GetFileName(file1RelatedFilePath);
                    string file2MatchingRelatedFilePath = GetMatchingRelatedFilePath(file1Name, file2RelatedFiles);

                    if (string.IsNullOrEmpty(file2MatchingRelatedFilePath))
                    {
                        continue;
                    }

                    // Related paths are resolved against the directory of each main file.
                    if (!IsSameFile(Path.Combine(Path.GetDirectoryName(file1.Path), file1RelatedFilePath),
                            Path.Combine(Path.GetDirectoryName(file2.Path), file2MatchingRelatedFilePath)))
                    {
                        return false;
                    }
                }
            }
            catch (Exception)
            {
                //No operation
            }

            return true;
        }

        private static string GetMatchingRelatedFilePath(string fileName, List<string> file2RelatedFiles)
        {
            foreach (string file2RelatedFilePath in file2RelatedFiles)
            {
                if (fileName.Equals(Path.GetFileName(file2RelatedFilePath), StringComparison.InvariantCultureIgnoreCase))
                {
                    return file2RelatedFilePath;
                }
            }
            return string.Empty;
        }

        /// <summary>
        /// Two absent files count as the same, and exactly one absent counts as different.
        /// Otherwise length, then last write time, then checksum are compared, so contents are
        /// hashed only when the cheaper checks agree.
        /// </summary>
        private static bool IsSameFile(string filePath1, string filePath2)
        {
            if (!File.Exists(filePath1) && !File.Exists(filePath2))
            {
                return true;
            }

            if (!File.Exists(filePath1) || !File.Exists(filePath2))
            {
                return false;
            }

            FileInfo fileInfo1 = new FileInfo(filePath1);
            FileInfo fileInfo2 = new FileInfo(filePath2);

            if (fileInfo1.Length == fileInfo2.Length)
            {
                if (File.GetLastWriteTime(filePath1).Equals(File.GetLastWriteTime(filePath2)))
                {
                    if (GetChecksum(filePath1).Equals(GetChecksum(filePath2)))
                    {
                        return true;
                    }
                }
            }

            return false;
        }

        private static string GetChecksum(string path)
        {
            using (var md5 = MD5.Create())
            {
                using (var stream = File.OpenRead(path))
                {
                    var hash = md5.ComputeHash(stream);
                    var sb = new System.Text.StringBuilder(hash.Length * 2);

                    for (int i = 0; i < hash.Length; i++)
                    {
                        // Each byte becomes two uppercase hex digits, so the 16-byte MD5 hash
                        // yields a 32-character string.
                        sb.Append(hash[i].ToString("X2"));
                    }
                    return sb.ToString();
                }
            }
        }
    }
}
