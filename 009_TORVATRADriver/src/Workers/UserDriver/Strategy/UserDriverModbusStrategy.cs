/*
 * Reads and maintains the Modbus part of a user-driver repository on disk. List parses the
 * repository index XML into device types with suppliers and languages. GetDetails then loads each
 * type's own XML to fill in its model files. OnListVersions calls GetDetails and groups the files
 * by version. Uninstall deletes selected installed Modbus files and tidies their directories, and
 * Update narrows the installed list to Modbus files before the shared update. Every long step
 * reports progress to, and checks cancellation on, the owning background operation.
 */
using System;
using System.IO;
using System.Reflection;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Xml;

using Melrovex.Globalization;
using Melrovex.DescriptionReader.Data;

using TORVATRA.Driver.Common;
using TORVATRA.Driver.Exceptions;
using TORVATRA.Driver.Element;
using TORVATRA.Driver.Interface;
using TORVATRA.Driver.ModelFile.Modbus;
using TORVATRA.Driver.Workers.Interface;
using TORVATRA.Driver.Properties;
using TORVATRA.Driver.Workers.Interface.Strategy;

namespace TORVATRA.Driver.Workers.UserDriver.Strategy 
{
    public class UserDriverModbusStrategy : UserDriverCommonStrategy, IGetDetailsStrategy, IUninstallStrategy
    {
        #region Constructors

        /// <summary>
        /// Loads the supported Modbus models each time a strategy is constructed, reporting through
        /// the owner.
        /// </summary>
        public UserDriverModbusStrategy(string rootPath, BackgroundOperation owner) : base(rootPath, owner) 
        {
            ModbusFileFactory.ReadModbusSupportedModels(Owner);
        }

        #endregion Constructors

        #region Strategy Methods

        /// <summary>
        /// Read the who list of Mtype (excluding the model file) on repository
        /// </summary>
        /// <param name="elementList">Mtype list</param>
        /// <param name="indexVersion">return version index file</param>
        /// <param name="indexId">return id index file</param>
        /// <param name="validationSchema">check xml schema</param>
        public override void List(List<IElement> elementList, GroupContainer container, out string indexVersion, out string indexId, 
                                                                                            string validationSchema)
        {
            #region Variables

            // Declared before the try so the catch blocks can close whatever was opened.
            FileStream fsIndex = null;
            XmlReader xmlReader = null;

            #endregion Variables

            #region Get index file path

            if (elementList == null)
                throw new ArgumentNullException("elementList");

            // The index lives at RootDirectory, then IndexPath, then IndexFileName.
            string indexFilePath = Path.Combine(RootDirectory, Commons.IndexPath);
            indexFilePath = Path.Combine(indexFilePath, Commons.IndexFileName);

            #endregion Get index file path

            // Thrown before the try, so a missing index reaches the caller as
            // IndexNotFoundException, not wrapped in DeserializationException.
            if (!File.Exists(indexFilePath))
                throw new IndexNotFoundException(indexFilePath);

            try
            {

                // Open the xml
                fsIndex = new FileStream(indexFilePath, FileMode.Open, FileAccess.Read);

                XmlReaderSettings settings = new XmlReaderSettings();

                // Skipping whitespace keeps the fixed sequence of Read calls below on element
                // nodes.
                settings.IgnoreWhitespace = true;

                xmlReader = XmlReader.Create(fsIndex, settings);

                Owner.ReportProgress(-1, LanguageResources.GetString("ReadingModbusIndexInfo"));

                xmlReader.Read(); // <DM Version="9.0.0000.0" Id="Modbus_2010-09-08_10-46">
                xmlReader.Read(); // <Types>
                
                // The index version must equal Version.ToString() of this assembly exactly, as an
                // ordinal string match in major.minor.build.revision form.
                string localAssemblyVersion = Assembly.GetExecutingAssembly().GetName().Version.ToString();
                indexVersion = xmlReader.GetAttribute("Version");
                indexId = xmlReader.GetAttribute("Id");

                // Check version of index file for drivers not compatibles
                if (DriverServiceSettings.CheckIndexVersion)
                {
                    // IndexVersionException is not one of the caught types, so the reader and
                    // stream are closed by hand before throwing. A missing or empty version fails
                    // only when CheckIndexVersion is on.
                    if (string.IsNullOrEmpty(indexVersion) || !localAssemblyVersion.Equals(indexVersion))
                    {
                        xmlReader.Close();
                        fsIndex.Close();
                        throw new IndexVersionException("User index error", localAssemblyVersion, indexVersion);
                    }
                }

                xmlReader.Read(); // <Type Protocol="Modbus" Name="090 33 84D-96 / A1" Path="090 33 84D-96 A1" Suppliers="...">

                string elementName = string.Empty;
                string protocol = string.Empty;
                string supplier = string.Empty;
                IType mtype = null;

                // When Types has no children, the loop never runs and elementList is returned
                // unchanged.
                if (!xmlReader.EOF && xmlReader.NodeType != XmlNodeType.EndElement)
                {
                    do
                    {
                        // Cancelling empties the whole list, including any elements the caller
                        // passed in, so a partial result is never returned.
                        if (Owner.CancellationPending)
                        {
                            xmlReader.Close();
                            fsIndex.Close();
                            elementList.Clear();
                            return;
                        }

                        protocol = xmlReader.GetAttribute("Protocol");
                        // Types with any other protocol are skipped whole by Skip below.
                        if (protocol.Equals("Modbus"))
                        {
                            elementName = xmlReader.GetAttribute("Name");
                            supplier = xmlReader.GetAttribute("Suppliers");
                            Owner.ReportProgress(-1, string.Format("{0} {1}", LanguageResources.GetString("Reading"), elementName)); 

                            mtype = elementList.Find(Predicates.ElementHasNameProtocol(elementName, "Modbus")) as IType;
                            // A type listed already is reused, so repeated names add no duplicate
                            // entries.
                            bool isNewType = (null == mtype);
                            if (isNewType)
                                mtype = new DeviceType(elementName, protocol);

                            // A type with no Suppliers attribute is filed under "Legacy".
                            if (string.IsNullOrEmpty(supplier))
                                supplier = "Legacy";

                            // Applied to reused types as well, so the last Type entry with a given
                            // name decides the suppliers.
                            mtype.Suppliers = supplier;

                            if (container != null)
                                mtype.GetGroup(container);
                            
                            if (isNewType)
                                elementList.Add(mtype); // protocol type

                            // Consumes the Type start tag and lands on its first Lang. The
                            // do-while reads one Lang before it tests the name, so each Type is
                            // expected to hold at least one.
                            xmlReader.ReadStartElement(); // <Lang Name="English" Size="461567">
                            string langName = string.Empty;
                            long langSize = -1;

                            ILanguage objLanguage = null;

                            do
                            {
                                langName = xmlReader.GetAttribute("Name");
                                // A Size that is not an integer raises FormatException, which none
                                // of the catch blocks handle, so it leaves unwrapped.
                                langSize = long.Parse(xmlReader.GetAttribute("Size"));

                                // Languages are deduplicated by name, and an existing entry keeps
                                // the size read first.
                                objLanguage = mtype.AvalibleLanguages.Find(Predicates.HasAvalibleLanguage(langName));
                                if (objLanguage == null)
                                {
                                    objLanguage = new Language(langName, langSize);
                                    mtype.AvalibleLanguages.Add(objLanguage);
                                }

                                xmlReader.ReadStartElement();
                            } while (xmlReader.Name.Equals("Lang"));
                            // After the last Lang the reader sits on the Type end tag, so
                            // consuming it moves on to the next Type or to the Types end tag,
                            // which stops the outer loop.
                            xmlReader.ReadEndElement(); // </Type>
                        }
                        else
                            xmlReader.Skip();

                    } while (xmlReader.Name.Equals("Type"));
                }

                // Close stream
                xmlReader.Close();
                fsIndex.Close();
            }
            catch (IOException ex)
            {
                // If it true, the xmlReader couldnt close it while fsIndex was close
                // the error occurred because of a IOError.
                if (xmlReader != null && xmlReader.ReadState != ReadState.Closed)
                    xmlReader.Close();

                if (fsIndex != null)
                    fsIndex.Close();

                // I/O failures are rethrown as DeserializationException with the original as inner
                // exception.
                throw new DeserializationException("File opening error", ex);
            }
            catch (XmlException ex)
            {
                // Same cleanup as the I/O case; XML structure errors, including wrong element
                // order, come out as DeserializationException.
                if (xmlReader != null && xmlReader.ReadState != ReadState.Closed)
                    xmlReader.Close();

                if (fsIndex != null)
                    fsIndex.Close();

                throw new DeserializationException("Reading XML error", ex);
            }
        }

        /// <summary>
        /// Obtiene el detalle de la lista de elementos dada.
        /// </summary>
        /// <param name="elementList">Dicha lista.</param>
        public void GetDetails(ReadOnlyCollection<IElement> elementList)
        {
            #region Variables

            // One reader and stream are reused across types; each is closed before the next type
            // opens a new one.
            FileStream fsReadXml = null;
            XmlReader xmlElement = null;
            IModelFile modelFile = null;

            string fileName = string.Empty;
            string fileSource = string.Empty;
            string nodeName = string.Empty;

            XmlReaderSettings settings = new XmlReaderSettings();
            settings.IgnoreWhitespace = true;

            #endregion Variables

            try
            {
                // The foreach casts every element to IType, so the collection may hold only types.
                foreach (IType mtype in elementList)
                {
                    // Returning here still runs the finally block, which closes a reader left
                    // open.
                    if (Owner.CancellationPending)
                        return;

                    if (mtype.Protocol.Equals("Modbus"))
                    {
                        Owner.ReportProgress(1, LanguageResources.GetString("GettingDetailsOf") + mtype.Name);

                        // If the protocol type is Modbus the model file info are collected
                        if (mtype.ModelFiles == null || mtype.ModelFiles.Count == 0)
                        {
                            // For a type named "ABC 1" the path is RootDirectory, IndexPath,
                            // "Modbus", then "ABC 1.xml", since Protocol is "Modbus" in this
                            // branch.
                            fileName = Path.Combine(RootDirectory, Commons.IndexPath);
                            fileName = Path.Combine(fileName, mtype.Protocol);
                            fileName = Path.Combine(fileName, mtype.Name + ".xml");

                            if (!File.Exists(fileName))
                                throw new DeserializationException("Cannot find type data");

                            fsReadXml = new FileStream(fileName, FileMode.Open, FileAccess.Read);

                            xmlElement = XmlReader.Create(fsReadXml, settings, fileName);

                            // The root element name is the type name with its spaces removed, so
                            // "ABC 1" expects <ABC1>. A different root raises XmlException, which
                            // is then wrapped.
                            nodeName = mtype.Name.Replace(" ", string.Empty);

                            // ------------------------- <DriverName> ---------------------------
                            xmlElement.ReadStartElement(nodeName);

                            mtype.ModelFiles.Clear();
                            while (xmlElement.NodeType == XmlNodeType.Element) // --------------- <File>
                            {
                                if (Owner.CancellationPending)
                                    return;

                                xmlElement.ReadStartElement();

                                // Path must be the first child of each File element, or
                                // ReadElementString throws.
                                fileSource = xmlElement.ReadElementString("Path");

                                // File entries are deduplicated by their Path value within the
                                // type.
                                modelFile = mtype.ModelFiles.Find(Predicates.ModelFileHasName(fileSource));
                                if (modelFile == null)
                                {
                                    // The factory picks the model file class from the space-free
                                    // type name. ReadXml then continues from the element after
                                    // Path.
                                    modelFile = ModbusFileFactory.CreateByDeviceType(nodeName);
                                    modelFile.FileSource = fileSource;
                                    modelFile.ReadXml(xmlElement);
                                    modelFile.Selected = true;
                                    modelFile.Parent = mtype;
                                    mtype.ModelFiles.Add(modelFile);

                                    // Add to ILanguage
                                    ILanguage language = mtype.GetLanguageByName(modelFile.Language);
                                    // The file joins its language's list once, keyed by its Path.
                                    if (!language.ModelFiles.Exists(Predicates.ModelFileHasName(fileSource)))
                                        language.ModelFiles.Add(modelFile);
                                }
                                // Selection always follows the language's Selected flag, for new
                                // and existing files alike, replacing the true set on creation.
                                modelFile.Selected = mtype.GetLanguageByName(modelFile.Language).Selected;

                                // Read others attributes of the file.
                                while (xmlElement.NodeType != XmlNodeType.EndElement)
                                    xmlElement.Skip();

                                xmlElement.ReadEndElement(); // -------------- </File>
                            }

                            // Close stream
                            xmlElement.Close();
                            fsReadXml.Close();
                        }
                    }
                }
            }
            catch (IOException ex)
            {
                // Any I/O failure while reading a type file surfaces as DeserializationException;
                // the finally block below does the cleanup.
                throw new DeserializationException("File opening error", ex);
            }
            catch (XmlException ex)
            {
                throw new DeserializationException("Reading XML error", ex);
            }
            finally
            {
                if (xmlElement != null && xmlElement.ReadState != ReadState.Closed)
                    xmlElement.Close();

                if (fsReadXml != null)
                    fsReadXml.Close();
            }

        }

        #endregion Strategy Methods

        #region IUninstallStrategy Members

        /// <summary>
        /// Uninstall user driver models files. 
        /// </summary>
        /// <param name="elementList">Model file list.</param>
        public WorkerEndState Uninstall(ReadOnlyCollection<IModelFile> elementList)
        {
            // A null list is rejected before any file is touched.
            if (elementList == null)
                throw new ArgumentNullException("Model files list.");
            
            // Directories of the deleted files, each listed once, to be removed later if they are
            // empty.
            List<string> pathSupplierToDelete = new List<string>();
            // Set once any ASettings or Service file is removed; the whole Modbus directory is
            // then deleted at the end.
            bool modelFilesReintroduced = false;
            // Parent name of the last file handled, which the cancellation rollback needs; it
            // stays empty until a file with a parent is processed.
            string nextTypeToSelectName = string.Empty;

            foreach (IModelFile modelFile in elementList)
            {
                // When cancelled, the removals already made are handed to
                // CancelUninstallDataModels, but only if a parent name was recorded. The
                // directories gathered so far are cleaned, and Cancelled is returned.
                if (Owner.CancellationPending)
                {
                    if (!string.IsNullOrEmpty(nextTypeToSelectName))
                        CancelUninstallDataModels(elementList, nextTypeToSelectName, pathSupplierToDelete);

                    IOServices.DeleteEmptyDMDeviceDirectories(pathSupplierToDelete);
                    return WorkerEndState.Cancelled;
                }

                // Files that are unselected, or that are not Modbus files, are left alone.
                if (modelFile.Selected && modelFile is AbstractModbusFile)
                {
                    // For file selected
                    Owner.ReportProgress(1, LanguageResources.GetString("RemovingFile") + Path.GetFileName(modelFile.FileSource));

                    string fileToDelete = Path.Combine(DataModelDirectory, modelFile.FileSource);

                    // Si hay alguno del tipo ASettings o Service pone este flag a true
                    if (!modelFilesReintroduced)
                    {
                        if (modelFile is ModbusASettingsFile || modelFile is ModbusServiceFile)
                            modelFilesReintroduced = true;
                    }

                    // Shared files stay on disk, but they are still marked uninstalled and removed
                    // from their language and the index.
                    if (!modelFile.Shared)
                        IOServices.DeleteFile(fileToDelete);

                    modelFile.IsInstall = false;
                    if (modelFile.Parent != null)
                        nextTypeToSelectName = modelFile.Parent.Name;
                    RemoveLanguageFromModels(modelFile);
                    RemoveFromIndex(modelFile);

                    string directory = Path.GetDirectoryName(fileToDelete);
                    // ASettings directories are not queued for empty-directory cleanup, because
                    // those files trigger removal of the whole Modbus directory instead.
                    if (!pathSupplierToDelete.Contains(directory) && !(modelFile is ModbusASettingsFile))
                        pathSupplierToDelete.Add(directory);
                }
            }

            // With an ASettings or Service file among those removed, the full
            // DataModelDirectory/ModbusPath tree is deleted. Otherwise only the supplier
            // directories left empty are.
            if (modelFilesReintroduced)
            {
                IOServices.DeleteDMDeviceDirectory(Path.Combine(DataModelDirectory, Settings.Default.ModbusPath));
            }
            else // Else, delete the empty supplier directories
                IOServices.DeleteEmptyDMDeviceDirectories(pathSupplierToDelete);

            return WorkerEndState.Succeeded;
        }

        #endregion

        protected override int OnListVersions(List<IElement> elementList, int alreadyProcessed)
        {
            // GetDetails runs first so each Modbus type has its model files before they are
            // grouped.
            List<IElement> modbusElements = elementList.FindAll(Predicates.ElementProtocol("Modbus"));
            GetDetails(modbusElements.AsReadOnly());

            // Cancellation during GetDetails counts as no types processed.
            if (Owner.CancellationPending)
                return 0;

            int currentIteration = 0;

            foreach (IType mtype in modbusElements)
            {
                // The progress value continues from the caller's count; with alreadyProcessed at
                // 5, the third type reports 7.
                Owner.ReportProgress(alreadyProcessed + currentIteration, LanguageResources.GetString("ReadVersionFor") + mtype.Name);
                currentIteration++;

                List<IModelFile> notVersionFiles = mtype.ModelFiles.FindAll(Predicates.NotVersionFile());

                // The "*" key holds the files that carry no version and is added only once per
                // type.
                if (!mtype.VersionList.ContainsKey("*"))
                    mtype.VersionList.Add("*", notVersionFiles);

                List<IModelFile> versionFiles = mtype.ModelFiles.FindAll(Predicates.VersionFiles());

                foreach (IModelFile modelFile in versionFiles)
                {
                    // Returns the number of types finished before this one; cancelling inside the
                    // second type returns 1.
                    if (Owner.CancellationPending)
                        return currentIteration - 1;

                    if (!string.IsNullOrEmpty(modelFile.FileSource))
                    {
                        string version = modelFile.Version;
                        // Versions are separated by ';' and empty parts are dropped, so "1.0;;2.0"
                        // files the model under both "1.0" and "2.0".
                        string[] versions = version.Split(new char[] { ';' }, StringSplitOptions.RemoveEmptyEntries);
                    
                        foreach (string s in versions)
                        {
                            // A failure for one version key is logged at debug level and skipped,
                            // so the rest are still grouped.
                            try
                            {
                                if (!mtype.VersionList.ContainsKey(s))
                                    mtype.VersionList.Add(s, new List<IModelFile>());

                                mtype.VersionList[s].Add(modelFile);
                            }
                            catch (Exception ex)
                            {
                                Logger.TORVATRALog.Debug(ex.ToString());
                            }                            
                        }
                    }                    
                }
            }

            // Number of Modbus types processed, which the caller can add to its running progress
            // count.
            return currentIteration;
        }

        public override void Update(List<IElement> elementList, List<IModelFile> installedList, GroupContainer container)
        {
            // Only Modbus model files go to the shared update, so installed files of other
            // protocols are left out of it.
            List<IModelFile> installedModbusList = installedList.FindAll(Predicates.ModelFileProtocol("Modbus"));

            base.Update(elementList, installedModbusList, container);
        }
    }
}
