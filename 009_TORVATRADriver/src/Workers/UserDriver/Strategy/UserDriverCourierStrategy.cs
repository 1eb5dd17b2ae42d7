/*
 * Reads Courier device types from the user data-model index, then loads each type's model files
 * from a per-type XML file, groups those files by version, and removes installed files. List must
 * run first, because it builds the DeviceType objects and their languages that GetDetails,
 * OnListVersions and Uninstall work on afterwards. OnListVersions calls GetDetails itself before
 * it builds each type's VersionList. Loops check Owner.CancellationPending and report progress
 * through Owner. IO and XML errors while reading are rethrown as DeserializationException.
 */
using System;
using TORVATRA.Driver.Workers.Interface;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.IO;
using TORVATRA.Driver.Workers.Interface.Strategy;
using TORVATRA.Driver.Interface;
using TORVATRA.Driver.Common;
using System.Xml;
using Melrovex.DescriptionReader.Data;
using System.Reflection;
using TORVATRA.Driver.Element;
using TORVATRA.Driver.Exceptions;
using TORVATRA.Driver.ModelFile.Courier;
using TORVATRA.Logger;
using Melrovex.Globalization;

namespace TORVATRA.Driver.Workers.UserDriver.Strategy
{
    ///<summary>
    ///Correctly named class to describe what it does
    ///</summary>
    public class UserDriverCourierStrategy : UserDriverCommonStrategy, IGetDetailsStrategy, IUninstallStrategy
    {
        /// <summary>
        /// Constructor 
        /// </summary>
        public UserDriverCourierStrategy(string rootPath, BackgroundOperation owner)
            :base(rootPath, owner)
        { }

        /// <summary>
        /// Lists the types and modelfiles of UserDriver into elementList
        /// </summary>
        /// <exception cref="TORVATRA.Driver.Exceptions.DeserializationException"></exception>
        /// <exception cref="System.ArgumentNullException"></exception>
        /// <exception cref="System.ArgumentException"></exception>
        public override void List(List<IElement> elementList, GroupContainer container, out string indexVersion, out string indexId, string validationSchema)
        {
            if (elementList == null)
            {
                throw new System.ArgumentNullException("elementList");
            }
            // The index is read from the user data-model folder, not from the root path given to
            // the constructor. A missing index raises IndexNotFoundException before any stream is
            // opened.
            string filePath = Melrovex.Common.Environment.GetFolderPath(Melrovex.Common.MelrovexFolder.UserDataModel);
            filePath = System.IO.Path.Combine(filePath, Commons.IndexFileName);
            if (!System.IO.File.Exists(filePath))
            {
                throw new IndexNotFoundException(filePath);
            }

            FileStream fileStream = null;
            XmlReader reader = null;

            XmlReaderSettings readerSettings = new XmlReaderSettings();
            // Whitespace nodes are dropped, so the Read, ReadStartElement and Name checks below
            // land directly on elements and not on the text between them.
            readerSettings.IgnoreWhitespace = true;

            try
            {
                fileStream = new FileStream(filePath, System.IO.FileMode.Open, System.IO.FileAccess.Read);
                reader = XmlReader.Create(fileStream, readerSettings);
                Owner.ReportProgress(-1, LanguageResources.GetString("ReadingCourierIndexInfo"));
                // The two Read calls are expected to leave the reader on the root element. Its
                // Version and Id attributes are returned through the out parameters.
                reader.Read();
                reader.Read();

                string serviceVersion = Assembly.GetExecutingAssembly().GetName().Version.ToString();

                indexVersion = reader.GetAttribute("Version");
                indexId = reader.GetAttribute("Id");
                if (DriverServiceSettings.CheckIndexVersion)
                {
                    if (string.IsNullOrEmpty(indexVersion) || !serviceVersion.Equals(indexVersion))
                    {
                        reader.Close();
                        fileStream.Close();
                        throw new IndexVersionException("User index error", serviceVersion, indexVersion);
                    }
                }

                // Moves onto the first child of the root. An empty root leaves the reader on its
                // end element, or at EOF, and no types are listed.
                reader.Read();
                string typeName = String.Empty;
                string protocol = String.Empty;
                string suppliers = String.Empty;
                IType type = null;
                if (!reader.EOF && reader.NodeType != XmlNodeType.EndElement)
                {
                    do
                    {
                        // Cancelling returns with the types already added still left in
                        // elementList.
                        if (Owner.CancellationPending)
                        {
                            return;
                        }
                        protocol = reader.GetAttribute("Protocol");
                        // The protocol match ignores case. Other Type elements are skipped whole
                        // by Skip, which also moves to the next sibling for the loop's Name test.
                        if (protocol.Equals("Courier", System.StringComparison.InvariantCultureIgnoreCase))
                        {
                            typeName = reader.GetAttribute("Name");
                            suppliers = reader.GetAttribute("Suppliers");
                            Owner.ReportProgress(-1, string.Format("{0} {1}", LanguageResources.GetString("Reading"), typeName));

                            // A new DeviceType is created for every matching Type element, without
                            // looking for one already in elementList.
                            type = new DeviceType(typeName, protocol);
                            if (string.IsNullOrEmpty(suppliers))
                            {
                                // A missing or empty Suppliers attribute is stored as "Legacy".
                                suppliers = "Legacy";
                            }
                            type.Suppliers = suppliers;
                            // When container is null, the type is added without a group lookup.
                            if (null != container)
                            {
                                type.GetGroup(container);
                            }
                            elementList.Add(type);

                            // Steps inside the Type element onto its first Lang child. The inner
                            // do-while reads that node as a Lang without testing its name first.
                            reader.ReadStartElement();

                            string name = string.Empty;
                            long size = -1L;
                            ILanguage language = null;
                            do
                            {
                                name = reader.GetAttribute("Name");
                                // Size must be present and numeric, or long.Parse throws. Those
                                // exceptions are not among the two kinds wrapped below.
                                size = long.Parse(reader.GetAttribute("Size"));

                                // Languages are merged by name. A repeated Lang name keeps the
                                // first entry and its size, so AvalibleLanguages holds each name
                                // once.
                                language = type.AvalibleLanguages.Find(Predicates.HasAvalibleLanguage(name));
                                if (null == language)
                                {
                                    language = new Language(name, size);
                                    type.AvalibleLanguages.Add(language);
                                }
                                reader.ReadStartElement();
                            }
                            while (reader.Name.Equals("Lang"));
                            // Closes the Type element after its last Lang. This leaves the reader
                            // on the next sibling for the outer loop's test.
                            reader.ReadEndElement();
                        }
                        else
                        {
                            reader.Skip();
                        }
                    }
                    while (reader.Name.Equals("Type"));
                }
            }
            catch (System.IO.IOException ex)
            {
                throw new DeserializationException("File opening error", ex);
            }
            catch (System.Xml.XmlException ex)
            {
                throw new DeserializationException("Reading XML error", ex);
            }
            finally
            {
                // ReadState is checked because the version-mismatch path has already closed the
                // reader.
                if ((reader != null) && (reader.ReadState != ReadState.Closed))
                {
                    reader.Close();
                }
                if (fileStream != null)
                {
                    fileStream.Close();
                }
            }
        }


        /// <summary>
        /// Loads one type's model files from the user data-model folder, then protocol, then type
        /// name plus ".xml". The protocol test here is case-sensitive, so only a Protocol of
        /// exactly "Courier" is read. Types that already hold model files are not reread.
        /// </summary>
        private void GetDetailsSub(IType type)
        {
            if (Owner.CancellationPending || !(type.Protocol.Equals("Courier")))
            {
                return;
            }
            FileStream fileStream = null;
            XmlReader reader = null;
            try
            {
                // Progress is reported with value 1 per type, not the -1 used while listing.
                Owner.ReportProgress(1, LanguageResources.GetString("GettingDetailsOf") + type.Name);
                if ((type.ModelFiles == null) || (type.ModelFiles.Count == 0))
                {
                    string filePath = Melrovex.Common.Environment.GetFolderPath(Melrovex.Common.MelrovexFolder.UserDataModel);
                    filePath = Path.Combine(filePath, type.Protocol);
                    filePath = Path.Combine(filePath, type.Name + ".xml");
                    if (!System.IO.File.Exists(filePath))
                    {
                        throw new DeserializationException("Cannot find type data");
                    }
                    XmlReaderSettings readerSettings = new XmlReaderSettings();
                    readerSettings.IgnoreWhitespace = true;

                    fileStream = new FileStream(filePath, System.IO.FileMode.Open, System.IO.FileAccess.Read);
                    if (fileStream == null)
                    {
                        return;
                    }
                    reader = XmlReader.Create(fileStream, readerSettings, filePath);
                    if (reader == null)
                    {
                        return;
                    }
                    // The root element must be named after the type with spaces removed, so a type
                    // "Relay A" expects <RelayA>. Any other root raises XmlException, which is
                    // rethrown as DeserializationException.
                    reader.ReadStartElement(type.Name.Replace(" ", String.Empty));

                    // Clear the old list
                    type.ModelFiles.Clear();

                    // Each child element is one model file. Its element name picks the file class
                    // from the factory, its first child must be Path, and ReadXml reads the fields
                    // that follow.
                    while (reader.NodeType == XmlNodeType.Element)
                    {
                        string abstractFileName = reader.Name;
                        reader.ReadStartElement();
                        string path = reader.ReadElementString("Path");

                        // The list was cleared above, so this lookup only finds an earlier entry
                        // with the same Path in this same file. Such a duplicate is not added
                        // again; only its selection is refreshed below.
                        IModelFile modelFile = type.ModelFiles.Find(Predicates.ModelFileHasName(path));
                        if (null == modelFile)
                        {
                            // The factory may return null for an element name it does not know.
                            // That entry is then read past without being added to the type or to a
                            // language.
                            modelFile = AbstractCourierModelFile.CreateCourierFile(abstractFileName);
                            if (null != modelFile)
                            {
                                modelFile.FileSource = path;
                                modelFile.ReadXml(reader);
                                // Selected starts as true. Below it is replaced by the Selected
                                // flag of the file's language when the type has that language;
                                // with no matching language it stays true.
                                modelFile.Selected = true;
                                modelFile.Parent = type;
                                type.ModelFiles.Add(modelFile);
                                ILanguage language = type.GetLanguageByName(modelFile.Language);
                                if ((null != language) && (!language.ModelFiles.Exists(Predicates.ModelFileHasName(path))))
                                {
                                    language.ModelFiles.Add(modelFile);
                                }
                            }
                        }

                        if (null != modelFile)
                        {
                            ILanguage language = type.GetLanguageByName(modelFile.Language);
                            if (null != language)
                            {
                                modelFile.Selected = language.Selected;
                            }
                        }

                        // Skips any fields ReadXml left unread, so ReadEndElement can close this
                        // model-file element and the loop can test the next sibling.
                        while (reader.NodeType != XmlNodeType.EndElement)
                        {
                            reader.Skip();
                        }
                        reader.ReadEndElement();
                    }
                }
                return;
            }
            catch (System.IO.IOException ex)
            {
                throw new DeserializationException("File opening error", ex);
            }
            catch (System.Xml.XmlException ex)
            {
                throw new DeserializationException("Reading XML error", ex);
            }
            finally
            {
                // Both objects are released whether the read succeeded or threw.
                if (reader != null)
                {
                    reader.Close();
                    reader = null;
                }
                if (fileStream != null)
                {
                    fileStream.Close();
                    fileStream.Dispose();
                    fileStream = null;
                }
            }
        }


        /// <summary>
        /// Gets the details of types found in elementList
        /// </summary>
        /// <exception cref="TORVATRA.Driver.Exceptions.DeserializationException"></exception>
        public void GetDetails(ReadOnlyCollection<IElement> elementList)
        {
            // Each element is cast to IType. GetDetailsSub ignores non-Courier types and returns
            // at once when cancellation is pending, so the remaining iterations do nothing.
            foreach (IType type in elementList)
            {
                GetDetailsSub(type);
            }
        }


        /// <summary>
        /// Uninstalls all files found in elementList
        /// </summary>
        /// <exception cref="System.ArgumentNullException"></exception>
        public WorkerEndState Uninstall(ReadOnlyCollection<IModelFile> elementList)
        {
            if (elementList == null)
            {
                throw new System.ArgumentNullException("elementList");
            }

            string message = LanguageResources.GetString("RemovingFile");
            List<string> directories = new List<string>();
            // Holds the parent type name of the most recent related file that had a parent.
            // Cancellation passes it to CancelUninstallDataModels only when it is non-empty.
            string selectedType = string.Empty;
            foreach (IModelFile modelFile in elementList)
            {
                // On cancellation the directories collected so far go to
                // CancelUninstallDataModels, and empty ones among them are then removed before
                // Cancelled is returned.
                if (Owner.CancellationPending)
                {
                    if (!String.IsNullOrEmpty(selectedType))
                    {
                        CancelUninstallDataModels(elementList, selectedType, directories);
                    }
                    IOServices.DeleteEmptyDMDeviceDirectories(directories);
                    return WorkerEndState.Cancelled;
                }
                // Only files that CourierProtocolService.IsRelated accepts, given their Selected
                // flag, are uninstalled. Other files are passed over untouched.
                if (CourierProtocolService.IsRelated(modelFile,modelFile.Selected))
                {
                    Owner.ReportProgress(1, message + Path.GetFileName(modelFile.FileSource)); 
                    string filePath = Path.Combine(DataModelDirectory, modelFile.FileSource);

                    // Shared files stay on disk, but they are still marked not installed and
                    // removed from their language and from the index.
                    if (!modelFile.Shared)
                    {
                        IOServices.DeleteFile(filePath);
                    }

                    modelFile.IsInstall = false;
                    if(null != modelFile.Parent)
                        selectedType = modelFile.Parent.Name;

                    RemoveLanguageFromModels(modelFile);

                    RemoveFromIndex(modelFile);


                    // Directories of CourierRDF files are not collected, so they are never
                    // candidates for the empty-directory cleanup.
                    string directory = Path.GetDirectoryName(filePath);

                    if (!directories.Contains(directory) && !(modelFile is CourierRDF))
                        directories.Add(directory);
                }
            }

            IOServices.DeleteEmptyDMDeviceDirectories(directories);

            return WorkerEndState.Succeeded;
        }

        /// <summary>
        /// List only the versions of ModelFiles found in elementList 
        /// </summary>
        /// <returns>Number of processed model files</returns>
        protected override int OnListVersions(List<IElement> elementList, int alreadyProcessed)
        {
            // Details are loaded first so that ModelFiles is filled. A cancellation during that
            // step returns 0 processed types.
            List<IElement> courierDeviceTypeList = elementList.FindAll(Predicates.ElementProtocol("Courier"));
            GetDetails(courierDeviceTypeList.AsReadOnly());
            if (Owner.CancellationPending)
            {
                return 0;
            }
            int processed = 0;
            foreach (IType type in courierDeviceTypeList)
            {
                // Progress is reported before the increment, so the first type reports
                // alreadyProcessed + 0.
                Owner.ReportProgress(alreadyProcessed + processed, LanguageResources.GetString("ReadVersionFor") + type.Name);
                processed++;

                List<IModelFile> modelFiles = type.ModelFiles.FindAll(Predicates.NotVersionFile());
                // The "*" key collects every model file that is not a version file.
                type.VersionList.Add("*", modelFiles);

                List<IModelFile> versionFlesList = type.ModelFiles.FindAll(Predicates.VersionFiles());
                foreach (IModelFile modelFile in versionFlesList)
                {
                    if (Owner.CancellationPending)
                    {
                        // processed was already incremented for the current type, so this returns
                        // only the types finished before it.
                        return (processed - 1);
                    }
                    if (!string.IsNullOrEmpty(modelFile.FileSource))
                    {
                        // Version holds one or more versions separated by ';', with empty parts
                        // dropped. For example, "1.0;2.0;" yields "1.0" and "2.0", and the file is
                        // added under both keys; each key's list is created on first use.
                        string[] globalVersions = (modelFile.Version.Split(new char[] { ';' }, System.StringSplitOptions.RemoveEmptyEntries));
                        foreach (string globalVersion in globalVersions)
                        {
                            try
                            {
                                if (!type.VersionList.ContainsKey(globalVersion))
                                {
                                    type.VersionList.Add(globalVersion, new List<IModelFile>());
                                }
                                type.VersionList[globalVersion].Add(modelFile);
                            }
                            catch (System.Exception ex)
                            {
                                // A failure for one version key is logged at debug level, and the
                                // loop goes on with the next version.
                                TORVATRALog.Debug(ex.ToString());
                            }
                        }
                    }
                }
            }
            return processed;
        }


        /// <summary>
        /// Updates all Courier files
        /// </summary>
        public override void Update(List<IElement> elementList, List<IModelFile> installedList, GroupContainer container)
        {
            // Check Courier device types based on ModelName
            List<IModelFile> courierModelFileList = installedList.FindAll(Predicates.ModelFileProtocol("Courier"));
            // Only installed files of the Courier protocol are passed to the shared update logic.
            base.Update(elementList, courierModelFileList, container);
        }
    }
}
