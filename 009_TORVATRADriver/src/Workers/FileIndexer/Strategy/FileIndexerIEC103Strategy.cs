/*
 * Indexes IEC 60870-5-103 model files under the configured IEC103 folder into a list of DeviceType
 * elements. List builds that folder path and hands it to the DirectoryInfo overload of
 * GetListRecurent, and the FileInfo override here decides what each file adds. Files with a
 * three-digit extension are parsed as IEC103 and grouped by the device type in their header. BIN
 * files outside folders named config become IEC103BIN and are grouped by header or by folder name.
 * Each file joins its element, its size adds to a per-language total, and shared list and element
 * changes are made under thisLock.
 */
using Melrovex.DescriptionReader.Data;
using TORVATRA.Driver.Common;
using TORVATRA.Driver.Element;
using TORVATRA.Driver.Interface;
using TORVATRA.Driver.ModelFile.IEC103;
using TORVATRA.Driver.Properties;
using TORVATRA.Driver.Workers.Interface;
using TORVATRA.Driver.Workers.Interface.Strategy;
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;
using System.Text.RegularExpressions;

namespace TORVATRA.Driver.Workers.FileIndexer.Strategy
{
    sealed class FileIndexerIEC103Strategy : AbstractFileIndexerStrategy, IListStrategy, IStrategy
    {
        private const string LANG_DE = "de";
        private const string LANG_EN = "en";

        #region -- C' --
        public FileIndexerIEC103Strategy(string rootDirectory, BackgroundOperation owner)
        {
            Owner = owner;
            RootDirectory = rootDirectory;
        }

        /// <summary>
        /// Sets RootDirectory to an empty string, so List combines nothing with the IEC103 folder
        /// setting and uses that setting as the path.
        /// </summary>
        public FileIndexerIEC103Strategy(BackgroundOperation owner) : this(string.Empty, owner)
        {

        }
        #endregion

        #region -- GetListRecurent --
        protected override void GetListRecurent(FileInfo file, List<IElement> elementList)
        {
            // Files with no extension are skipped, which also keeps Substring(1) below from
            // running on an empty string.
            if (file == null || string.IsNullOrEmpty(file.Extension))
            {
                return;
            }

            // Checked once per file, so a cancel request stops later files but does not interrupt
            // a file already being processed.
            if (Owner.CancellationPending)
            {
                return;
            }
            try
            {
                // Substring(1) drops the leading dot, and the unanchored pattern matches any
                // extension containing three digits in a row, e.g. ".001" and also ".1234".
                if (Regex.IsMatch(file.Extension.Substring(1), "[0-9][0-9][0-9]"))
                {
                    // The relative path is the full name with the root text removed and separators
                    // trimmed from both ends, e.g. root C:\data and file C:\data\IEC103\x.001 give
                    // IEC103\x.001.
                    IEC103 item = new IEC103(file.FullName.Replace(this.RootDirectory, string.Empty).Trim(Path.DirectorySeparatorChar), this.RootDirectory, file.Length);
                    String elementName = item.DeviceHeader.DeviceType;
                    // Elements are matched on both name and protocol string, so the same device
                    // name under another protocol stays a separate entry.
                    DeviceType element = elementList.Find(Predicates.ElementHasNameProtocol(elementName, "IEC870-5-103")) as DeviceType;
                    if (element == null)
                    {
                        element = new DeviceType(elementName, "IEC870-5-103");
                        lock (this.thisLock)
                        {
                            elementList.Add(element);
                        }
                    }

                    lock (this.thisLock)
                    {
                        item.MD5 = ChecksumUtils.GetMD5HashFromFile(file.FullName);
                        item.SupplierName = Supplier.GetSupplierName(file, RootDirectory);
                        item.ModificationDate = file.LastWriteTimeUtc;
                        element.ModelFiles.Add(item);

                        // Suppliers is a comma-separated string, and Contains is a substring test,
                        // so a supplier whose name already appears inside a longer listed name,
                        // e.g. "A" when "AB" is listed, is not appended.
                        if (!String.IsNullOrEmpty(item.SupplierName))
                        {
                            if (String.IsNullOrEmpty(element.Suppliers))
                            {
                                element.Suppliers = item.SupplierName;
                            }
                            else if (!element.Suppliers.Contains(item.SupplierName))
                            {
                                element.Suppliers = element.Suppliers + ", " + item.SupplierName;
                            }
                        }

                        // Each element keeps one Language entry per language code, and its Size
                        // adds up item.Size over all files in that language, e.g. two files of
                        // 1000 give 2000.
                        ILanguage lang = element.AvalibleLanguages.Find(Predicates.HasAvalibleLanguage(item.Language));
                        if (lang == null)
                        {
                            lang = new TORVATRA.Driver.Element.Language(item.Language, item.Size);
                            element.AvalibleLanguages.Add(lang);
                        }
                        else
                        {
                            lang.Size += item.Size;
                        }
                    }
                }
                else if (file.Extension.EndsWith("BIN", StringComparison.InvariantCultureIgnoreCase) && !file.Directory.Name.Equals("config", StringComparison.InvariantCultureIgnoreCase))
                {
                    // Unlike the numeric branch, hash, supplier and timestamp are set before the
                    // lock is taken, and the supplier is read from the item's relative path.
                    DeviceType element = null;
                    // A separator is added to the stripped prefix only when the root lacks a
                    // trailing one, so root C:\data strips C:\data\ and the relative path starts
                    // without a separator.
                    String relFilePath = this.RootDirectory.EndsWith(Path.DirectorySeparatorChar.ToString()) ? string.Empty : Path.DirectorySeparatorChar.ToString();
                    IEC103BIN item = new IEC103BIN(file.FullName.Replace(this.RootDirectory + relFilePath, string.Empty), this.RootDirectory, file.Length);
                    item.MD5 = ChecksumUtils.GetMD5HashFromFile(file.FullName);
                    item.SupplierName = Supplier.GetSupplierNameFromRelativeFilePath(item.FileSource);
                    item.ModificationDate = file.LastWriteTimeUtc;

                    // Files directly in the user-module folder, or in a brand folder whose parent
                    // is that folder, are grouped by the device type in the file header; all other
                    // BIN files are grouped by the name of their containing folder.
                    if (file.Directory.Name.Equals(Settings.Default.UserIEC103DModPath, StringComparison.InvariantCultureIgnoreCase) || ((Supplier.IsInBrandDirectory(file)) && file.Directory.Parent.Name.Equals(Settings.Default.UserIEC103DModPath, StringComparison.InvariantCultureIgnoreCase)))
                    {
                        String elementName = item.DeviceHeader.DeviceType;
                        element = elementList.Find(Predicates.ElementHasNameProtocol(elementName, "IEC870-5-103")) as DeviceType;

                        if (element == null)
                        {
                            element = new DeviceType(elementName, "IEC870-5-103");
                            lock (this.thisLock)
                            {
                                elementList.Add(element);
                            }
                        }
                    }
                    else
                    {
                        String deviceType = file.Directory.Name;
                        element = elementList.Find(Predicates.ElementHasNameProtocol(deviceType, "IEC870-5-103")) as DeviceType;
                        if (element == null)
                        {
                            element = new DeviceType(file.Directory.Name, "IEC870-5-103");
                            lock (this.thisLock)
                            {
                                elementList.Add(element);
                            }
                        }
                    }

                    lock (this.thisLock)
                    {
                        // BIN files are added to the element and its language total but never to
                        // element.Suppliers.
                        element.ModelFiles.Add(item);
                        ILanguage lang = element.AvalibleLanguages.Find(Predicates.HasAvalibleLanguage(item.Language));
                        if (lang == null)
                        {
                            element.AvalibleLanguages.Add(new TORVATRA.Driver.Element.Language(item.Language, item.Size));
                        }
                        else
                        {
                            lang.Size += item.Size;
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                // Any exception for one file is written to trace output and swallowed, so the
                // caller sees no failure and the element list keeps whatever was added before it.
                Trace.WriteLine(String.Format("Exception happen when try list Modbus files. Exception message {0}", ex.Message));
            }
        }
        #endregion

        #region -- List --
        /// <summary>
        /// indexVersion and indexId always come back empty, container and validationSchema are not
        /// read, and a missing IEC103 folder leaves elementList unchanged.
        /// </summary>
        public void List(List<IElement> elementList, GroupContainer container, out string indexVersion, out string indexId, string validationSchema)
        {
            if (elementList == null)
            {
                throw new ArgumentNullException("elementList");
            }

            indexId = string.Empty;
            indexVersion = string.Empty;

            String path = Path.Combine(this.RootDirectory, Settings.Default.IEC103Path);

            if (Directory.Exists(path))
            {
                this.GetListRecurent(new DirectoryInfo(path), elementList);
            }
        }
        #endregion
    }
}
