/*
 * Handles "IEC870-5-103" device types stored under the root directory. List reads the index into
 * DeviceType objects, and GetDetails loads each type's model files from its own XML file.
 * OnListVersions then groups those files by version, and Uninstall deletes installed files and
 * emptied ICD directories. List should run before the others, since they act on the types and
 * languages it creates. Types already in elementList are reused and types that already hold model
 * files are not reread, so repeated runs build on earlier results. IO and XML errors while reading
 * surface as DeserializationException.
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
using TORVATRA.Driver.Properties;
using TORVATRA.Driver.Element;
using TORVATRA.Driver.Exceptions;
using TORVATRA.Driver.ModelFile.IEC103;
using TORVATRA.Logger;
using Melrovex.Globalization;

namespace TORVATRA.Driver.Workers.UserDriver.Strategy
{
    ///<summary>
    ///Correctly named class to describe what it does
    ///</summary>
    public class UserDriverIEC103Strategy : UserDriverCommonStrategy, IGetDetailsStrategy, IUninstallStrategy
    {
        /// <summary>
        /// Constructor 
        /// </summary>
        public UserDriverIEC103Strategy(string rootPath, BackgroundOperation owner)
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

            FileStream fileStream = null;
            XmlReader reader = null;

            // The index is read from the root path given to the constructor, under
            // Commons.IndexPath.
            string filePath = Path.Combine(this.RootDirectory, Commons.IndexPath);
            filePath = Path.Combine(filePath, Commons.IndexFileName);

            if (!System.IO.File.Exists(filePath))
            {
                throw new IndexNotFoundException(filePath);
            }

            XmlReaderSettings readerSettings = new XmlReaderSettings();
            readerSettings.IgnoreWhitespace = true;

            try
            {
                fileStream = new FileStream(filePath, System.IO.FileMode.Open, System.IO.FileAccess.Read);
                reader = XmlReader.Create(fileStream, readerSettings);
                Owner.ReportProgress(-1, LanguageResources.GetString("ReadingIEC103IndexInfo"));
                // The two Read calls are expected to leave the reader on the root element. Its
                // Version and Id are returned through the out parameters even when the version
                // check then throws.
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

                // Moves to the first child of the root. An empty root leaves the reader on an end
                // element or at EOF, and nothing is listed.
                reader.Read();
                string typeName = String.Empty;
                string protocol = String.Empty;
                string suppliers = String.Empty;
                IType type = null;
                if (!reader.EOF && reader.NodeType != XmlNodeType.EndElement)
                {
                    do
                    {
                        // Cancelling closes both objects and empties elementList before returning.
                        // This discards types listed earlier in this call and any that were passed
                        // in.
                        if (Owner.CancellationPending)
                        {
                            reader.Close();
                            fileStream.Close();
                            elementList.Clear();
                            return;
                        }
                        protocol = reader.GetAttribute("Protocol");
                        // This protocol comparison is case-sensitive, while GetDetails compares
                        // without regard to case.
                        if (protocol.Equals("IEC870-5-103"))
                        {
                            typeName = reader.GetAttribute("Name");
                            suppliers = reader.GetAttribute("Suppliers");
                            Owner.ReportProgress(-1, string.Format("{0} {1}", LanguageResources.GetString("Reading"), typeName));

                            // By default the IEC103 element is not contain the child element (ModelFile)
                            // But can contain if a type read more than once by start up the driver!

                            type = elementList.Find(Predicates.ElementHasNameProtocol(typeName, "IEC870-5-103")) as IType;

                            // An existing type keeps its model files and languages. Only its
                            // suppliers and group are refreshed, and it is not added a second
                            // time.
                            bool isNewType = (null == type);
                            if (isNewType)
                            {
                                type = new DeviceType(typeName, protocol);
                            }
                            if (string.IsNullOrEmpty(suppliers))
                            {
                                suppliers = "Legacy";
                            }
                            type.Suppliers = suppliers;
                            if (null != container)
                            {
                                type.GetGroup(container);
                            }
                            if (isNewType)
                            {
                                elementList.Add(type);
                            }

                            // Steps onto the first Lang child. The inner loop reads that node as a
                            // Lang before any name test.
                            reader.ReadStartElement();

                            string name = string.Empty;
                            long size = -1L;
                            ILanguage language = null;

                            do
                            {
                                name = reader.GetAttribute("Name");
                                // A Lang element with a Using attribute needs no Size and gets
                                // size 0. Otherwise Size must parse as a long, or long.Parse
                                // throws.
                                if (reader.GetAttribute("Using") != null)
                                {
                                    size = 0;
                                }
                                else
                                {
                                    size = long.Parse(reader.GetAttribute("Size"));
                                }

                                // Languages are merged by name. For a reused type, languages
                                // already present keep their earlier size.
                                language = type.AvalibleLanguages.Find(Predicates.HasAvalibleLanguage(name));
                                if (null == language)
                                {
                                    language = new Language(name, size);
                                    type.AvalibleLanguages.Add(language);
                                }
                                reader.ReadStartElement();
                            }
                            while (reader.Name.Equals("Lang"));
                            // Closes the Type element, leaving the reader on the next sibling for
                            // the outer loop's Name test.
                            reader.ReadEndElement();
                        }
                        else
                        {
                            // Skip passes over a non-matching Type element with all its children.
                            reader.Skip();
                        }
                    }
                    while (reader.Name.Equals("Type"));
                }
                // Closed explicitly on success. The finally block then skips the reader because
                // its ReadState is Closed.
                reader.Close();
                fileStream.Close();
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
        /// Gets the details of types found in elementList
        /// </summary>
        /// <exception cref="TORVATRA.Driver.Exceptions.DeserializationException"></exception>
        public void GetDetails(ReadOnlyCollection<IElement> elementList)
        {
            // A null collection is simply ignored, while List and Uninstall throw for null.
            if (null == elementList)
            {
                return;
            }

            // One settings object is shared by every per-type reader created below.
            XmlReaderSettings readerSettings = new XmlReaderSettings();
            readerSettings.IgnoreWhitespace = true;

            foreach (IType type in elementList)
            {
                if (Owner.CancellationPending)
                {
                    return;
                }
                // The protocol match ignores case. Other types are passed over without reporting
                // progress.
                if (type.Protocol.Equals("IEC870-5-103",StringComparison.InvariantCultureIgnoreCase))
                {
                    Owner.ReportProgress(1, LanguageResources.GetString("GettingDetailsOf") + type.Name);
                    // Read only if type doesn't contain modelfiles
                    if ((type.ModelFiles == null) || (type.ModelFiles.Count == 0))
                    {
                        // path like : appdata/torvatra/userdriver/dmdevicetype/iec870-5-103/device.xml
                        string filePath = Path.Combine(this.RootDirectory, Commons.IndexPath);
                        filePath = Path.Combine(filePath, type.Protocol);
                        filePath = Path.Combine(filePath, type.Name + ".xml");
                        // A type listed in the index but without its own XML file aborts the whole
                        // loop with DeserializationException.
                        if (!System.IO.File.Exists(filePath))
                        {
                            throw new DeserializationException("Cannot find type data");
                        }
                        // The using block closes each type's stream, even when a
                        // DeserializationException leaves the block.
                        using (FileStream fileStream = new FileStream(filePath, System.IO.FileMode.Open, System.IO.FileAccess.Read))
                        {
                            XmlReader reader = null;
                            try
                            {
                                reader = XmlReader.Create(fileStream, readerSettings, filePath);
                                // The root must be the type name without spaces, so "Relay A"
                                // expects <RelayA>. Any other name raises XmlException, which is
                                // rethrown wrapped.
                                reader.ReadStartElement(type.Name.Replace(" ", String.Empty));

                                // Clear the old list
                                type.ModelFiles.Clear();

                                while (reader.NodeType == XmlNodeType.Element)
                                {
                                    ILanguage language = null;

                                    string abstractFileName = reader.Name;
                                    reader.ReadStartElement();
                                    string path = reader.ReadElementString("Path");
                                    // The list was just cleared, so only an earlier entry with the
                                    // same Path in this file is found. Such a duplicate is not
                                    // added again.
                                    IModelFile modelFile = type.ModelFiles.Find(Predicates.ModelFileHasName(path));
                                    if (null == modelFile)
                                    {
                                        // The child element's name picks the model-file class.
                                        // ReadXml then reads the fields after Path.
                                        modelFile = AbstractIEC103File.CreateIECFile(abstractFileName);
                                        modelFile.FileSource = path;
                                        modelFile.ReadXml(reader);
                                        modelFile.Selected = true;
                                        modelFile.Parent = type;
                                        type.ModelFiles.Add(modelFile);
                                        language = type.GetLanguageByName(modelFile.Language);
                                        if ((null != language) && (!language.ModelFiles.Exists(Predicates.ModelFileHasName(path))))
                                        {
                                            language.ModelFiles.Add(modelFile);
                                        }
                                    }

                                    language = type.GetLanguageByName(modelFile.Language);
                                    // A file whose language is not one of the type's languages
                                    // ends up unselected. Otherwise the file follows that
                                    // language's Selected flag, for new and duplicate entries
                                    // alike.
                                    modelFile.Selected = (null != language) && language.Selected;

                                    // Skips fields ReadXml left unread, so ReadEndElement closes
                                    // this model-file element before the next sibling is tested.
                                    while (reader.NodeType != XmlNodeType.EndElement)
                                    {
                                        reader.Skip();
                                    }
                                    reader.ReadEndElement();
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
                                if (reader != null && (reader.ReadState != ReadState.Closed))
                                {
                                    reader.Close();
                                }
                            }
                        }
                    }
                }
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
                throw new System.ArgumentNullException("modelFiles");
            }

            List<string> directories = new List<string>();
            string selectedType = string.Empty;
            foreach (IModelFile modelFile in elementList)
            {
                // On cancellation, CancelUninstallDataModels gets the directories collected so
                // far. No empty-directory cleanup runs on this path.
                if (Owner.CancellationPending)
                {
                    if (!String.IsNullOrEmpty(selectedType))
                    {
                        CancelUninstallDataModels(elementList, selectedType, directories);
                    }
                    return WorkerEndState.Cancelled;
                }

                // Only files that IEC103ProtocolService.IsRelated accepts, given their Selected
                // flag, are removed. Others are passed over untouched.
                if (IEC103ProtocolService.IsRelated(modelFile, modelFile.Selected))
                {
                    // Update progress bar
                    Owner.ReportProgress(1, LanguageResources.GetString("RemovingFile") + Path.GetFileName(modelFile.FileSource));

                    // Delete files & folders, if directory is empty the directory will be deleted!
                    string dataModelDirectory = DataModelDirectory;
                    // The IEC103Path setting is inserted under DataModelDirectory unless
                    // FileSource already contains it or FileType is exactly "ICD". For example,
                    // FileSource dev\a.xml with type XML resolves to
                    // DataModelDirectory\<IEC103Path>\dev\a.xml, while an ICD file resolves to
                    // DataModelDirectory\FileSource.
                    if (!modelFile.FileSource.Contains(Settings.Default.IEC103Path) &&
                        !modelFile.FileType.Equals("ICD"))
                    {
                        dataModelDirectory = Path.Combine(DataModelDirectory,Settings.Default.IEC103Path);
                    }
                    string filePath = Path.Combine(dataModelDirectory, modelFile.FileSource);
                    // Shared files stay on disk but are still marked not installed and removed
                    // from their language and from the index.
                    if (!modelFile.Shared)
                    {
                        IOServices.DeleteFile(filePath);
                    }

                    modelFile.IsInstall = false;
                    // Keeps the last parent type name seen, which cancellation passes to
                    // CancelUninstallDataModels.
                    if (null != modelFile.Parent)
                        selectedType = modelFile.Parent.Name;

                    RemoveLanguageFromModels(modelFile);

                    RemoveFromIndex(modelFile);

                    string directory = Path.GetDirectoryName(filePath);
                    // Only directories of IEC103ICD files are collected for the empty-directory
                    // cleanup after the loop. Directories of other file kinds are left in place.
                    if (modelFile is IEC103ICD &&
                        !directories.Contains(directory))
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
            // step counts as zero processed types.
            List<IElement> courierDeviceTypeList = elementList.FindAll(Predicates.ElementProtocol("IEC870-5-103"));
            GetDetails(courierDeviceTypeList.AsReadOnly());
            if (Owner.CancellationPending)
            {
                return 0;
            }
            int processed = 0;
            foreach (IType type in courierDeviceTypeList)
            {
                // Update progress bar
                processed++;
                    // processed is incremented before reporting, so the first type reports
                    // alreadyProcessed + 1.
                    Owner.ReportProgress(alreadyProcessed + processed, LanguageResources.GetString("ReadVersionFor") + type.Name);

                // Get all ModelFiles without version files
                List<IModelFile> modelFiles = type.ModelFiles.FindAll(Predicates.NotVersionFile());

                // Add all ModelFiles to versionList with the key "*" (default)
                if (!type.VersionList.ContainsKey("*"))
                {
                    // When "*" already exists from an earlier call, its list is kept and the newly
                    // filtered list is not stored.
                    type.VersionList.Add("*", modelFiles);
                }
                List<IModelFile> versionFlesList = type.ModelFiles.FindAll(Predicates.VersionFiles());
                foreach (IModelFile modelFile in versionFlesList)
                {
                    if (Owner.CancellationPending)
                    {
                        // Returns the types finished before the current one, since processed
                        // already counts the current one.
                        return (processed - 1);
                    }
                    if (!string.IsNullOrEmpty(modelFile.FileSource))
                    {

                        //  text (file name) + ; if more versions exist
                        string[] globalVersions = (modelFile.Version.Split(new char[] { ';' }, System.StringSplitOptions.RemoveEmptyEntries));
                        // For example, "1.0;2.0;" gives keys "1.0" and "2.0". The file is added to
                        // each key's list, and a key's list is created on first use.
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
                                // A failure for one version is logged at debug level, and the loop
                                // goes on with the next version.
                                TORVATRALog.Debug(ex.ToString());
                            }
                        }
                    }
                }
            }
            return processed;
        }


        /// <summary>
        /// Updates all IEC103 files
        /// </summary>
        public override void Update(List<IElement> elementList, List<IModelFile> installedList, GroupContainer container)
        {
            // Check IEC103 device types based on ModelName
            List<IModelFile> iec103ModelFileList = installedList.FindAll(Predicates.ModelFileProtocol("IEC870-5-103"));
            // Only installed files whose protocol is "IEC870-5-103" reach the shared update logic.
            base.Update(elementList, iec103ModelFileList, container);
        }

    }
}
