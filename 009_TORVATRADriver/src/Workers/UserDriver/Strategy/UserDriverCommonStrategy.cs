/*
 * Keeps an on-disk XML index of installed data model files and uses it to export or template sets
 * of models. The index has a master file that lists each device type with its protocol, suppliers
 * and per-language sizes. Each type also has its own XML file, in a protocol subfolder, that lists
 * its model files. Update groups model files under device types, writes the type file and the
 * master entry for each, and fixes sizes and an English entry for IEC870-5-103 types. CreateCDM
 * and CreateDMsTemplate run Update against a temporary or template folder with mSkipReadDetails
 * set, then zip the result or write a source file. The removal methods undo an install, and
 * progress and cancellation go through the owning BackgroundOperation.
 */
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Diagnostics;
using System.Globalization;
using System.IO;
using System.IO.Compression;
using System.Xml;

using Melrovex.DescriptionReader;
using Melrovex.DescriptionReader.Data;
using Melrovex.Globalization;

using TORVATRA.Driver.Common;
using TORVATRA.Driver.Element;
using TORVATRA.Driver.Exceptions;
using TORVATRA.Driver.Interface;
using TORVATRA.Driver.ModelFile.Courier;
using TORVATRA.Driver.ModelFile.IEC103;
using TORVATRA.Driver.ModelFile.Modbus;
using TORVATRA.Driver.Properties;
using TORVATRA.Driver.ServiceClasses;
using TORVATRA.Driver.Workers.Interface;
using TORVATRA.Driver.Workers.Interface.Strategy;
using TORVATRA.Driver.Encryption;
using TORVATRA.Driver.ServiceSharedClasses;
using TORVATRA.Logger;

namespace TORVATRA.Driver.Workers.UserDriver.Strategy
{
    /// <summary>
    /// Common strategy for user driver. 
    /// </summary>
    [DebuggerDisplay("Root path = {mRootDirectory}")]
    [System.Security.Permissions.FileIOPermissionAttribute(System.Security.Permissions.SecurityAction.Demand, AllFiles = System.Security.Permissions.FileIOPermissionAccess.Write)]
    public class UserDriverCommonStrategy : IUpdateStrategy, ICreateCDMStrategy, IUpdateDescriptionsStrategy, IVersionListStrategy, IListStrategy, ICreateDMsTemplateStrategy
    {
        #region fields
        /// <summary>
        /// Application root; the live index folder is Commons.IndexPath below it. Most methods read
        /// this field directly rather than through RootDirectory.
        /// </summary>
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private string mRootDirectory;
        /// <summary>
        /// Cached install folder of the data model files, filled lazily from the registry by
        /// DataModelDirectory.
        /// </summary>
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private string mDataModelDirectory;
        /// <summary>
        /// Operation that receives progress reports and is polled for CancellationPending; many
        /// methods dereference it, so it must be set for them to run.
        /// </summary>
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private BackgroundOperation mOwner;
        [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
        protected object thisLock = new object();
        /// <summary>
        /// When true, Update takes the given models as they are and does not call ReadDetails or
        /// compute MD5 hashes; CreateCDM and CreateDMsTemplate set it around their Update call and
        /// clear it afterwards.
        /// </summary>
        private bool mSkipReadDetails;
        #endregion

        #region properties
        /// <summary>
        /// Gets or sets path to the application root directory.
        /// </summary>
        /// <value>The root directory.</value>
        protected string RootDirectory
        {
            get
            {
                // Throws rather than returning an empty path, so callers of the property never
                // build paths from an unset root.
                if (string.IsNullOrEmpty(mRootDirectory))
                {
                    throw new UserDriverStrategyException("mRootDirectory not set");
                }
                return mRootDirectory;
            }
            set
            {
                mRootDirectory = value;
            }
        }

        /// <summary>
        /// Gets path to the data models directory.
        /// </summary>
        /// <value>
        /// The data model directory.
        /// </value>
        protected string DataModelDirectory
        {
            get
            {
                // The registry is read on first use and the result is cached; if the lookup yields
                // null or empty, the next access reads the registry again.
                if (string.IsNullOrEmpty(mDataModelDirectory))
                {
                    // The subkey path joins the product key name and the Courier data models key
                    // from settings; the value read is the install directory.
                    mDataModelDirectory = AppRegistry.GetLocMachineSubkeyValueAsString(Settings.Default.RegistryKeyName + "\\" + Settings.Default.CourierDataModelsRegistryKey, Settings.Default.InstallDirKeyValueName);
                }

                return mDataModelDirectory;
            }
        }

        public BackgroundOperation Owner
        {
            get { return mOwner; }
        }
        #endregion

        /// <summary>
        /// Initializes a new instance of the <see cref="UserDriverCommonStrategy"/> class.
        /// </summary>
        /// <param name="rootDirectory">The root directory.</param>
        /// <param name="owner">The owner.</param>
        public UserDriverCommonStrategy(string rootDirectory, BackgroundOperation owner)
        {
            // Both arguments are stored without checks; a null owner only fails later, when
            // progress is reported or cancellation is checked.
            mRootDirectory = rootDirectory;
            mOwner = owner;
        }

        #region methods
        /// <summary>
        /// Removes from index elements which are related to the specific data model file. 
        /// </summary>
        /// <param name="model">The data model which should be deleted from index file.</param>
        protected void RemoveFromIndex(IModelFile model)
        {
            // A null model, or one with no parent type, has no index entry to remove, so nothing
            // is done.
            if (model == null)
            {
                return;
            }

            if (model.Parent == null)
            {
                return;
            }

            //// path to index file
            string indexPathAndFileName = Path.Combine(mRootDirectory, Commons.IndexPath);
            indexPathAndFileName = Path.Combine(indexPathAndFileName, Commons.IndexFileName);

            //// create xml doc
            XmlDocument doc = new XmlDocument();

            // Builds the per-type index file path root/IndexPath/Protocol/Name.xml, the same
            // layout that SaveDataModelFile writes.
            string physicalFilePath = Path.Combine(mRootDirectory, Commons.IndexPath);
            physicalFilePath = Path.Combine(physicalFilePath, model.Parent.Protocol);
            physicalFilePath = Path.Combine(physicalFilePath, model.Parent.Name + ".xml");

            // If the per-type file does not exist, doc stays empty, the XPath below finds nothing,
            // and the method returns without touching the master index.
            if (File.Exists(physicalFilePath))
            {
                //// load xml file
                using (FileStream stream = new FileStream(physicalFilePath, FileMode.Open, FileAccess.Read))
                {
                    doc.Load(stream);
                }
            }

            ////get node for deleting
            string nodeType = model.FileType;
            // The root element is named after the type with spaces removed, as SaveModelsToFile
            // writes it, and the child is chosen by file type and by its Path child text. For
            // example, type "Relay A" gives the root "/RelayA/".
            string xpathForLanguageNode = "/" + model.Parent.Name.Replace(" ", string.Empty) + "/" + nodeType + "[Path = '" + model.FileSource + "']";
            XmlNode nodeItem = doc.SelectSingleNode(xpathForLanguageNode);
            if (nodeItem == null)
            {
                return;
            }

            //// parent node of the node which should be removed
            XmlNode parentNode = nodeItem.ParentNode;

            //// remove model
            TORVATRALog.Debug(string.Format("Deleting node: {0} ", nodeItem.Name));
            TORVATRALog.Debug(string.Format("Node parent = {0}, parent children count: {1}", parentNode.Name, parentNode.ChildNodes.Count));
            // parentNode is the root element of the per-type file, so its remaining child count
            // tells whether the type has any model files left.
            parentNode.RemoveChild(nodeItem);

            //// if there are not any more child you should remove whole node from index
            if (parentNode.ChildNodes.Count == 0)
            {
                //// own xml index file for element
                if (File.Exists(physicalFilePath))
                {
                    // Any failure of the plain delete falls back to ForceDeleteFile; an exception
                    // thrown by that fallback is not caught here.
                    try
                    {
                        File.Delete(physicalFilePath);
                    }
                    catch
                    {
                        DirectoryPermissionTool.ForceDeleteFile(physicalFilePath);
                    }
                }

                //// remove from all index file too
                using (FileStream stream = new FileStream(indexPathAndFileName, FileMode.Open))
                {
                    //// load xml file
                    doc.Load(stream);
                }

                ////get node for deleting
                nodeItem = doc.SelectSingleNode("/Types/Type[@Name = '" + model.Parent.Name + "' and @Protocol = '" + model.Parent.Protocol + "']");
                // If the master index has no matching Type entry, the document is still written
                // back unchanged.
                if (nodeItem != null)
                {
                    //// parent node of the node which should be removed
                    parentNode = nodeItem.ParentNode;
                    parentNode.RemoveChild(nodeItem);
                }

                //// save changes
                using (FileStream stream = new FileStream(indexPathAndFileName, FileMode.Truncate, FileAccess.Write))
                {
                    // FileMode.Truncate empties the existing master index before saving, and it
                    // throws if that file does not exist.
                    doc.Save(stream);
                }
            }
            else
            {
                //// save changes
                using (FileStream stream = new FileStream(physicalFilePath, FileMode.Truncate, FileAccess.Write))
                {
                    // The per-type file still has other model entries, so only the shortened file
                    // is written back.
                    doc.Save(stream);
                }

                //even if there are settings for other lang - if the current selected lang is not in the type -> remove this one
                if (!model.Parent.AvalibleLanguages.Exists(Predicates.HasAvalibleLanguage(model.Language)))
                {
                    //// remove from all index file too
                    using (FileStream stream = new FileStream(indexPathAndFileName, FileMode.Open))
                    {
                        //// load xml file
                        doc.Load(stream);
                    }

                    // Removes only this language's Lang node under the matching Type; if that
                    // leaves the Type with no children, the Type element itself is removed from
                    // the document root.
                    xpathForLanguageNode = string.Format("/Types/Type[@Name='{0}' and @Protocol='{1}']/Lang[@Name='{2}']", model.Parent.Name, model.Parent.Protocol, model.Language);
                    nodeItem = doc.SelectSingleNode(xpathForLanguageNode);
                    if (nodeItem != null)
                    {
                        parentNode = nodeItem.ParentNode;
                        parentNode.RemoveChild(nodeItem);
                        if (parentNode.ChildNodes.Count < 1)
                        {
                            doc.DocumentElement.RemoveChild(parentNode);
                        }
                    }

                    //// save changes
                    using (FileStream stream = new FileStream(indexPathAndFileName, FileMode.Truncate, FileAccess.Write))
                    {
                        doc.Save(stream);
                    }
                }
            }
        }

        /// <summary>
        /// Removes elements from existing list of data models (in type element) which has applicable language.
        /// </summary>
        /// <param name="model">The model which language should be removed.</param>
        protected void RemoveLanguageFromModels(IModelFile model)
        {
            // Does nothing when there is no parent or no language; in that case the model also
            // stays in the parent's ModelFiles list.
            if (model.Parent != null && !string.IsNullOrEmpty(model.Language))
            {
                ILanguage language = model.Parent.GetLanguageByName(model.Language);
                if (language != null)
                {
                    // Removes the whole language entry from the parent, including any other model
                    // files listed under that language.
                    model.Parent.AvalibleLanguages.Remove(language);
                    if (model.Parent.AvalibleLanguages.Count == 0)
                    {
                        // When the parent's last language is removed, the parent is marked as
                        // selected.
                        model.Parent.Selected = true;
                    }
                }

                // The model leaves the parent's file list even when no matching language entry was
                // found.
                model.Parent.ModelFiles.Remove(model);
            }
        }

        /// <summary>
        /// Removes to be uninstall elements where was not confirmed.
        /// </summary>
        /// <param name="models">The list of the data models.</param>
        /// <param name="type">The device type.</param>
        protected void CancelUninstallDataModels(ReadOnlyCollection<IModelFile> models, string type, List<string> pathsToCheck)
        {
            // Reused for each cancelled model; it holds the last computed path when the directory
            // check below runs.
            string physicalFileName = string.Empty;
            string report_str = LanguageResources.GetString("CancelingOperation");

            foreach (IModelFile modelFile in models)
            {
                // Only models still flagged as installed whose parent type name equals type are
                // rolled back; the protocol is not compared.
                if (modelFile.IsInstall && modelFile.Parent != null && modelFile.Parent.Name.Equals(type))
                {
                    // Progress value -1 carries only the cancel message, once for each rolled-back
                    // model.
                    Owner.ReportProgress(-1, report_str);

                    // Combining with DataModelDirectory gives the on-disk location. If FileSource
                    // is rooted, Path.Combine returns FileSource unchanged.
                    physicalFileName = Path.Combine(DataModelDirectory, modelFile.FileSource);

                    // Files marked Shared stay on disk; only their flags, language entries and
                    // index entries are removed.
                    if (!modelFile.Shared)
                    {
                        //delete physical files
                        IOServices.DeleteFile(physicalFileName);
                    }

                    modelFile.IsInstall = false;
                    // The language is removed from the parent before RemoveFromIndex runs, so
                    // RemoveFromIndex sees the parent without that language when it decides
                    // whether to drop the Lang node from the master index.
                    RemoveLanguageFromModels(modelFile);
                    RemoveFromIndex(modelFile);

                    // pathsToCheck is supplied by the caller and collects directories, each added
                    // once. A null list skips this step.
                    if (pathsToCheck != null)
                    {
                        string fileDir = Path.GetDirectoryName(physicalFileName);
                        if (!pathsToCheck.Contains(fileDir))
                        {
                            // Directories of CourierRDF files, of IEC103 files other than
                            // IEC103ICD, and of ModbusASettingsFile files are not added to the
                            // list.
                            if (!(modelFile is CourierRDF))
                            {
                                if (!(modelFile is AbstractIEC103File) || modelFile is IEC103ICD)
                                {
                                    if (!(modelFile is ModbusASettingsFile))
                                    {
                                        pathsToCheck.Add(fileDir);
                                    }
                                }
                            }
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Removes the compressed file from the given path.
        /// </summary>
        /// <param name="compressedFileName">Renamed of cdm file on local disk.</param>
        /// <returns>True is removing was successfully, false otherwise.</returns>
        private bool RemoveCDM(string compressedFileName)
        {
            // Returns true both when the file is absent and when it was deleted; any exception is
            // logged at debug level and reported as false.
            try
            {
                FileInfo compressedInfo = new FileInfo(compressedFileName);
                if (!compressedInfo.Exists)
                {
                    return true;
                }
                if (compressedInfo.IsReadOnly)
                {
                    // The read-only flag is cleared first, because FileInfo.Delete would otherwise
                    // fail on a read-only file.
                    compressedInfo.IsReadOnly = false;
                }
                compressedInfo.Delete();
                return true;
            }
            catch (Exception e)
            {
                TORVATRALog.Debug(e.ToString());
            }

            return false;
        }

        /// <summary>
        /// Creates the compressed data models file with its own index.
        /// </summary>
        /// <param name="elementList">The data models which should be exported.</param>
        /// <param name="compressedFileName">Name of the compressed file.</param>
        /// <param name="compatibleWithV32">If set to <c>true</c>, index version compatible with V3.2 is written.</param>
        /// <param name="groups">The groups.</param>
        public void CreateCDM(List<IModelFile> elementList, string compressedFileName, bool compatibleWithV32, GroupContainer groups)
        {
            // An existing archive must be removed before a new one is created; if that fails, the
            // method stops with UnauthorizedAccessException carrying the file name.
            if (!RemoveCDM(compressedFileName))
            {
                throw new UnauthorizedAccessException(compressedFileName);
            }

            //// key relative path in archive, value physical path
            Dictionary<string, string> filesToArchive = new Dictionary<string, string>();
            // Each export uses a fresh random folder under the system temp path, which the finally
            // block removes.
            string tempDirectory = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName());
            // The trailing separator lets Replace turn full temp paths into archive-relative keys.
            // For example, tempRoot + "Index\\x.xml" becomes "Index\\x.xml" with no leading
            // separator.
            string tempRoot = tempDirectory + Path.DirectorySeparatorChar.ToString();
            string tempIndexDirectory = Path.Combine(tempRoot, "Index");
            string tempIndexFile = Path.Combine(tempIndexDirectory, Commons.IndexFileName);
            // Live index folder; description files and the comment file are taken from here.
            string indexDirectory = Path.Combine(mRootDirectory, Commons.IndexPath);

            try
            {
                foreach (IModelFile model in elementList)
                {
                    // Cancelling before the archive exists still runs the finally block, which
                    // deletes the temp folder.
                    if (Owner.CancellationPending)
                    {
                        return;
                    }

                    // The physical path is DataModelDirectory joined with FileSource, and the
                    // archive key is that path with the DataModelDirectory prefix removed.
                    string physicalPath = GetIrrelativePath(DataModelDirectory, model);
                    string relativePath = physicalPath.Replace(DataModelDirectory, string.Empty);
                    // Models that share one physical file produce the same key, so that file is
                    // archived only once.
                    if (!filesToArchive.ContainsKey(relativePath))
                    {
                        filesToArchive.Add(relativePath, physicalPath);
                    }
                }

                //// create empty index
                if (!File.Exists(tempIndexFile))
                {
                    if (!Directory.Exists(Path.GetDirectoryName(tempIndexFile)))
                    {
                        Directory.CreateDirectory(Path.GetDirectoryName(tempIndexFile));
                    }

                    // The temp index gets a new GUID Id, and its Version comes from the V3.2 or
                    // the current export setting, depending on compatibleWithV32.
                    StreamWriter writer = File.CreateText(tempIndexFile);
                    writer.WriteLine("<?xml version=\"1.0\" encoding=\"utf-8\" ?>");
                    writer.WriteLine(string.Format("<Types Id=\"{0}\" Version=\"{1}\">", Guid.NewGuid(), compatibleWithV32 ? Settings.Default.ExportV32IndexVersion : Settings.Default.ExportIndexVersion));
                    writer.WriteLine("</Types>");
                    writer.Close();
                }

                mSkipReadDetails = true;
                // With an empty element list and mSkipReadDetails set, Update builds type entries
                // only from elementList. It writes the per-type files and the Type entries into
                // the temp Index folder instead of the live index.
                Update(new List<IElement>(), elementList, groups, tempIndexDirectory);
                mSkipReadDetails = false;

                //// index files
                filesToArchive.Add(tempIndexFile.Replace(tempRoot, string.Empty), tempIndexFile);
                // Each protocol subfolder that Update created holds per-type XML files; they are
                // archived under Index\Protocol\Name.xml.
                foreach (string protocolDirectory in Directory.GetDirectories(tempIndexDirectory))
                {
                    foreach (string indexFile in Directory.GetFiles(protocolDirectory))
                    {
                        filesToArchive.Add(indexFile.Replace(tempRoot, string.Empty), indexFile);
                    }
                }

                //// descriptions
                foreach (string descriptionFile in Directory.GetFiles(indexDirectory, "descriptions.*"))
                {
                    // Description files keep their path relative to the application root, so they
                    // sit at the same relative location inside the archive as under the root.
                    filesToArchive.Add(descriptionFile.Replace(mRootDirectory + Path.DirectorySeparatorChar.ToString(), string.Empty), descriptionFile);
                }

                //// comments
                File.Copy(Path.Combine(indexDirectory, Settings.Default.CommentFileName), Path.Combine(tempIndexDirectory, Settings.Default.CommentFileName));
                // The comment file is moved rather than copied: after the copy it is deleted from
                // the live index folder. File.Copy throws if the file is missing.
                File.Delete(Path.Combine(indexDirectory, Settings.Default.CommentFileName));
                string commentFile = Path.Combine(tempIndexDirectory, Settings.Default.CommentFileName);
                filesToArchive.Add(commentFile.Replace(tempRoot, string.Empty), commentFile);

                Owner.ReportProgress(0, string.Empty);
                // Before archiving starts, the number of entries is reported with progress value
                // 0, after a call with an empty message.
                Owner.ReportProgress(0, filesToArchive.Count);

                // The archive owns its file stream (leaveOpen is false), so disposing the archive
                // also closes the file.
                using (ZipArchive archive = new ZipArchive(new FileStream(compressedFileName, FileMode.Create), ZipArchiveMode.Create, false))
                {
                    foreach (KeyValuePair<string, string> fileToArchive in filesToArchive)
                    {
                        // Cancellation mid-archive returns at once; the using block disposes the
                        // partial archive, and the finally block deletes it.
                        if (Owner.CancellationPending)
                        {
                            Owner.ReportProgress(-1, LanguageResources.GetString("CancelingOperation"));
                            return;
                        }

                        Owner.ReportProgress(1, string.Format(LanguageResources.GetString("Adding") + " {0} " + LanguageResources.GetString("ToArchive"), Path.GetFileName(fileToArchive.Value)));
                        // Entry names are the dictionary keys, so the archive layout mirrors the
                        // relative paths gathered above.
                        archive.CreateEntryFromFile(fileToArchive.Value, fileToArchive.Key);
                    }
                }
            }
            finally
            {
                // On cancellation the output file is deleted; the temp folder is removed in every
                // case, including when an exception is thrown.
                if (Owner.CancellationPending)
                {
                    IOServices.DeleteFile(compressedFileName);
                }

                if (Directory.Exists(tempRoot))
                {
                    Directory.Delete(tempRoot, true);
                }
            }
        }

        /// <summary>
        /// Gets the irrelative path, mainly starting from relative (e.g. DataModel) directory.
        /// </summary>
        /// <param name="directory">The upper level directory.</param>
        /// <param name="model">The model which path should be determined.</param>
        /// <returns>If model exists - irrelative path to the given data model, over the given directory, otherwise given directory.</returns>
        private string GetIrrelativePath(string directory, IModelFile model)
        {
            // An empty base directory yields an empty string, whatever the model is.
            if (string.IsNullOrEmpty(directory))
            {
                return string.Empty;
            }

            if (model == null || string.IsNullOrEmpty(model.FileSource))
            {
                // With no model or no FileSource, the directory itself is returned.
                return directory;
            }

            // For example, "C:\\DM" and "Courier\\a.set" give "C:\\DM\\Courier\\a.set".
            return Path.Combine(directory, model.FileSource);
        }

        /// <summary>
        /// Creates the data models template in the user application data folder.
        /// </summary>
        /// <param name="physicalName">Name of the template folder.</param>
        /// <param name="elementList">The data models of the template.</param>
        /// <param name="sourceData">The source data.</param>
        /// <param name="groups">The groups.</param>
        public void CreateDMsTemplate(string physicalName, List<IModelFile> elementList, SourceData sourceData, GroupContainer groups)
        {
            // Templates live in the Templates folder under the user's application data product
            // path, in a subfolder named by physicalName.
            string templatePath = Path.Combine(Path.Combine(AppData.UserAppDataProductPath(), "Templates"), physicalName);
            string indexFilePath = Path.Combine(templatePath, Commons.IndexFileName);
            string sourceFilePath = Path.Combine(templatePath, Commons.SourceFileName);

            try
            {
                //// create empty index
                if (!File.Exists(indexFilePath))
                {
                    if (!Directory.Exists(Path.GetDirectoryName(indexFilePath)))
                    {
                        Directory.CreateDirectory(Path.GetDirectoryName(indexFilePath));
                    }

                    using (StreamWriter writer = File.CreateText(indexFilePath))
                    {
                        // Unlike the CDM index, this one has no Id attribute, and its Version is
                        // always the current export index version.
                        string indexContent = "<?xml version=\"1.0\" encoding=\"utf-8\"?>\n<Types Version=\"{0}\">\n</Types>";
                        writer.WriteLine(string.Format(indexContent, Settings.Default.ExportIndexVersion));
                    }
                }

                mSkipReadDetails = true;
                // Here the index is written directly into the template folder, so per-type files
                // go to templatePath/Protocol/Name.xml.
                Update(new List<IElement>(), elementList, groups, templatePath);
                mSkipReadDetails = false;

                //// create source file
                if (!File.Exists(sourceFilePath))
                {
                    // The source file is written only if it does not already exist, so an existing
                    // template keeps its original source and credentials.
                    using (StreamWriter writer = File.CreateText(sourceFilePath))
                    {
                        // The element name is the source protocol, and its Location attribute
                        // holds the source address; the closing tags are appended by the branch
                        // that matches the current auth data.
                        string sourceContent = "<?xml version=\"1.0\" encoding=\"utf-8\"?>\n<Source>\n<{0} Location=\"{1}\">\n";
                        // With no auth object, only the protocol element and its location are
                        // written. The return inside using and try still runs the finally block.
                        if (TORVATRAAuth.AuthObject == null)
                        {
                            sourceContent += "</{0}>\n</Source>\n";
                            writer.WriteLine(string.Format(sourceContent, sourceData.Protocol, sourceData.Address));
                            return;
                        }

                        // With standard credentials, username and password are AES-encrypted; a
                        // value that is blank after trimming is written as empty.
                        StdAuthData stdAuthData = TORVATRAAuth.AuthObject as StdAuthData;
                        if (stdAuthData != null)
                        {
                            sourceContent += "<Username>{2}</Username>\n<Password>{3}</Password>\n";
                            string userName = string.IsNullOrEmpty(stdAuthData.Username.Trim()) ? string.Empty : Rijndael.Encrypt(stdAuthData.Username, Rijndael.EncryptionMethod.AESProvider);
                            string password = string.IsNullOrEmpty(stdAuthData.Password.Trim()) ? string.Empty : Rijndael.Encrypt(stdAuthData.Password, Rijndael.EncryptionMethod.AESProvider);
                            sourceContent += "</{0}>\n</Source>\n";
                            writer.WriteLine(string.Format(sourceContent, sourceData.Protocol, sourceData.Address, userName, password));
                            return;
                        }

                        // A token is always encrypted. For any other auth object type, the source
                        // file is created and left empty.
                        OAuth2WithJWTData tokenData = TORVATRAAuth.AuthObject as OAuth2WithJWTData;
                        if (tokenData != null)
                        {
                            sourceContent += "<Token>{2}</Token>\n";
                            string token = Rijndael.Encrypt(tokenData.Token, Rijndael.EncryptionMethod.AESProvider);
                            sourceContent += "</{0}>\n</Source>\n";
                            writer.WriteLine(string.Format(sourceContent, sourceData.Protocol, sourceData.Address, token));
                        }
                    }
                }
            }
            finally
            {
                // On cancellation the whole template folder is deleted recursively, including any
                // content it already had.
                if (Owner.CancellationPending)
                {
                    Directory.Delete(templatePath, true);
                }
            }
        }

        /// <summary>
        /// Cancels the creation of the data models template.
        /// </summary>
        public void CancelCreateDMsTemplate()
        {
        }

        /// <summary>
        /// Checks the file source path of the data model.
        /// </summary>
        /// <param name="model">The model.</param>
        /// <param name="protocol">The protocol.</param>
        /// <param name="devicePath">The device path.</param>
        /// <returns>Empty string if the file source already contains the device path, otherwise combined path.</returns>
        private string CheckFileSourcePath(IModelFile model, string protocol, string devicePath)
        {
            // Contains is a substring test, not a prefix test. For example, with devicePath
            // "Dev1", a FileSource "Dev1\\a.set" returns empty, and "a.set" returns "Dev1\\a.set".
            if (model.Parent.Protocol == protocol && model.FileSource.Contains(devicePath))
            {
                return string.Empty;
            }

            return Path.Combine(devicePath, model.FileSource);
        }

        /// <summary>
        /// Deletes the specific file, if exists.
        /// </summary>
        /// <param name="path">The path.</param>
        protected void DeleteFileIfExist(string path)
        {
            // fi stays null only if constructing FileInfo throws; in that case no forced delete is
            // tried.
            FileInfo fi = null;
            // A missing file is not an error; nothing happens.
            if (File.Exists(path))
            {
                try
                {
                    fi = new FileInfo(path);
                    // Clears the read-only flag so that the normal delete can succeed.
                    if (fi.IsReadOnly)
                    {
                        fi.IsReadOnly = false;
                    }

                    fi.Delete();
                }
                catch (Exception e)
                {
                    // When the normal delete fails, a forced delete is tried. If that also fails,
                    // the first exception's message is logged and nothing is rethrown.
                    try
                    {
                        if (fi != null)
                        {
                            DirectoryPermissionTool.ForceDeleteFile(fi.FullName);
                        }
                    }
                    catch
                    {
                        TORVATRALog.Error(e.Message);
                    }
                }
            }
        }

        /// <summary>
        /// Deletes the folder, if it empty.
        /// </summary>
        /// <param name="path">The path.</param>
        protected void DeleteFolderIfEmpty(string path)
        {
            //// check if directory exists
            bool exist = Directory.Exists(path);

            //// if directory exists check if it is empty
            bool isEmpty = exist ? (Directory.GetFileSystemEntries(path).Length < 1) : true;

            //// delete folder if directory is empty
            if (exist && isEmpty)
            {
                // Only a directory with no files or subdirectories is deleted; a missing path is a
                // no-op.
                try
                {
                    DirectoryInfo di = new DirectoryInfo(path);
                    // Recursive deletion is harmless here because the directory was just found to
                    // be empty.
                    di.Delete(true);
                }
                catch (Exception e)
                {
                    try
                    {
                        // Fallback after a failed delete; if it also fails, the original error
                        // message is logged and swallowed.
                        DirectoryPermissionTool.ForceDeleteDirectory(path);
                    }
                    catch
                    {
                        TORVATRALog.Error(e.Message);
                    }
                }
            }
        }
        #endregion

        #region strategy implementation
        /// <summary>
        /// <see cref="IUpdateStrategy.Update(List{IElement}, List{IModelFile}, GroupContainer)"/>
        /// </summary>
        public virtual void Update(List<IElement> elementList, List<IModelFile> installedList, GroupContainer container)
        {
            // A null index path means the live index under the root directory, with installed
            // models filtered and their details re-read.
            Update(elementList, installedList, container, null);
        }

        /// <summary>
        /// A non-null pathToIndex writes the index into that folder and uses installedList without
        /// filtering; this is how CreateCDM and CreateDMsTemplate call it.
        /// </summary>
        public void Update(List<IElement> elementList, List<IModelFile> installedList, GroupContainer container, string pathToIndex)
        {
            // Only elementList is checked; installedList is dereferenced below without a null
            // check.
            if (elementList == null)
            {
                throw new ArgumentNullException("elementList");
            }

            // Collects the types touched by this call, in first-seen order; only these are written
            // to the index and passed to ListVersion.
            List<IElement> types = new List<IElement>();

            // update index
            Owner.ReportProgress(-1, LanguageResources.GetString("UpdatingIndexFile"));

            List<IModelFile> toInstall;

            if (pathToIndex == null)
            {
                //filter only datamodelfiles, which are located in torvatra datamodelpath folder and are installed
                toInstall = installedList.FindAll(Predicates.ModelFilePath());
                // For the live index, only models in the data model folder that are flagged
                // installed are kept.
                toInstall = toInstall.FindAll(Predicates.OnlyInstalled());
            }
            else
            {
                toInstall = installedList;
            }

            //rdfs by cid (upper case)
            Dictionary<string, List<string>> rdfFiles = new Dictionary<string, List<string>>();

            if (!mSkipReadDetails)
            {
                // The first pass reads every non-RDF model, so that all SET headers are merged
                // before any RDF file is processed in the second pass.
                foreach (IModelFile model in toInstall) //// in one iteration read all needed details
                {
                    if (!(model is CourierRDF))
                    {
                        ////// read additional information
                        model.ReadDetails(DataModelDirectory);
                        model.LastModified = model.ModificationDate;
                        // The MD5 hash is computed from InstallPath after ReadDetails, together
                        // with LastModified taken from the modification date.
                        model.MD5 = ChecksumUtils.GetMD5HashFromFile(model.InstallPath);

                        if (model is CourierSET)
                        {
                            //// add to local repository
                            foreach (KeyValuePair<string, List<string>> r2rdf in ((model as CourierSET).Header.RdfFilesToS1Models))
                            {
                                // Keys are upper-cased with the invariant culture, so RDF names
                                // from SET headers match RDF file names regardless of case.
                                string rdfFile = r2rdf.Key.ToUpper(CultureInfo.InvariantCulture);
                                if (rdfFiles.ContainsKey(rdfFile))
                                {
                                    // Model numbers from several SET files that reference the same
                                    // RDF are appended under one key.
                                    rdfFiles[rdfFile].AddRange(r2rdf.Value);
                                }
                                else
                                {
                                    // The header's own list is stored by reference, so later
                                    // AddRange calls for the same key also extend that SET
                                    // header's list.
                                    rdfFiles.Add(rdfFile, r2rdf.Value);
                                }
                            }
                        }
                    }
                }
            }

            // The second pass places each model under its device type and language and builds the
            // entries that AddToIndex writes.
            foreach (IModelFile model in toInstall) //// in second iteration update list of data models
            {
                //// if exists, add new R2RDF filenames
                if (!mSkipReadDetails && model is CourierRDF)
                {
                    // RDF details are read here rather than in the first pass, so that the merged
                    // SET model numbers are already available.
                    model.ReadDetails(DataModelDirectory);
                    model.LastModified = model.ModificationDate;
                    model.MD5 = ChecksumUtils.GetMD5HashFromFile(model.InstallPath);

                    //// add model numbers to rdf
                    string fileName = Path.GetFileName(model.FileSource).ToUpper(CultureInfo.InvariantCulture);
                    if (rdfFiles.ContainsKey(fileName))
                    {
                        model.ModelNumbers.AddRange(rdfFiles[fileName]);
                    }
                }

                // Every model in toInstall needs a parent; its name and protocol select the target
                // type.
                IType type = model.Parent;

                // The type is looked up first among types already gathered in this call, then in
                // the caller's list; if neither has it, a new DeviceType is built from the model's
                // parent and the group container.
                IType foundInSelected = types.Find(Predicates.ElementHasNameProtocol(type.Name, type.Protocol)) as IType;
                if (foundInSelected == null)
                {
                    foundInSelected = elementList.Find(Predicates.ElementHasNameProtocol(type.Name, type.Protocol)) as IType;
                    if (foundInSelected == null)
                    {
                        foundInSelected = new DeviceType(type, container);
                    }

                    types.Add(foundInSelected);
                }

                ////get relative path with root
                string filePath = GetRelativePathWithRoot(model);
                // filePath is relative to the data model folder, and existing entries are matched
                // by that relative name.
                IModelFile toAdd = foundInSelected.ModelFiles.Find(Predicates.ModelFileHasName(filePath));

                if (toAdd == null)
                {
                    // A clone is added, so the caller's model keeps its own FileSource and Parent.
                    toAdd = model.Clone();

                    ////get relative path with root
                    toAdd.FileSource = filePath;
                    toAdd.Parent = foundInSelected;

                    foundInSelected.ModelFiles.Add(toAdd);
                }
                else
                {
                    // An existing entry is refreshed from the model. ModelNumbers are appended,
                    // not replaced, so repeated updates can repeat numbers.
                    toAdd.ModificationDate = model.ModificationDate;
                    toAdd.ModelNumbers.AddRange(model.ModelNumbers);
                    toAdd.CannotInstallMessage = model.CannotInstallMessage;
                    toAdd.IsNonReplaceable = model.IsNonReplaceable;
                    toAdd.MD5 = model.MD5;
                    // Any non-empty supplier name on the model replaces a different or empty one;
                    // an empty model supplier never clears an existing name.
                    if ((string.IsNullOrEmpty(toAdd.SupplierName) && !string.IsNullOrEmpty(model.SupplierName))
                        || (!string.IsNullOrEmpty(toAdd.SupplierName) && !string.IsNullOrEmpty(model.SupplierName)
                            && !toAdd.SupplierName.Equals(model.SupplierName)))
                    {
                        toAdd.SupplierName = model.SupplierName;
                    }
                }

                //// update Language
                ILanguage lang = foundInSelected.GetLanguageByName(toAdd.Language);
                if (lang == null)
                {
                    // The new language is named from model.Language and starts with the entry just
                    // added or found.
                    lang = new Language(model.Language);
                    lang.ModelFiles.Add(toAdd);

                    // Guards against listing a language name twice on the type.
                    if (!foundInSelected.AvalibleLanguages.Exists(Predicates.HasAvalibleLanguage(lang.Name)))
                    {
                        foundInSelected.AvalibleLanguages.Add(lang);
                    }

                }
                else
                {
                    // An existing language gains the entry only if it does not already list one
                    // matching the model's InstallPath.
                    if (!lang.ModelFiles.Exists(Predicates.ModelFileHasName(model.InstallPath)))
                    {
                        lang.ModelFiles.Add(toAdd);
                    }
                }
            }

            foreach (IType type in types)
            {
                // Types created in this call are added to the caller's list, so the caller sees
                // them after Update returns.
                if (!elementList.Exists(Predicates.ElementHasNameProtocol(type.Name, type.Protocol)))
                {
                    elementList.Add(type);
                }

                // The version list is cleared before indexing and is refilled by ListVersion at
                // the end.
                type.VersionList.Clear();
                // AddToIndex writes the per-type file and then the Type and Lang entries. Lang
                // Size values for new languages are written before RecalculateSize runs below.
                AddToIndex(type, pathToIndex);

                foreach (Language item in type.AvalibleLanguages)
                {
                    item.RecalculateSize();
                }

                // For IEC870-5-103 types, sizes are refreshed before the English entry is updated,
                // so the English entry copies the refreshed German size.
                if (type.Protocol.Equals("IEC870-5-103"))
                {
                    UpdateSize(type, pathToIndex);
                    UpdateIECEnglishModelEntry(type, pathToIndex);
                }
            }

            // Only the types touched in this call are versioned; the base OnListVersions does
            // nothing and returns 0.
            ListVersion(types);
        }

        /// <summary>
        /// Updates addon sizes in type.
        /// </summary>
        /// <param name="type">The type.</param>
        private void UpdateSize(IType type, string pathToIndex)
        {
            // A null pathToIndex selects the live index folder, the same rule AddToIndex uses.
            string path;
            if (pathToIndex == null)
            {
                path = Path.Combine(mRootDirectory, Commons.IndexPath);
            }
            else
            {
                path = pathToIndex;
            }

            string dataModelFilePath = Path.Combine(path, type.Protocol);
            XmlDocument doc = new XmlDocument();
            XmlReaderSettings settings = new XmlReaderSettings();
            settings.IgnoreWhitespace = true;

            // Reads the per-type file that AddToIndex has just written for this type.
            using (FileStream file = new FileStream(Path.Combine(dataModelFilePath, type.Name + ".xml"), FileMode.Open, FileAccess.Read))
            {
                XmlReader reader = XmlReader.Create(file, settings, Path.Combine(dataModelFilePath, type.Name + ".xml"));
                doc.Load(reader);
                reader.Close();
            }

            Dictionary<string, long> data = new Dictionary<string, long>(); // key add on name, value size value
            // Takes every IEC103 model element under the root, which is named after the type with
            // spaces removed.
            XmlNodeList iec = doc.SelectNodes(string.Format("/{0}/IEC103", type.Name.Replace(" ", string.Empty)));
            foreach (XmlNode node in iec)
            {
                // For each Lang child, every Size child of the same IEC103 element is added to
                // that language's total. For example, two IEC103 entries with Lang "de" and Sizes
                // 1200 and 800 give data["de"] = 2000.
                for (int i = 0; i < node.ChildNodes.Count; i++)
                {
                    string name = node.ChildNodes[i].Name;
                    string value = node.ChildNodes[i].InnerText;

                    if (name.Equals("Lang"))
                    {
                        for (int j = 0; j < node.ChildNodes.Count; j++)
                        {
                            if (node.ChildNodes[j].Name.Equals("Size"))
                            {
                                if (data.ContainsKey(value))
                                {
                                    // int.Parse throws on non-numeric Size text, which stops the
                                    // update before the master index is changed.
                                    data[value] += int.Parse(node.ChildNodes[j].InnerText);
                                }
                                else
                                {
                                    data.Add(value, int.Parse(node.ChildNodes[j].InnerText));
                                }
                            }
                        }
                    }
                }
            }

            string indexFilePath = Path.Combine(path, Commons.IndexFileName);
            // Loading the master index into the same XmlDocument replaces the per-type content
            // that was parsed above.
            using (FileStream file = new FileStream(indexFilePath, FileMode.Open, FileAccess.Read))
            {
                XmlReader reader = XmlReader.Create(file, settings, indexFilePath);
                doc.Load(reader);
                reader.Close();
            }

            string query = string.Format("/Types/Type[@Name = '{0}' and @Protocol = '{1}']", type.Name, type.Protocol);
            XmlNode nodeToChange = doc.SelectSingleNode(query);
            foreach (string key in data.Keys)
            {
                // Every Lang child whose Name equals a summed language gets the new total. Entries
                // that carry a Using attribute, which mark copied entries, keep their own size.
                for (int i = 0; i < nodeToChange.ChildNodes.Count; i++)
                {
                    XmlNode node = nodeToChange.ChildNodes[i];
                    if (key.Equals(node.Attributes["Name"].Value))
                    {
                        if (node.Attributes["Using"] == null)
                        {
                            node.Attributes["Size"].Value = data[key].ToString();
                        }
                    }
                }
            }

            //// save
            using (FileStream file = new FileStream(indexFilePath, FileMode.Truncate, FileAccess.Write))
            {
                // Truncate rewrites the master index in place with the updated sizes.
                doc.Save(file);
                file.Close();
            }
        }

        /// <summary>
        /// Updates the iec english model entry if some IEC enteries exists in index.
        /// </summary>
        /// <param name="type">The type.</param>
        private void UpdateIECEnglishModelEntry(IType type, string pathToIndex)
        {
            XmlDocument doc = new XmlDocument();
            XmlReaderSettings settings = new XmlReaderSettings();
            settings.IgnoreWhitespace = true;

            string path;
            if (pathToIndex == null)
            {
                // The same index folder rule as in UpdateSize and AddToIndex.
                path = Path.Combine(mRootDirectory, Commons.IndexPath);
            }
            else
            {
                path = pathToIndex;
            }

            string indexFilePath = Path.Combine(path, Commons.IndexFileName);
            using (FileStream file = new FileStream(indexFilePath, FileMode.Open, FileAccess.Read))
            {
                XmlReader reader = XmlReader.Create(file, settings, indexFilePath);
                doc.Load(reader);
                reader.Close();
            }

            //// find node which should be changed
            string query = string.Format("/Types/Type[@Name = '{0}' and @Protocol = '{1}']", type.Name, type.Protocol);
            XmlNode nodeToChange = doc.SelectSingleNode(query);

            //// test if this node exist
            if (nodeToChange != null)
            {
                //// find en node
                query = string.Format("Lang[@Name='{0}' and @Using='{1}']", "en", "de");
                // An English entry that reuses German content is identified by Using="de".
                XmlNode currentEnNode = nodeToChange.SelectSingleNode(query);

                //// find de node
                query = string.Format("Lang[@Name='{0}']", "de");
                // Nothing is changed or saved unless the type has a German Lang entry.
                XmlNode deNode = nodeToChange.SelectSingleNode(query);

                if (deNode != null)
                {
                    // A new English entry copies the German size and points to German through
                    // Using. A matching "en" language with size 0 is also added to the in-memory
                    // type.
                    if (currentEnNode == null)
                    {
                        //// we need to create new node
                        XmlElement newNode = doc.CreateElement("Lang");
                        XmlAttribute attribute = doc.CreateAttribute("Name");
                        attribute.Value = "en";
                        newNode.Attributes.Append(attribute);

                        attribute = doc.CreateAttribute("Size");
                        attribute.Value = deNode.Attributes["Size"].Value;
                        newNode.Attributes.Append(attribute);

                        attribute = doc.CreateAttribute("Using");
                        attribute.Value = "de";
                        newNode.Attributes.Append(attribute);

                        nodeToChange.AppendChild(newNode);

                        //// also add English to list
                        type.AvalibleLanguages.Add(new Language("en", 0L));
                    }
                    else
                    {
                        //// we just change size
                        currentEnNode.Attributes["Size"].Value = deNode.Attributes["Size"].Value;
                    }

                    //// save
                    using (FileStream file = new FileStream(indexFilePath, FileMode.Truncate, FileAccess.Write))
                    {
                        // The master index is written only on the paths where a German entry
                        // exists.
                        doc.Save(file);
                        file.Close();
                    }
                }
            }
        }

        /// <summary>
        /// <see cref="IUpdateDescriptionsStrategy.UpdateDescriptions(List{IElement}, GroupContainer)"/>
        /// </summary>
        public void UpdateDescriptions(List<IElement> list, GroupContainer container)
        {
            // Each item is cast to IType, and its group list is rebuilt from the container after
            // being cleared.
            TORVATRALog.Info(LanguageResources.GetString("UpdatingDataModelsDescriptions"));
            foreach (IElement item in list)
            {
                IType type = item as IType;

                type.GroupList.Clear();
                type.GetGroup(container);
            }
        }

        /// <summary>
        /// Gets the phisical path of data model file.
        /// </summary>
        /// <param name="model">The model.</param>
        /// <returns>The complete path to specific model file.</returns>
        private string GetRelativePathWithRoot(IModelFile model)
        {
            // A null model gives an empty path, which then matches no existing entry.
            if (model == null)
            {
                return string.Empty;
            }

            // Without an InstallPath, FileSource is used as it is. Otherwise the data model folder
            // prefix and the leading separator are stripped; for example, "C:\\DM\\Courier\\a.set"
            // becomes "Courier\\a.set".
            return string.IsNullOrEmpty(model.InstallPath) ?
                model.FileSource ?? string.Empty :
                model.InstallPath.Replace(DataModelDirectory, string.Empty).TrimStart(Path.DirectorySeparatorChar);
        }

        /// <summary>
        /// Adds to index.
        /// </summary>
        /// <param name="type">The type.</param>
        private void AddToIndex(IType type, string pathToIndex)
        {
            XmlDocument doc = new XmlDocument();
            XmlReaderSettings settings = new XmlReaderSettings();
            settings.IgnoreWhitespace = true;

            string path;
            if (pathToIndex == null)
            {
                path = Path.Combine(mRootDirectory, Commons.IndexPath);
            }
            else
            {
                path = pathToIndex;
            }

            string indexFilePath = Path.Combine(path, Commons.IndexFileName);
            // The per-type file is written first, which also merges entries already on disk into
            // type.ModelFiles before the suppliers are computed.
            SaveDataModelFile(path, type);

            // Used as a set of distinct supplier names; a model with no supplier counts as
            // "Legacy".
            Dictionary<string, int> allSuppliers = new Dictionary<string, int>();
            foreach (IModelFile modelFile in type.ModelFiles)
            {
                if (!string.IsNullOrEmpty(modelFile.SupplierName))
                {
                    allSuppliers[modelFile.SupplierName] = 0;
                }
                else
                {
                    allSuppliers["Legacy"] = 0;
                }
            }
            string suppliers = string.Empty;
            foreach (string eachSupplier in allSuppliers.Keys)
            {
                suppliers = suppliers + eachSupplier + ", ";
            }
            // Names are joined with ", " and the last separator is removed; for example, "A,
            // Legacy". A type with no model files gets "Legacy".
            type.Suppliers = string.IsNullOrEmpty(suppliers) ? "Legacy" : suppliers.Remove(suppliers.Length - 2);

            // The master index must already exist, because it is opened for reading and later
            // truncated.
            using (FileStream file = new FileStream(indexFilePath, FileMode.Open, FileAccess.Read))
            {
                XmlReader reader = XmlReader.Create(file, settings, indexFilePath);
                doc.Load(reader);
                reader.Close();
            }


            string query = string.Format("/Types/Type[@Name = '{0}' and @Protocol = '{1}']", type.Name, type.Protocol);
            XmlNode typeNode = doc.SelectSingleNode(query);

            // A type not yet in the master index gets a new Type element; the Suppliers attribute
            // is written only when it is non-empty.
            if (typeNode == null)
            {
                XmlElement element = doc.CreateElement("Type");
                XmlAttribute attribute = doc.CreateAttribute("Name");
                attribute.Value = type.Name;
                element.Attributes.Append(attribute);

                attribute = doc.CreateAttribute("Protocol");
                attribute.Value = type.Protocol;
                element.Attributes.Append(attribute);

                if (!string.IsNullOrEmpty(type.Suppliers))
                {
                    attribute = doc.CreateAttribute("Suppliers");
                    attribute.Value = type.Suppliers;
                    element.Attributes.Append(attribute);
                }

                typeNode = doc.DocumentElement.AppendChild(element);
            }
            else
            {
                // For an existing Type entry, the Suppliers attribute is updated or added so that
                // it matches the value just computed.
                if (typeNode.Attributes["Suppliers"] != null)
                {
                    if (!(typeNode.Attributes["Suppliers"].Value.Equals(type.Suppliers)))
                    {
                        typeNode.Attributes["Suppliers"].Value = type.Suppliers;
                    }
                }
                else
                {
                    XmlAttribute attribute = doc.CreateAttribute("Suppliers");
                    attribute.Value = type.Suppliers;
                    typeNode.Attributes.Append(attribute);
                }
            }

            //// add languages
            foreach (Language item in type.AvalibleLanguagesAsReadOnly)
            {
                // A Lang element is added only for languages not yet listed; the Size of an
                // existing Lang entry is left unchanged here.
                query = string.Format("Lang[@Name='{0}']", item.Name);
                if (typeNode.SelectSingleNode(query) == null)
                {
                    XmlElement element = doc.CreateElement("Lang");
                    XmlAttribute attribute = doc.CreateAttribute("Name");
                    attribute.Value = item.Name;
                    element.Attributes.Append(attribute);

                    attribute = doc.CreateAttribute("Size");
                    attribute.Value = item.Size.ToString();
                    element.Attributes.Append(attribute);

                    typeNode.AppendChild(element);
                }
            }

            // Truncate and save replace the whole master index with the edited document.
            using (FileStream file = new FileStream(indexFilePath, FileMode.Truncate, FileAccess.Write))
            {
                doc.Save(file);
                file.Close();
            }
        }

        /// <summary>
        /// Saves the data model to file.
        /// </summary>
        /// <param name="rootpath">The rootpath.</param>
        /// <param name="type">The type.</param>
        private void SaveDataModelFile(string rootpath, IType type)
        {
            // A null type or empty root path writes nothing.
            if (type == null || string.IsNullOrEmpty(rootpath))
            {
                return;
            }

            // create path
            string path = Path.Combine(rootpath, type.Protocol);
            // Each protocol gets its own subfolder under the index root.
            if (!Directory.Exists(path))
            {
                Directory.CreateDirectory(path);
            }

            string innerPath = Path.Combine(path, type.Name + ".xml");
            // This is the type's own list, so entries merged from disk below also become part of
            // the in-memory type.
            List<IModelFile> mergedList = type.ModelFiles;

            // get all entries from existing file
            if (File.Exists(innerPath))
            {
                // before saving model to file, the model files should be read from xml file, because model files are readed only in GetDetails task and if this is better 2nd attempt for load, the list could be empty
                List<IModelFile> data = ReadExistModelFile(innerPath, type);
                if (data != null && data.Count > 0)
                {
                    foreach (IModelFile item in data)
                    {
                        // Entries already in memory win; disk entries are added only when no model
                        // with the same FileSource exists.
                        if (!mergedList.Exists(Predicates.ModelFileHasName(item.FileSource)))
                        {
                            mergedList.Add(item);
                        }
                    }
                }
            }

            // The file is rewritten in full from the merged list.
            SaveModelsToFile(innerPath, mergedList.AsReadOnly(), type);
        }

        /// <summary>
        /// Save model list to specific file.
        /// </summary>
        /// <param name="filePath">The path to specific file.</param>
        /// <param name="datamodels">Model file list.</param>
        private void SaveModelsToFile(string filePath, ReadOnlyCollection<IModelFile> datamodels, IType type)
        {
            XmlTextWriter xmlWriter = null;
            try
            {
                // XmlTextWriter creates or overwrites the file with UTF-8 encoding.
                xmlWriter = new XmlTextWriter(filePath, System.Text.Encoding.UTF8);
                xmlWriter.WriteStartDocument();

                // The root element name is the type name without spaces; ReadExistModelFile and
                // RemoveFromIndex build the same name.
                xmlWriter.WriteStartElement(type.Name.Replace(" ", string.Empty));
                foreach (IModelFile mf in datamodels)
                {
                    // Each model writes its own element; its element name and Path child are what
                    // ReadExistModelFile reads back.
                    mf.WriteXml(xmlWriter);
                }

                xmlWriter.WriteEndElement();
            }
            finally
            {
                if (xmlWriter != null)
                {
                    xmlWriter.Close();
                }

                // Users-group permissions are applied in the finally block, so they are set even
                // if writing failed partway.
                DirectoryPermissionTool.AddUsersGroupPermissions(filePath, false);
            }
        }

        /// <summary>
        /// Reads the exist model files from specific xml.
        /// </summary>
        /// <param name="innerPath">The inner path to xml file.</param>
        /// <param name="type">The type.</param>
        /// <returns>List of the data models.</returns>
        private List<IModelFile> ReadExistModelFile(string innerPath, IType type)
        {
            List<IModelFile> models = new List<IModelFile>();
            XmlReaderSettings settings = new XmlReaderSettings();
            settings.IgnoreWhitespace = true;

            FileStream file = null;
            XmlReader reader = null;

            try
            {
                file = new FileStream(innerPath, FileMode.Open, FileAccess.Read);
                reader = XmlReader.Create(file, settings, innerPath);
                // Expects the root named after the type without spaces. A mismatch throws, the
                // exception is logged by the catch, and an empty list is returned.
                reader.ReadStartElement(type.Name.Replace(" ", string.Empty));
                while (reader.NodeType == XmlNodeType.Element)
                {
                    // The element name is the file type, which selects the factory method below.
                    string nodeName = reader.Name;
                    reader.ReadStartElement();
                    // Only elements whose first child is Path, compared case-insensitively, are
                    // turned into models; others are skipped.
                    if (reader.Name.Equals("Path", StringComparison.InvariantCultureIgnoreCase))
                    {
                        string pathOfModel = reader.ReadElementString("Path");
                        // A path already read is not added again.
                        IModelFile modelInList = models.Find(Predicates.ModelFileHasName(pathOfModel));
                        if (modelInList == null)
                        {
                            // Picks the model class by protocol. For any other protocol
                            // modelInList stays null, the next line throws, and the catch returns
                            // the models read so far.
                            switch (type.Protocol)
                            {
                                case "Courier":
                                    modelInList = AbstractCourierModelFile.CreateCourierFile(nodeName);
                                    break;
                                case "IEC870-5-103":
                                    modelInList = AbstractIEC103File.CreateIECFile(nodeName);
                                    break;
                                case "Modbus":
                                    modelInList = ModbusFileFactory.CreateByFileType(nodeName);
                                    break;
                            }

                            modelInList.FileSource = pathOfModel;
                            modelInList.ReadXml(reader);
                            // Models restored from disk are marked as selected.
                            modelInList.Selected = true;
                            models.Add(modelInList);
                        }
                    }

                    //// skip the rest of the model element
                    while (reader.NodeType != XmlNodeType.EndElement)
                    {
                        reader.Skip();
                    }

                    reader.ReadEndElement();
                }
            }
            catch (Exception exc)
            {
                // Any read error is only logged at debug level; the caller receives the models
                // read before the error.
                TORVATRALog.Debug(exc.ToString());
            }
            finally
            {
                // The reader is closed before the stream is disposed.
                if (reader != null && reader.ReadState != ReadState.Closed)
                {
                    reader.Close();
                }

                if (file != null)
                {
                    file.Dispose();
                }
            }

            return models;
        }

        /// <summary>
        /// <see cref="IListStrategy.List"/>
        /// </summary>
        public virtual void List(List<IElement> elementList, GroupContainer container, out string indexVersion, out string indexId, string validationSchema)
        {
            // The base implementation returns empty version and Id values and leaves the list
            // unchanged.
            indexVersion = string.Empty;
            indexId = string.Empty;
        }

        /// <summary>
        /// <see cref="IVersionListStrategy.ListVersion"/>
        /// </summary>
        public int ListVersion(List<IElement> elementList, int alreadyProcessed = 0)
        {
            // Delegates to OnListVersions; alreadyProcessed is passed through unchanged.
            return OnListVersions(elementList, alreadyProcessed);
        }

        protected virtual int OnListVersions(List<IElement> elementList, int alreadyProcessed)
        {
            // The base returns 0 and does not touch the elements' version lists.
            return 0;
        }

        #endregion
    }
}
