/*
 * Indexes Modbus model files under the configured Modbus folder into DeviceType elements. The
 * constructor loads supported-model data through ModbusFileFactory, and the per-file override then
 * asks that factory whether a file is a Modbus file, which device type it has and which model-file
 * object to build. List hands the Modbus folder to the DirectoryInfo overload of GetListRecurent.
 * Files inside a language-marked folder take their language from the folder name, and all others
 * take it from keywords in the file name. Each item joins a per-language entry that sums sizes and
 * keeps files, with shared changes made under thisLock.
 */
using Melrovex.DescriptionReader.Data;
using TORVATRA.Driver.Abstract;
using TORVATRA.Driver.Common;
using TORVATRA.Driver.Element;
using TORVATRA.Driver.Interface;
using TORVATRA.Driver.ModelFile.Modbus;
using TORVATRA.Driver.Properties;
using TORVATRA.Driver.Workers.Interface;
using TORVATRA.Driver.Workers.Interface.Strategy;
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;

namespace TORVATRA.Driver.Workers.FileIndexer.Strategy
{
    sealed class FileIndexerModbusStrategy : AbstractFileIndexerStrategy, IListStrategy, IStrategy
    {
        #region -- C' --
        /// <summary>
        /// ReadModbusSupportedModels is called once per strategy, at construction, with the same
        /// owner and root that the per-file factory calls later use.
        /// </summary>
        public FileIndexerModbusStrategy(string rootDirectory, BackgroundOperation owner)
        {
            Owner = owner;
            RootDirectory = rootDirectory;
            ModbusFileFactory.ReadModbusSupportedModels(Owner, rootDirectory);
        }
        #endregion

        #region -- GetListRecurent --
        protected override void GetListRecurent(FileInfo file, List<IElement> elementList)
        {
            // Files without an extension are skipped before any factory lookup.
            if (file == null || string.IsNullOrEmpty(file.Extension))
            {
                return;
            }

            // Checked once per file, so a cancel request stops later files but does not interrupt
            // one already being processed.
            if (Owner.CancellationPending)
            {
                return;
            }
            try
            {
                // Only files the factory classifies as a known Modbus type are indexed; a file
                // typed Unknown adds nothing to the list.
                bool isModbusIndexerFile = ModbusFileFactory.FileTypeByFileName(file.FullName) != ModbusFileType.Unknown;

                if (isModbusIndexerFile)
                {
                    DeviceType element = null;
                    AbstractModelFile item = null;
                    string lang = Settings.Default.ModbusLangEnglish;
                    string deviceType = string.Empty;
                    string directoryName = file.Directory.Name;
                    string itemOwnProject;
                    // A separator is added to the stripped prefix only when the root lacks a
                    // trailing one, so the relative path starts without a separator.
                    string relFilePath = this.RootDirectory.EndsWith(Path.DirectorySeparatorChar.ToString()) ? string.Empty : Path.DirectorySeparatorChar.ToString();

                    // The relative path replaces every occurrence of the root prefix, e.g.
                    // C:\data\Modbus\dev\file under root C:\data becomes Modbus\dev\file.
                    itemOwnProject = file.FullName.Replace(this.RootDirectory + relFilePath, string.Empty);
                    
                    deviceType = ModbusFileFactory.DeviceTypeByFileName(file.FullName);
                    // A folder whose name contains the language identifier marks a language
                    // folder, and the language is the name from the identifier's length onward,
                    // e.g. with identifier L_ a folder L_fr gives fr.
                    if (file.Directory.Name.Contains(Settings.Default.ModbusLanguagePathIdentifier))
                    {
                        directoryName = Path.Combine(file.Directory.Parent.Name, directoryName);
                        element = elementList.Find(Predicates.ElementHasNameProtocol(deviceType, "Modbus")) as DeviceType;
                        lang = file.Directory.Name.Substring(Settings.Default.ModbusLanguagePathIdentifier.Length);
                        if (element == null)
                        {
                            element = new DeviceType(deviceType, "Modbus");
                            lock (this.thisLock)
                            {
                                elementList.Add(element);
                            }
                        }

                        // The item is built from the device type the factory derived from the file
                        // name, not from the folder name.
                        item = ModbusFileFactory.CreateByDeviceType(deviceType, itemOwnProject, file.Length, lang, this.RootDirectory);

                        lock (this.thisLock)
                        {
                            item.MD5 = ChecksumUtils.GetMD5HashFromFile(file.FullName);
                            item.SupplierName = Supplier.GetSupplierName(file, RootDirectory);
                            item.ModificationDate = file.LastWriteTimeUtc;
                            ILanguage language = element.AvalibleLanguages.Find(Predicates.HasAvalibleLanguage(item.Language));
                            if (language == null)
                            {
                                language = new TORVATRA.Driver.Element.Language(item.Language);
                                element.AvalibleLanguages.Add(language);
                            }
                            // A new Language starts without a size, so Size is added for every
                            // file including the first; in this branch the item goes only into the
                            // language's ModelFiles, not the element's, and element.Suppliers is
                            // not updated.
                            language.Size += item.Size;
                            language.ModelFiles.Add(item);
                        }
                    }
                    else
                    {
                        element = elementList.Find(Predicates.ElementHasNameProtocol(deviceType, "Modbus")) as DeviceType;
                        if (element == null)
                        {
                            element = new DeviceType(deviceType, "Modbus");
                            lock (this.thisLock)
                            {
                                elementList.Add(element);
                            }
                        }

                        // Outside language folders the language comes from keywords in the file
                        // name alone, via GetLanguageFromFileName.
                        lang = GetLanguageFromFileName(Path.GetFileName(itemOwnProject));
                        item = ModbusFileFactory.CreateByDeviceType(deviceType, itemOwnProject, file.Length, lang, RootDirectory);
                        lock (this.thisLock)
                        {
                            item.MD5 = ChecksumUtils.GetMD5HashFromFile(file.FullName);
                            item.SupplierName = Supplier.GetSupplierName(file, RootDirectory);
                            item.ModificationDate = file.LastWriteTimeUtc;

                            // In this branch the item is added both to the element's ModelFiles
                            // and to the matching language's ModelFiles.
                            element.ModelFiles.Add(item);

                            // Suppliers is a comma-separated string, and Contains is a substring
                            // test, so a supplier whose name already appears inside a longer
                            // listed name is not appended.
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

                            ILanguage language = element.AvalibleLanguages.Find(Predicates.HasAvalibleLanguage(item.Language));
                            if (language == null)
                            {
                                language = new TORVATRA.Driver.Element.Language(item.Language);
                                element.AvalibleLanguages.Add(language);
                            }
                            language.Size += item.Size;
                            language.ModelFiles.Add(item);
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                // Any exception for one file is written to trace output and swallowed, so the
                // walk's caller sees no failure and earlier additions remain.
                Trace.WriteLine(String.Format("Exception happen when try list Modbus files. Exception message {0}", ex.Message));
            }
        }

        /// <summary>
        /// Tests keywords in a fixed order, case-insensitively, anywhere in the name, and returns
        /// the first match, so a name holding both the English and French keywords yields English.
        /// The German and Deutsch keywords both map to the German setting, and a name matching none
        /// returns the fixed code lang_ind.
        /// </summary>
        private string GetLanguageFromFileName(string fileName)
        {
            if (fileName.IndexOf(Settings.Default.ModbusLangEnglish, StringComparison.InvariantCultureIgnoreCase) != -1)
            {
                return Settings.Default.ModbusLangEnglish;
            }
            if (fileName.IndexOf(Settings.Default.ModbusLangFrench, StringComparison.InvariantCultureIgnoreCase) != -1)
            {
                return Settings.Default.ModbusLangFrench;
            }
            if (fileName.IndexOf(Settings.Default.ModbusLangGerman, StringComparison.InvariantCultureIgnoreCase) != -1
                || fileName.IndexOf(Settings.Default.ModbusLangDeutsch, StringComparison.InvariantCultureIgnoreCase) != -1)
            {
                return Settings.Default.ModbusLangGerman;
            }
            if (fileName.IndexOf(Settings.Default.ModbusLangSpanish, StringComparison.InvariantCultureIgnoreCase) != -1)
            {
                return Settings.Default.ModbusLangSpanish;
            }
            if (fileName.IndexOf(Settings.Default.ModbusLangRussian, StringComparison.InvariantCultureIgnoreCase) != -1)
            {
                return Settings.Default.ModbusLangRussian;
            }
            if (fileName.IndexOf(Settings.Default.ModbusLangPolish, StringComparison.InvariantCultureIgnoreCase) != -1)
            {
                return Settings.Default.ModbusLangPolish;
            }
            if (fileName.IndexOf(Settings.Default.ModbusLangChinese, StringComparison.InvariantCultureIgnoreCase) != -1)
            {
                return Settings.Default.ModbusLangChinese;
            }
            if (fileName.IndexOf(Settings.Default.ModbusLangItalian, StringComparison.InvariantCultureIgnoreCase) != -1)
            {
                return Settings.Default.ModbusLangItalian;
            }
            return "lang_ind";
        }
        #endregion

        #region -- List --
        /// <summary>
        /// indexVersion and indexId always come back empty, container and validationSchema are not
        /// read, and a missing Modbus folder leaves elementList unchanged.
        /// </summary>
        public void List(List<IElement> elementList, GroupContainer container, out string indexVersion, out string indexId, string validationSchema)
        {
            if (elementList == null)
            {
                throw new ArgumentNullException("elementList");
            }

            indexId = string.Empty;
            indexVersion = string.Empty;

            String path = Path.Combine(this.RootDirectory, Settings.Default.ModbusPath);

            if (Directory.Exists(path))
            {
                this.GetListRecurent(new DirectoryInfo(path), elementList);
            }
        }
        #endregion
    }
}
