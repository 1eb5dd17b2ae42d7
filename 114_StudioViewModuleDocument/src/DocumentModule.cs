/*
 * Handles the document commands of the studio's project tree. It opens files in internal or
 * external editors and compares two files. It imports and exports settings, adds new or existing
 * files to a folder, saves disturbance records under a new name, and extracts settings, events and
 * IEC 61850 banks from devices. Most handlers take DataFacade.SelectedElement, narrow it to a file
 * or folder proxy, show dialogs, then run a worker inside a ProgressDialog and insert the
 * resulting database elements under the folder through DataFacade.MainContainer. A comparison
 * spans two commands: the first stores the selected element as a context element, and the second
 * reads it back, compares it with the new selection and removes it. OnInstall and OnUninstall
 * attach and detach the storage-loaded and remote-control handlers as a pair, and
 * Settings.Default.CapeCommonFolder carries the last import or export directory between calls.
 */
using Studio.MsgBox;
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.Diagnostics;
using System.Globalization;
using System.IO;
using System.Text;
using System.Windows.Forms;
using Melrovex.Common;
using Melrovex.Globalization;
using Studio.Data.Driver;
using Studio.Data.Driver.Courier;
using Studio.Data.Driver.File;
using Studio.Data.Facade;
using Studio.Data.Facade.FilesManagement;
using Studio.Data.Facade.Settings.Export;
using Studio.Data.Facade.Settings.Import;
using Studio.Data.Facade.Workers;
using Studio.Data.Facade.Workers.AddExistingFileWorkers;
using Studio.Data.Facade.Workers.EProWorkers;
using Studio.Data.Library;
using Studio.Data.Library.Device.Connection;
using Studio.Data.Model;
using Studio.Data.Model.Configuration;
using Studio.Data.Model.Configuration.Connection;
using Studio.Data.Model.Events;
using Studio.Infrastructure;
using Studio.Registry;
using Studio.Security;
using Studio.Settings.Properties;
using Studio.View.Controls.Dialog;
using Studio.View.Library.Module;
using Studio.View.Module.Document.Dialogs;
using Studio.View.Module.Document.SettingsDocumentContext;
using WinFormsUI.Docking;

namespace Studio.View.Module.Document
{
    using Settings = Studio.Settings.Properties.Settings;

    /// <summary>
    /// Public handlers carry CommandHandler attributes naming the commands they serve; several
    /// methods share the FileFolderOperation command, and each of those tests Processed and the
    /// folder type so only one of them claims a given folder operation.
    /// </summary>
    public class DocumentModule : AbstractViewModule
    {
        /// <summary>
        /// Used for analysis files in OnNodeOpen. For a path C:\r\a.dat and a data model path D:\m
        /// it yields /FC:\r\a.dat" "/MD:\m, with the quote pair sitting between the two switches.
        /// </summary>
        protected const string BTCCommandLineFormat = "/F{0}\" \"/M{1}";
        /// <summary>
        /// OnInitialize runs in the constructor so the default folder is set before any handler
        /// reads it.
        /// </summary>
        public DocumentModule()
        {
            OnInitialize();
        }

        /// <summary>
        /// Fills CapeCommonFolder with the user's Personal (documents) folder only when it is null
        /// or empty; an existing value, such as the directory last chosen for an import or export,
        /// is kept.
        /// </summary>
        protected void OnInitialize()
        {
            // Initialize default common folder if necessary
            if (string.IsNullOrEmpty(Settings.Default.CapeCommonFolder))
            {
                Settings.Default.CapeCommonFolder = Environment.GetFolderPath(Environment.SpecialFolder.Personal);
            }
        }

        /// <summary>
        /// Handler of storage loaded event. Retrieves the driver directory from the path of the loaded storage.
        /// </summary>
        /// <param name="sender"> Sender object.</param>
        /// <param name="e"> Event arguments.</param>
        private void OnStorageLoaded(object sender, OperationEventArgs e)
        {
            // e.Content may hold something other than a DataStorage; the as-cast turns that into
            // null so the test below skips it.
            DataStorage storage = e.Content as DataStorage;
            // Contains guards the indexer and the StorageProxy cast below, so only a loaded
            // storage the facade has a proxy for is used.
            if (storage != null && storage.IsLoaded && DataFacade.Proxies.Contains(storage))
            {
                StorageProxy proxy = (StorageProxy)DataFacade.Proxies[storage];
                // The driver storage directory follows the path of the loaded storage proxy, so
                // each storage load resets it.
                DataFacade.Drivers.SetStorageDirectory(proxy.Path);
            }
        }

        protected override void OnInstall()
        {
            // These subscriptions must be removed in OnUninstall with the same handler methods;
            // otherwise the facade and the remote control keep calling into an uninstalled module.
            DataFacade.MainContainer.StorageLoaded += OnStorageLoaded;
            RemoteControl.CommandLineUpdated += OnRemoteControlSeviceCommandLineUpdated;
        }

        protected override void OnUninstall()
        {
            DataFacade.MainContainer.StorageLoaded -= OnStorageLoaded;
            RemoteControl.CommandLineUpdated -= OnRemoteControlSeviceCommandLineUpdated;
        }

        public override string Name
        {
            get { return "DocumentModule"; }
        }

        /// <summary>
        /// Reacts to a command line passed on by the remote control service. The first entry must
        /// be this executable's path, compared case-insensitively, and the remaining entries are
        /// handed one by one to HandleRemoteControlServiceCommandLineArgument until one of them
        /// marks the event handled.
        /// </summary>
        private void OnRemoteControlSeviceCommandLineUpdated(object sender, CommandLineUpdatedEventArgs e)
        {
            String[] commandLin = e.Content;
            // Fewer than two entries means there is no argument after the executable path.
            if (commandLin.Length < 2)
            {
                return;
            }

            if (!String.Equals(Application.ExecutablePath, commandLin[0], StringComparison.OrdinalIgnoreCase))
            {
                return;
            }

            // The loop also tests e.Handled, so if a handler earlier in the event chain already
            // set it, not even the first argument is processed.
            for (int i = 1; (i < commandLin.Length) && !e.Handled; i++)
            {
                e.Handled = HandleRemoteControlServiceCommandLineArgument(commandLin[i]);
            }
        }

        private bool HandleRemoteControlServiceCommandLineArgument(string argument)
        {
            // Each argument is taken as a file path; a path that names no existing file returns
            // false.
            FileInfo fileInfo = new FileInfo(argument);
            if (!fileInfo.Exists)
            {
                return false;
            }

            // The extension is read without its leading dot, so for report.set it becomes set.
            string fileExt = fileInfo.Extension;
            if (fileExt.StartsWith("."))
            {
                fileExt = fileExt.Remove(0, 1);
            }

            return false;
        }

        /// <summary>
        /// Compares two files that could contain settings and loads the result.
        /// </summary>
        /// <param name="proxyA">File A.</param>
        /// <param name="proxyB">File B.</param>
        private void CompareFiles(IFileProxy proxyA, IFileProxy proxyB)
        {
            // A null proxy on either side, for example when no element was stored for comparison
            // or the selection is not a file, ends the comparison silently.
            if (proxyA == null || proxyB == null) return;

            IFilesComparator comparator;

            // Both paths must exist on disk. If A exists the message names B, otherwise it names
            // A, so only one missing file is reported even when both are absent.
            if (!File.Exists(proxyA.Path) || !File.Exists(proxyB.Path))
            {
                string notExistingFile = File.Exists(proxyA.Path) ? proxyB.Path : proxyA.Path;
                StudioMessageBox.Show(LanguageResources.GetString("FileNotExistOnDisk") + " : " + notExistingFile + " .", LanguageResources.GetString("Warning"), MessageBoxButtons.OK, MessageBoxIcon.Error);
                return;
            }

            // Open editors can hold unsaved changes. The user must confirm with OK before
            // comparing while either open document is modified, and Cancel ends the comparison.
            if (FilesManager.OpenFiles.Contains(proxyA) || FilesManager.OpenFiles.Contains(proxyB))
            {
                AbstractFileDocument documentA = (FilesManager.OpenFiles.Contains(proxyA)) ? FilesManager.OpenFiles[proxyA] as AbstractFileDocument : null;
                AbstractFileDocument documentB = (FilesManager.OpenFiles.Contains(proxyB)) ? FilesManager.OpenFiles[proxyB] as AbstractFileDocument : null;
                if ((documentA != null && documentA.Modified) || (documentB != null && documentB.Modified))
                {
                    if (StudioMessageBox.Show(LanguageResources.GetString("AreYouSureToCompareUnsaved"), LanguageResources.GetString("Warning"), MessageBoxButtons.OKCancel, MessageBoxIcon.Warning) == DialogResult.Cancel)
                        return;
                }
            }

            // The comparator is chosen from proxyA alone, so the type of the first file decides
            // how both are compared; with no comparator nothing happens and no message is shown.
            comparator = FilesManager.Comparators.GetComparatorFor(proxyA);
            if (comparator != null)
            {
                comparator.CompareFiles(ExtenstionSites[KnownExtensionSites.DockPanel] as DockPanel, proxyA, proxyB);    
            }
        }

        /// <summary>
        /// A first selection and a reselection both store the selected element as the left-hand
        /// file of a later CompareSettingsFiles command.
        /// </summary>
        [CommandHandler("CompareSettingsFileTo")]
        [CommandHandler("CompareSettingsFileReselect")]
        public void OnSelectSettingsFileToCompare(object sender, EventArgs args)
        {
            DataFacade.ContextElements.AddItem(new ToCompareSettingsContextElement(DataFacade.SelectedElement));
        }

        [CommandHandler("CompareSettingsFiles")]
        public void OnCompareSettingsFiles(object sender, EventArgs args)
        {
            // Compares the element stored by CompareSettingsFileTo (proxyA) with the current
            // selection (proxyB); either one that is not an IFileProxy becomes null, and
            // CompareFiles then returns at once.
            CompareFiles(DataFacade.ContextElements.GetElementAt<ToCompareSettingsContextElement>() as IFileProxy, DataFacade.SelectedElement as IFileProxy);
            // The stored element is removed whatever the outcome, so the next comparison has to
            // start again with CompareSettingsFileTo.
            DataFacade.ContextElements.Remove<ToCompareSettingsContextElement>();
        }

        /// <summary>
        /// Dnp counterpart of the settings selection; it uses its own context element type, so it
        /// is kept apart from a pending settings comparison.
        /// </summary>
        [CommandHandler("CompareDnpFileTo")]
        [CommandHandler("CompareDnpFileReselect")]
        public void OnSelectDnpFileToCompare(object sender, EventArgs args)
        {
            DataFacade.ContextElements.AddItem(new ToCompareDnpContextElement(DataFacade.SelectedElement));
        }

        [CommandHandler("CompareDnpFiles")]
        public void OnCompareDnpFiles(object sender, EventArgs args)
        {
            // Same flow as OnCompareSettingsFiles, reading and then removing the Dnp context
            // element.
            CompareFiles(DataFacade.ContextElements.GetElementAt<ToCompareDnpContextElement>() as IFileProxy, DataFacade.SelectedElement as IFileProxy);
            DataFacade.ContextElements.Remove<ToCompareDnpContextElement>();
        }

        [CommandHandler("CompareSettingsFileWithExternal")]
        public void OnCompareSettingsFileWithExternal(object sender, EventArgs args)
        {
            // The pending context element is cleared only when the user picked a file; cancelling
            // the file dialog keeps it for a later comparison.
            if (CompareFileWithExternal())
            {
                DataFacade.ContextElements.Remove<ToCompareSettingsContextElement>();
            }
        }

        [CommandHandler("CompareDnpFileWithExternal")]
        public void OnCompareDnpFileWithExternal(object sender, EventArgs args)
        {
            if (CompareFileWithExternal())
            {
                DataFacade.ContextElements.Remove<ToCompareDnpContextElement>();
            }
        }

        /// <summary>
        /// Compares a selected file with user selected file.
        /// </summary>
        /// <returns>True if comparison will be done.</returns>
        public bool CompareFileWithExternal()
        {
            bool result = false;
            IFileProxy proxy;
            if (IsFileProxySelected(out proxy))
            {
                // The extension builds the dialog filter. It is lower-cased, so .SET becomes .set.
                // A name without an extension leaves it empty, which makes the filter *, matching
                // every file.
                string ext = Path.GetExtension(proxy.Path);
                if (!string.IsNullOrEmpty(ext))
                {
                    ext = ext.ToLower();
                }
                // Get folder in order to get a filter to apply
                DataFileFolder dataFileFolder = proxy.Data.GetFirstParentByType<DataFileFolder>();

                using (OpenFileDialog fileDialog = new OpenFileDialog())
                {
                    fileDialog.RestoreDirectory = true;
                    fileDialog.Title = LanguageResources.GetString("PleaseSelectFileToCompareWith");
                    // With a folder description Settings and extension .set, the filter reads
                    // Settings (*.set)|*.set.
                    fileDialog.Filter = string.Format("{0} (*{1})|*{1}", dataFileFolder.Description, ext);

                    fileDialog.FilterIndex = 1;

                    fileDialog.CheckFileExists = true;
                    fileDialog.CheckPathExists = true;
                    if (fileDialog.ShowDialog(ServicesManager.Get<IApplicationController>().GetActiveForm()) == DialogResult.OK)
                    {
                        // The chosen external file is wrapped in a DummyFileProxy so CompareFiles
                        // can handle it like a project file.
                        DummyFileProxy dummyFileProxy = new DummyFileProxy(fileDialog.FileName);
                        CompareFiles(proxy, dummyFileProxy);
                        // True means only that a file was chosen; CompareFiles may still have
                        // stopped on a missing file, a cancelled warning or a missing comparator.
                        result = true;
                    }
                }
            }

            return result;
        }

        /// <summary>
        /// Compares the selected file with a given path without asking the user. When
        /// deleteFileWhenFinished is true the dummy proxy is marked temporary, and unicodeFileName
        /// becomes its UnicodeFileName; OnSettingsFileImportXml uses this to compare an imported
        /// file with its backup.
        /// </summary>
        public bool CompareFileWithExternal(string fileName, bool deleteFileWhenFinished = false, string unicodeFileName = "")
        {
            bool result = false;
            IFileProxy proxy;
            if (IsFileProxySelected(out proxy))
            {
                DummyFileProxy dummyFileProxy = new DummyFileProxy(fileName);
                dummyFileProxy.FileIsTemporary = deleteFileWhenFinished;
                dummyFileProxy.UnicodeFileName = unicodeFileName;
                CompareFiles(proxy, dummyFileProxy);
                // Returns true whenever a file proxy is selected, whatever CompareFiles then did.
                result = true;
            }
            return result;
        }

        /// <summary>
        /// Exports the selected settings file. An options dialog picks the format and flags, a save
        /// dialog picks the destination, and ExportSettingsFileWorker then runs under a progress
        /// dialog. Cancelling either dialog ends the command with nothing written.
        /// </summary>
        [CommandHandler("SettingsFileExport")]
        public void OnSettingsFileExport(object sender, EventArgs args)
        {
            IFileProxy proxy;
            // Check if selected file is valid and opened file is accessible
            if (!IsFileProxySelected(out proxy)) return;

            // Checkboxes for extraction options
            using (DialogExportSettings dialog = new DialogExportSettings(LanguageResources.GetString("ExportSettings")))
            {
                // Show dialog user interface to allow user choose the destination
                if (dialog.ShowDialog(ServicesManager.Get<IApplicationController>().GetActiveForm()) != DialogResult.OK) return;

                // Check if unicode name is available
                string proxyName = proxy.Data.Name;
                if (!Settings.Default.ExportShortFileNames)
                {
                    // With ExportShortFileNames off, the suggested name comes from the file's long
                    // name instead of the element name; only its part without extension is reused
                    // below.
                    proxyName = FileUtilities.GetLongNameForFile(proxy);
                }

                // User interface to select destination
                using (SaveFileDialog fileDialog = new SaveFileDialog())
                {
                    fileDialog.InitialDirectory = Settings.Default.CapeCommonFolder;
                    // CAPE is the fallback format when none of the other options is checked.
                    ExportFormat format = ExportFormat.CAPE;

                    // Options are tested in a fixed order (CSV, text, XLS, XRIO, XML), so the
                    // first checked one wins; with CSV checked, a proxy name relay1.set gives the
                    // suggested name relay1.csv.
                    if (dialog.IsCSVChecked)
                    {
                        fileDialog.FileName = string.Format(CultureInfo.InvariantCulture, "{0}.csv", Path.GetFileNameWithoutExtension(proxyName));
                        fileDialog.Filter = string.Format(LanguageResources.CultureInformation, "CSV (Comma Separated Value file) (*.csv)|*.csv|{0} (*.*)|*.*", LanguageResources.GetString("AllFiles"));

                        fileDialog.DefaultExt = "csv";
                        format = ExportFormat.CSV;
                    }
                    else if (dialog.IsTextChecked)
                    {
                        fileDialog.FileName = string.Format(CultureInfo.InvariantCulture, "{0}.txt", Path.GetFileNameWithoutExtension(proxyName));
                        fileDialog.Filter = string.Format(LanguageResources.CultureInformation, "{0} (*.txt)|*.txt|{1} (*.*)|*.*", LanguageResources.GetString("Text"), LanguageResources.GetString("AllFiles"));

                        fileDialog.DefaultExt = "txt";
                        // The text option maps to ExportFormat.TextCape and the XLS option to
                        // ExportFormat.TABLE.
                        format = ExportFormat.TextCape;
                    }
                    else if (dialog.IsXLSChecked)
                    {
                        fileDialog.FileName = string.Format(CultureInfo.InvariantCulture, "{0}.xls", Path.GetFileNameWithoutExtension(proxyName));
                        fileDialog.Filter = string.Format(LanguageResources.CultureInformation, "Microsoft excel (*.xls)|*.xls|{0} (*.*)|*.*", LanguageResources.GetString("AllFiles"));

                        fileDialog.DefaultExt = "xls";
                        format = ExportFormat.TABLE;
                    }
                    else if (dialog.IsXRIOChecked)
                    {
                        fileDialog.FileName = string.Format(CultureInfo.InvariantCulture, "{0}.xrio", Path.GetFileNameWithoutExtension(proxyName));
                        fileDialog.Filter = string.Format(LanguageResources.CultureInformation, "XRIO (*.xrio)|*.xrio|{0} (*.*)|*.*", LanguageResources.GetString("AllFiles"));

                        fileDialog.DefaultExt = "xrio";
                        format = ExportFormat.XRIO;
                    }
                    else if (dialog.IsXMLChecked)
                    {
                        fileDialog.FileName = string.Format(CultureInfo.InvariantCulture, "{0}.xml", Path.GetFileNameWithoutExtension(proxyName));
                        fileDialog.Filter = string.Format(LanguageResources.CultureInformation, "XML (*.xml)|*.xml|{0} (*.*)|*.*", LanguageResources.GetString("AllFiles"));

                        fileDialog.DefaultExt = "xml";
                        format = ExportFormat.XML;
                    }
                    else  //Cape by default checked
                    {
                        fileDialog.FileName = string.Format(CultureInfo.InvariantCulture, "{0}.cape", Path.GetFileNameWithoutExtension(proxyName));
                        fileDialog.Filter = string.Format(LanguageResources.CultureInformation, "{0} (CAPE) (*.cape)|*.cape|{1} (*.*)|*.*", LanguageResources.GetString("Text"), LanguageResources.GetString("AllFiles"));

                        fileDialog.DefaultExt = "cape";
                        format = ExportFormat.CAPE;
                    }

                    fileDialog.FilterIndex = 0;
                    fileDialog.RestoreDirectory = true;
                    // AddExtension appends DefaultExt when the user types a name without an
                    // extension, and OverwritePrompt asks before an existing file is replaced.
                    fileDialog.AddExtension = true;
                    fileDialog.OverwritePrompt = true;

                    // Get destination path
                    if (fileDialog.ShowDialog(ServicesManager.Get<IApplicationController>().GetActiveForm()) != DialogResult.OK) return;

                    // Store dialog options
                    Settings.Default.CapeCommonFolder = Path.GetDirectoryName(fileDialog.FileName);
                    // The directory is stored before the export runs, so the next dialog starts
                    // there even if the export fails.
                    string exportFileName = fileDialog.FileName;

                    // Create worker
                    using (ExportSettingsFileWorker worker = new ExportSettingsFileWorker(DataFacade, proxy, exportFileName, format, dialog.ExportReadOnly, dialog.ExportHidden, dialog.ExportHexadecimalFormat))
                    {
                        // Create a progress user interface while extracting
                        ProgressDialog progressDialog = ProgressDialog.Create(LanguageResources.GetString("ExportSettingsFile") + "...", LanguageResources.GetString("PleaseWait") + "...",
                                                                              worker, false, false);

                        // The progress dialog is disposed right after Start returns; the worker is
                        // disposed at the end of its using block.
                        progressDialog.Start(ServicesManager.Get<IApplicationController>().GetActiveForm());
                        progressDialog.Dispose();
                    }
                    GC.Collect();
                }
            }
        }

        /// <summary>
        /// Imports an Excel (.xls) file into the selected settings file through
        /// ImportSettingsFileWorker. The chosen file's directory is stored in CapeCommonFolder
        /// before the import runs, as in the export handler.
        /// </summary>
        private void OnSettingsFileImportXls(IFileProxy fileProxy)
        {
            string sortFileName = fileProxy.TypedData.Name;
            if (!Settings.Default.ExportShortFileNames)
            {
                sortFileName = FileUtilities.GetLongNameForFile(fileProxy);
            }

            // User interface to select destination
            using (OpenFileDialog fileDialog = new OpenFileDialog())
            {
                // The dialog starts in the folder last used for any settings import or export.
                fileDialog.InitialDirectory = Settings.Default.CapeCommonFolder;
                ImportFormat format = ImportFormat.XLS;

                fileDialog.Filter = "Microsoft excel (*.xls)|*.xls";

                fileDialog.FilterIndex = 0;
                fileDialog.RestoreDirectory = true;
                fileDialog.AddExtension = true;

                // Get destination path
                if (fileDialog.ShowDialog(ServicesManager.Get<IApplicationController>().GetActiveForm()) != DialogResult.OK) return;

                // Store dialog options
                Settings.Default.CapeCommonFolder = Path.GetDirectoryName(fileDialog.FileName);
                string importFileName = fileDialog.FileName;

                // Create worker
                using (ImportSettingsFileWorker worker = new ImportSettingsFileWorker(DataFacade, fileProxy, importFileName, format))
                {
                    // Create a progress user interface while extracting
                    ProgressDialog progressDialog = ProgressDialog.Create(LanguageResources.GetString("ImportExcelTemplate"), LanguageResources.GetString("PleaseWait") + "...",
                                                                          worker, false, false);

                    progressDialog.Start(ServicesManager.Get<IApplicationController>().GetActiveForm());
                    progressDialog.Dispose();
                }
            }
        }

        /// <summary>
        /// Imports an XML file into the selected settings file. The current file is first copied to
        /// the temporary folder, and afterwards the user can open a comparison between the imported
        /// file and that copy.
        /// </summary>
        private void OnSettingsFileImportXml(IFileProxy fileProxy)
        {
            string sortFileName = fileProxy.TypedData.Name;
            if (!Settings.Default.ExportShortFileNames)
            {
                sortFileName = FileUtilities.GetLongNameForFile(fileProxy);
            }

            // User interface to select destination
            using (OpenFileDialog fileDialog = new OpenFileDialog())
            {
                fileDialog.InitialDirectory = Settings.Default.CapeCommonFolder;
                ImportFormat format = ImportFormat.XML;

                fileDialog.Filter = "XML (*.xml)|*.xml";

                fileDialog.FilterIndex = 0;
                fileDialog.RestoreDirectory = true;
                fileDialog.AddExtension = true;

                // Get destination path
                if (fileDialog.ShowDialog(ServicesManager.Get<IApplicationController>().GetActiveForm()) != DialogResult.OK) return;

                // Store dialog options
                Settings.Default.CapeCommonFolder = Path.GetDirectoryName(fileDialog.FileName);
                string importFileName = fileDialog.FileName;

                // Create backup copy of the file
                string backUpFileName = Path.Combine(Path.GetTempPath(), fileProxy.TypedData.Name);
                // The backup takes the element name inside the temp folder and overwrites an
                // earlier copy of that name, so two imports of the same file share one backup
                // path.
                File.Copy(fileProxy.Path, backUpFileName, true);

                // Create worker
                using (ImportSettingsFileWorker worker = new ImportSettingsFileWorker(DataFacade, fileProxy, importFileName, format))
                {
                    // Create a progress user interface while extracting
                    ProgressDialog progressDialog = ProgressDialog.Create(LanguageResources.GetString("ImportSettingsFile"), 
                                                                            LanguageResources.GetString("PleaseWait") + "...",
                                                                            worker, false, false);

                    progressDialog.Start(ServicesManager.Get<IApplicationController>().GetActiveForm());
                    progressDialog.Dispose();
                }

                // The question defaults to No (Button2), so pressing Enter skips the comparison
                // report.
                if(StudioMessageBox.Show(ServicesManager.Get<IApplicationController>().GetActiveForm(),
                    LanguageResources.GetString("DoYouWantOpenSettingsComparisonReport"),
                    LanguageResources.GetString("Question"),
                    MessageBoxButtons.YesNo,
                    MessageBoxIcon.Question,
                    MessageBoxDefaultButton.Button2)
                    == DialogResult.Yes)
                {
                    // The report title puts the localized BeforeXMLImport text between name and
                    // extension: relay1.set becomes relay1.<text>.set, and this becomes the dummy
                    // proxy's UnicodeFileName.
                    string fileTitle = Path.GetFileNameWithoutExtension(fileProxy.TypedData.Name) + "."
                        + LanguageResources.GetString("BeforeXMLImport") + Path.GetExtension(fileProxy.TypedData.Name);
                    // The backup is passed with deleteFileWhenFinished true, which marks it
                    // temporary; when the user answers No it is not passed on and stays in the
                    // temp folder.
                    CompareFileWithExternal(backUpFileName, true, fileTitle);
                }
            }
        }

        /// <summary>
        /// Chooses the import route for the selected file. Import is refused while the file is open
        /// in an editor. Non-Courier files can only be imported from Excel, while Courier files get
        /// a dialog offering Excel or XML.
        /// </summary>
        [CommandHandler("SettingsFileImport")]
        public void OnSettingsFileImport(object sender, EventArgs args)
        {
            IFileProxy fileProxy;
            // Check if selected file is valid and opened file is accessible
            if (!IsFileProxySelected(out fileProxy)) return;

            if (IsFileEditorOpened(fileProxy))
            {
                StudioMessageBox.Show(LanguageResources.GetString("FileIsOpen"));
                return;
            }

            if (fileProxy.ProtocolType != (int)DriverType.Courier)
            {
                OnSettingsFileImportXls(fileProxy);
                return;
            }

            using (DialogImportSettings dialog = new DialogImportSettings(LanguageResources.GetString("ImportSettingsTitle")))
            {
                // Show dialog user interface to allow user choose the destination
                if (dialog.ShowDialog(ServicesManager.Get<IApplicationController>().GetActiveForm()) != DialogResult.OK) return;

                if(dialog.IsXLSChecked)
                {
                    OnSettingsFileImportXls(fileProxy);
                }
                else
                {
                    OnSettingsFileImportXml(fileProxy);
                }
            }
        }

        // Check and add required templates
        private bool CheckTemplates(IFileFolderProxy folderProxy, DataDevice device, ref bool abort)
        {
            // Returns true when there is nothing to choose. It returns false with abort set when
            // the user cancels the model choice, and false with abort unchanged when no driver or
            // no model collection is found. Only TSI devices in event-template folders go through
            // the check.
            if (device.ProtocolType != (int)DriverType.Tsi) return true;    // not a TSI device
            if (folderProxy.TypedData.FolderTypeId != (int)FileFolderEnum.EventTemplates) return true;    // not an event templates folder

            // Check templates
            IDriverManager driver = DataFacade.Drivers.GetManager(folderProxy.TypedData.ProtocolType);
            if (driver == null) return false;

            // Candidates are the driver's relay types for event templates, narrowed by the facade
            // to those of the device's type.
            ARelayTypeCollection relayTypes = driver.GetRelayTypes((int)FileFolderEnum.EventTemplates);
            ARelayModelCollection currentModels = DataFacade.GetModels(relayTypes, device.Type);
            if (currentModels == null) return false;

            List<string> names = new List<string>();
            // Each model name that CompareDeviceModel matches against device.Model is collected.
            foreach (ARelayModel model in currentModels)
            {
                if (Studio.Data.Facade.DataFacade.CompareDeviceModel(model.Name, device.Model, '?'))
                {
                    names.Add(model.Name);
                }
            }

            // Zero or one match counts as unique, so with no match the caller still goes on
            // without a dialog.
            if (names.Count <= 1) return true;   // unique model

            // Multiple models for device -> ask user to choose
            string label = string.Format(LanguageResources.GetString("PleaseSelectAModel"), LanguageResources.GetString("OK"));
            using (DialogStringSelection dialog = new DialogStringSelection(
                                                        names.AsReadOnly(),
                                                        label,
                                                        LanguageResources.GetString("SelectLanguageFileTemplate"),
                                                        LanguageResources.GetString("DataModelSelection"),
                                                        LanguageResources.GetString("Model")))
            {
                if (dialog.ShowDialog(ServicesManager.Get<IApplicationController>().GetActiveForm()) != DialogResult.OK)
                {
                    abort = true;
                    return false;
                }

                // The selection, read from the dialog's Language property, overwrites
                // device.Model. OnNodeAddNewFile restores the old value in its finally block, so
                // the change lasts only while the new file is created.
                device.Model = dialog.Language;
                abort = false;
                return true;
            }
        }

        /// <summary>
        /// Creates a new file in the selected folder. The folder must sit under a DataDevice and
        /// have a driver. TSI event-template folders may first ask for a model, and cid or mcl
        /// folders may ask for an ICD template version, before CreateFileWorker runs and its
        /// database elements are inserted into the folder.
        /// </summary>
        [CommandHandler("NodeAddFile")]
        public void OnNodeAddNewFile(object sender, EventArgs e)
        {
            IElementProxy proxy = DataFacade.SelectedElement;
            if (proxy == null) return;

            // Configuration folder
            IFileFolderProxy fileFolderProxy = proxy as IFileFolderProxy;
            if (fileFolderProxy == null) return;

            // Configuration device
            DataDevice device = fileFolderProxy.TypedData.GetFirstParentByType<DataDevice>();
            if (device == null) return;

            // Add model to filter if required
            string cacheModel = device.Model;
            IDriverManager driver = DataFacade.Drivers.GetManager(fileFolderProxy.TypedData.ProtocolType, fileFolderProxy.TypedData.FolderTypeId);
            if (driver == null) return;

            // cacheModel was taken before CheckTemplates can change device.Model; the finally
            // block puts it back on every exit path, the early returns included.
            bool abort = false;

            try
            {
                // False with abort means the user cancelled, so no error is shown; false without
                // abort means no data model was found for the device's model.
                if (!CheckTemplates(fileFolderProxy, device, ref abort))
                {
                    if (abort) return;

                    StudioMessageBox.Show(string.Format("{0}.", LanguageResources.GetString("CannotFindAnyDataModelForSpecifiedModel")), LanguageResources.GetString("Error"), MessageBoxButtons.OK, MessageBoxIcon.Error);
                    return;
                }

                // Only the first pattern of the folder's semicolon-separated filter reaches the
                // worker; *.set;*.bak gives *.set.
                string[] filter = fileFolderProxy.TypedData.Filter.Split(';');
                if (filter.Length == 0) return;

                // The folder proxy supplies the next free file name, which is also given to the
                // driver when it lists ICD templates.
                string fileName = fileFolderProxy.GetNextFileName();
                string templateVersion = string.Empty;
                string extensions = fileFolderProxy.Extensions;
                // The comparison is exact, so the template step runs only when the folder's
                // Extensions string is exactly *.cid or *.mcl.
                if (extensions == "*.cid" || extensions == "*.mcl")
                {
                    string[] versions = driver.GetIcdFiles(fileName,
                        device,
                        (FileFolderEnum)fileFolderProxy.TypedData.FolderTypeId);
                    // With no versions templateVersion stays empty. With one it is used without
                    // asking. With several the user picks one, and cancelling ends the command.
                    if (versions != null && versions.Length > 0)
                    {
                        if (versions.Length > 1)
                        {
                            ReadOnlyCollection<string> roversions = new ReadOnlyCollection<string>(new List<string>(versions)); //RW for picker
                            using (DialogSelectVersion dialog = new DialogSelectVersion(
                                roversions,
                                LanguageResources.GetString("ICDTemplate"),
                                LanguageResources.GetString("ChooseAICDTemplateAndPressOK") + ".",
                                LanguageResources.GetString("AvailableICDTemplates"),
                                LanguageResources.GetString("ICDTemplate")))
                            {
                                if (dialog.ShowDialog(ServicesManager.Get<IApplicationController>().GetActiveForm()) == DialogResult.OK)
                                {
                                    templateVersion = dialog.Item;
                                }
                                else
                                {
                                    return;
                                }
                            }
                        }
                        else
                        {
                            templateVersion = versions[0];
                        }
                    }
                }
                using (CreateFileWorker worker = new CreateFileWorker(fileName, DataFacade, fileFolderProxy, filter[0], templateVersion))
                {
                    ProgressDialog dialog = ProgressDialog.Create(LanguageResources.GetString("NewFile"), string.Format("{0}...", LanguageResources.GetString("NewFile")), BackgroundChoiceButtons.YesAllNoCancel, worker, true);

                    dialog.Start();

                    // Link all resulting datamodel nodes if any
                    if (worker.Succeeded && worker.ResultElements != null)
                    {
                        foreach (IElement element in worker.ResultElements)
                        {
                            // Only database elements can be inserted into the container; other
                            // result elements are skipped.
                            IDatabaseElement dbElement = element as IDatabaseElement;

                            if (dbElement != null)
                            {
                                DataFacade.MainContainer.Insert(dbElement, fileFolderProxy.TypedData);
                            }
                        }
                    }

                    dialog.Dispose();
                }
            }
            finally
            {
                // Set model to its original one
                device.Model = cacheModel;
            }

        }

        /// <summary>
        /// Adds an existing file to the selected folder. The open dialog's filter is built from the
        /// folder's semicolon-separated extensions, with one more data model entry for Courier
        /// settings folders. A worker from FileOperationWorkerFactory then copies the chosen file,
        /// and its new elements are linked into the folder.
        /// </summary>
        [CommandHandler("NodeAddExistingFile")]
        public void OnNodeAddExistingFile(object sender, EventArgs e)
        {
            IElementProxy proxy = DataFacade.SelectedElement;
            if (proxy == null) return;

            // Configuration folder
            IFileFolderProxy fileFolderProxy = proxy as IFileFolderProxy;
            if (fileFolderProxy == null) return;

            DataFileFolder folder = fileFolderProxy.TypedData;
            DataDevice device = null;
            if (folder != null)
            {
                device = folder.GetFirstParentByType<DataDevice>();
            }

            // Set filter according to extensions
            StringBuilder filter = new StringBuilder();
            // Empty entries, such as the one after a trailing semicolon, are skipped below.
            string[] extensions = fileFolderProxy.TypedData.Filter.Split(';');

            foreach (string currentExtension in extensions)
            {
                if (!string.IsNullOrEmpty(currentExtension))
                {
                    DataFileType fileType = DataFileUtilities.ObtainDataFileTypeFromExtension(currentExtension);
                    // HMI extensions are offered only for devices that report IsCalvitecHMIDevice. This
                    // reads device without a null check, although device stays null when the
                    // folder has no DataDevice parent.
                    if(fileType == DataFileType.Hmi && !device.IsCalvitecHMIDevice)
                    {
                        continue;
                    }

                    string filterDescr = DataFileUtilities.ObtainDataFileDescription(fileType);
                    
                    // Each entry becomes a Description (pattern)|pattern| pair. A known file type
                    // supplies its own description; otherwise the folder's description is used.
                    if (filterDescr != null)
                    {
                        filter.AppendFormat("{0} ({1})|{1}|", filterDescr, currentExtension);
                    }
                    else
                    {
                        // A pattern holding a ? is left out of the label, giving Description
                        // |*.s?t| instead of the bracketed form.
                        if(currentExtension.Contains("?"))
                        {
                            filter.AppendFormat("{0} |{1}|", fileFolderProxy.TypedData.Description, currentExtension);  
                        }
                        else
                        {
                            filter.AppendFormat("{0} ({1})|{1}|", fileFolderProxy.TypedData.Description, currentExtension);
                        }
                    }
                }
            }
            // Fewer than three characters means no entry was added. Otherwise the trailing pipe is
            // cut so the filter ends on a pattern, for example Settings (*.set)|*.set.
            if (filter.Length < 3) return;
            filter.Remove(filter.Length - 1, 1);
            // Courier settings folders whose device names an expected data model get one more
            // filter entry for data model files.
            if (device != null &&
                folder != null &&
                folder.FolderTypeId == (int)FileFolderEnum.Settings &&
                device.ProtocolType == (int)DriverType.Courier &&
                !string.IsNullOrEmpty(device.ExpectedDatamodelName))
            {
                // The search is for the two characters backslash and dot. For Models\.P14x$ the
                // tail from there is \.P14x$. Trimming the $ and the leading backslash gives
                // .P14x, and the entry becomes DatamodelFiles(*.P14x)|*.P14x. A match at index 0,
                // or none, adds nothing.
                int minusIndex = device.ExpectedDatamodelName.LastIndexOf(@"\.");
                if (minusIndex > 0)
                {
                    string name = device.ExpectedDatamodelName.Substring(minusIndex, device.ExpectedDatamodelName.Length - minusIndex);
                    name = name.TrimEnd('$');
                    name = name.TrimStart('\\');
                    name = "*" + name;
                    filter.Append("|DatamodelFiles(" + name + ")|" + name);
                }
            }
            using (OpenFileDialog fileDialog = new OpenFileDialog())
            {
                fileDialog.Filter = filter.ToString();
                // FilterIndex is one-based in the WinForms dialog, so the first built entry is
                // preselected.
                fileDialog.FilterIndex = 1;

                fileDialog.CheckFileExists = true;
                fileDialog.CheckPathExists = true;
                fileDialog.RestoreDirectory = true;

                DialogResult res = fileDialog.ShowDialog();
                if (res != DialogResult.OK) return;

                // Check for file lock
                if (FileHelper.IsFileLocked(fileDialog.FileName))
                {
                    // A file locked by another process is refused before any copy starts.
                    StudioMessageBox.Show(string.Format(LanguageResources.GetString("FileIsUsedByAnotherProcess"), Path.GetFileName(fileDialog.FileName)), LanguageResources.GetString("Error"), MessageBoxButtons.OK, MessageBoxIcon.Error);
                    return;
                }

                // Copy file
                using (AbstractAddExistingFileWorker worker = FileOperationWorkerFactory.GetAddExistingFileWorker(this.DataFacade, this.FilesManager, fileFolderProxy, fileDialog.FileName))
                {
                    ProgressDialog dialog = ProgressDialog.Create(LanguageResources.GetString("AddingAFile") + "...", 
                        LanguageResources.GetString("PleaseWait") + "...", 
                        BackgroundChoiceButtons.YesAllNoCancel, 
                        worker, !Settings.Default.DisplayConfirmationOfSuccessfulFileOp);

                    dialog.Start(ServicesManager.Get<IApplicationController>().GetActiveForm());
                    dialog.Dispose();

                    // Link the added file; one that was overwritten is in the folder already
                    if (worker.Succeeded)
                    {
                        foreach (IElement element in worker.ResultElements)
                        {
                            IDatabaseElement dbElement = element as IDatabaseElement;
                            if (dbElement != null && !folder.Elements.Contains(dbElement))
                            {
                                DataFacade.MainContainer.Insert(dbElement, folder);
                            }
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Saves a copy of the selected disturbance record under a name built in
        /// DialogSaveAsDisturbances. The driver's file wrapper reads the record's date and time,
        /// and the dialog also gets time code and company from settings and the substation and
        /// device names from the tree. The copy keeps the source extension.
        /// </summary>
        [CommandHandler("FileDisturbancesSaveAs")]
        public void OnFileDisturbancesSaveAs(object sender, EventArgs e)
        {
            IFileProxy proxy;
            // Check if selected file is valid and opened file is accessible
            if (!IsFileProxySelected(out proxy)) return;

            string fileFullPath = FileUtilities.GetFullPath(proxy.TypedData);
            string extension = Path.GetExtension(fileFullPath);

            DataDevice dataDevice = proxy.Data.GetFirstParentByType<DataDevice>();
            DataSubStation dataSubstation = proxy.Data.GetFirstParentByType<DataSubStation>();
            DataFileFolder dataFileFolder = proxy.Data.GetFirstParentByType<DataFileFolder>();
            // The driver must return an AFileDR for this file; any other wrapper type ends the
            // command silently.
            AFileDR fileReader = DataFacade.Drivers.GetManager(proxy.Data).GetFileWrapper(proxy.Path, dataDevice, (FileFolderEnum)dataFileFolder.FolderTypeId, true) as AFileDR;
            if (fileReader == null) return;
            DateTime dateTime = fileReader.ReadDateTime();

            string timeCode = Settings.Default.ComtradeTimeCode;
            string substation = string.Empty;
            string device = string.Empty;
            string company = Settings.Default.ComtradeCompany;

            // The names stay empty when the file has no DataDevice or DataSubStation ancestor.
            if (dataDevice != null)
            {
                device = dataDevice.Name;
            }
            if (dataSubstation != null)
            {
                substation = dataSubstation.Name;
            }
            timeCode = Settings.Default.ComtradeTimeCode;
            company = Settings.Default.ComtradeCompany;

            DialogSaveAsDisturbances dialog = new DialogSaveAsDisturbances(dateTime, timeCode, substation, device, company, Path.GetDirectoryName(fileFullPath));
            if (dialog.ShowDialog(ServicesManager.Get<IApplicationController>().GetActiveForm()) != DialogResult.OK)
            {
                return;
            }

            // The dialog's name carries no extension, so the source's is appended: a name R1_event
            // with a .cfg source becomes R1_event.cfg.
            string fileName = string.Format("{0}{1}", dialog.FileName, extension);

            string dstFilePath = Path.Combine(dialog.FolderName, fileName);

            try
            {
                bool replacingExistingFile = false;

                // An existing destination is replaced. Its related files are deleted first and
                // then the file itself, so the File.Copy below does not meet an existing target.
                if (File.Exists(dstFilePath))
                {
                    replacingExistingFile = true;
                    FilesManager.DeleteRelatedFiles(dstFilePath, proxy.TypedData.ProtocolType);
                    File.Delete(dstFilePath);
                }
                File.Copy(fileFullPath, dstFilePath);

                // Related files are copied from the source to the destination through the files
                // manager, after the main file.
                FilesManager.CopyRelatedFiles(fileFullPath, dstFilePath, proxy.TypedData.ProtocolType);
                // A tree node is added only for a new file in the source's own directory, compared
                // case-insensitively; replacing a file or copying it elsewhere adds no node.
                if (!replacingExistingFile && proxy.Data.Parent != null && Path.GetDirectoryName(fileFullPath).Equals(Path.GetDirectoryName(dstFilePath),StringComparison.OrdinalIgnoreCase))
                    {
                    DataFile file = new DataFile(-1,Path.GetFileName(dstFilePath),proxy.Data.Parent);
                    DataFacade.MainContainer.Insert(file, proxy.Data.Parent);
                }
            }
            catch (Exception ex)
            {
                // Any failure is shown as a message; files already deleted or copied before it
                // stay as they are.
                StudioMessageBox.Show(ex.Message, LanguageResources.GetString("Error"), MessageBoxButtons.OK, MessageBoxIcon.Error);
            }
        }

        /// <summary>
        /// Opens the selected file, trying in order: an already open editor, the shell for user
        /// data folders, the EPro launcher for eProv2 settings files, the editor found by
        /// FindEditor, and finally the shell for .csv files. The selection is broadcast only when
        /// the end is reached; the early returns skip it.
        /// </summary>
        [CommandHandler("NodeOpen")]
        public void OnNodeOpen(object sender, EventArgs e)
        {
            IFileProxy proxy;
            // The selection must be a file proxy whose element Tools.IsElementAccessible accepts.
            if (!TryAccessFileProxy(out proxy)) return;
            // A file already open is just brought to the front, with no warning.
            if (TryActivateOpenedFileEditor(proxy, false)) return;

            DataFileFolder datafileFolder = proxy.Data.GetFirstParentByType<DataFileFolder>();

            if (datafileFolder != null && datafileFolder.IsUserDataFolder)
            {
                OnNodeSystemOpenWith(sender, e);
                return;
            }

            string knownExtension;
            // FindEditor shows a message itself when the file type is not defined, and editor is
            // then null.
            IFileEditor editor = FindEditor(proxy, out knownExtension);

            DataDevice dataDevice = proxy.Data.GetFirstParentByType<DataDevice>();
            DataFile dataFile = proxy.Data as DataFile;

            // Automation logic files on Pg89 devices, and analysis files of the types
            // IsDoubleClickOpenAvailable rejects, are not opened at all and no message is shown.
            if (dataDevice != null && dataFile != null)
            {
                if (dataFile.DataFileType == DataFileType.AutomationLogic && dataDevice.IsPg89Device)
                {
                    return;
                }
                if (dataFile != null && datafileFolder != null && datafileFolder.FolderTypeId == (int)FileFolderEnum.Analysis)
                {
                    if (!IsDoubleClickOpenAvailable(dataFile))
                    {
                        return;
                    }
                }
            }
            // Check if eProFilesLauncher is installed
            EProLauncher EProFilesLauncher = new EProLauncher(FilesManager);

            // The external launcher is used only for eProv2 files in a settings folder, and only
            // when EProLauncher reports it installed; in every other case the editor route below
            // is taken.
            if (proxy.TypedData.ProtocolType == (int)DriverType.Eprov2 && datafileFolder.FolderTypeId == (int)FileFolderEnum.Settings && EProFilesLauncher.IsEProInstalled)
            {
                // The path is wrapped in quotes so that spaces in it survive, and is followed by
                // the fixed /B option.
                List<string> commandLine = new List<string>
                    {
                        "\"" + proxy.Path+ "\"",
                        "/B:fpath|noversion|noupdate"
                    };

                // The null-conditional chain gives a null connection when the device, its default
                // port or its connection is missing, and then no connection switches are added.
                DataConnection connection = dataDevice?.DefaultPort?.DefaultConnection;

                if (connection != null)
                {
                    // A serial connection adds /C: with its port. An Ethernet connection adds /A:
                    // with its address and /T: with its port number.
                    DataSerialConnection serialConnection = connection as DataSerialConnection;
                    if (serialConnection != null)
                        commandLine.Add("/C:" + serialConnection.Port);
                    else
                    {
                        DataEthernetConnection eth = connection as DataEthernetConnection;
                        if (eth != null)
                        {
                            commandLine.Add("/A:" + eth.EthernetAddress);
                            commandLine.Add(string.Format("/T:{0}", eth.EthernetPort));
                        }
                    }
                }

                // A failed launch shows an error and returns before the selection broadcast.
                bool externalOpeningSuccess = EProFilesLauncher.Launch(commandLine);
                if (!externalOpeningSuccess)
                {
                    StudioMessageBox.Show(LanguageResources.GetString("FileCannotBeOpenedExternal"), LanguageResources.GetString("Error"), MessageBoxButtons.OK, MessageBoxIcon.Error);
                    return;
                }
            }
            else if (editor != null)
            {
                bool openingSucceeded;
                DockPanel dockPanel = ExtenstionSites[KnownExtensionSites.DockPanel] as DockPanel;
                // TMU files open in a language taken from the studio's language setting.
                if (proxy.TypedData.ProtocolType == (int)DriverType.Tmu)
                {
                    CultureInfo cultureInfo = new CultureInfo(Studio.Registry.Settings.Instance.Language);
                    // Uses the first word of the English culture name in upper case, for example
                    // "French (France)" gives "FRENCH". A name with no space is used whole.
                    string language = cultureInfo.EnglishName.Split(' ')[0].ToUpper();
                    // The language must be among those the device's data model offers for
                    // settings; otherwise ENGLISH is used.
                    if (!GetLanguages(dataDevice).Contains(language))
                    {
                        language = "ENGLISH";
                    }
                    openingSucceeded = editor.OpenFileInLanguage(dockPanel, proxy, language);
                }
                else
                {
                    // Analysis files of these four types open with an argument string built from
                    // BTCCommandLineFormat and the device's data model path, instead of through
                    // the proxy.
                    if (dataFile != null
                        && datafileFolder != null
                        && datafileFolder.FolderTypeId == (int)FileFolderEnum.Analysis
                        && (dataFile.DataFileType == DataFileType.Calvitec
                            || dataFile.DataFileType == DataFileType.Dat
                            || dataFile.DataFileType == DataFileType.Hmi
                            || dataFile.DataFileType == DataFileType.FromDevice))
                    {
                        string commandLineArgs = string.Format(BTCCommandLineFormat, proxy.Path, dataDevice.DataModelFullPath);
                        openingSucceeded = editor.OpenFile(dockPanel, commandLineArgs);
                    }
                    else
                    {
                        // All other files open through the proxy and the extension from
                        // FindEditor, which is empty unless a related external editor was chosen.
                        openingSucceeded = editor.OpenFile(dockPanel, proxy, knownExtension);
                    }
                }

                // Only external editors report here. A failed start shows an error, and a file
                // registered as open shows an information message; both return without
                // broadcasting.
                if (editor.IsExternal)
                {
                    if (!openingSucceeded)
                    {
                        StudioMessageBox.Show(LanguageResources.GetString("FileCannotBeOpenedExternal"), LanguageResources.GetString("Error"), MessageBoxButtons.OK, MessageBoxIcon.Error);
                        return;
                    }
                    else if (IsFileEditorOpened(proxy))
                    {
                        StudioMessageBox.Show(LanguageResources.GetString("FileIsOpen"), LanguageResources.GetString("Warning"), MessageBoxButtons.OK, MessageBoxIcon.Information);
                        return;
                    }
                }
            }
            else
            {
                // Auto open .csv
                FileInfo fileInfo = new FileInfo(proxy.Path);
                // Without an editor, .csv files in any letter case go to the shell's default
                // program, and other types get a no-editor message.
                if (fileInfo.Extension.Equals(".csv", StringComparison.InvariantCultureIgnoreCase))
                {
                    OnNodeSystemOpenWith(sender, e);
                }
                else
                {
                    StudioMessageBox.Show(string.Format("{0}.", LanguageResources.GetString("FileTypeHasNoEditors")), LanguageResources.GetString("Information"), MessageBoxButtons.OK, MessageBoxIcon.Information);
                }
            }

            DataFacade.BroadcastSelection();
        }

        /// <summary>
        /// Opens the selected file with an editor picked from a menu. The sender must be a
        /// ToolStripMenuItem whose Tag is an object array holding the IFileEditor first and the
        /// extension string second; a missing or shorter array ends the command.
        /// </summary>
        [CommandHandler("NodeOpenWith")]
        public void OnNodeOpenWith(object sender, EventArgs e)
        {
            IFileProxy proxy;
            if (!IsFileProxySelected(out proxy)) return;

            object[] args = ((ToolStripMenuItem)sender).Tag as object[];

            if (args == null || args.Length < 2)
            {
                return;
            }

            IFileEditor editor = (IFileEditor)args[0];
            string knownExtension = args[1] as string;


            // For an internal editor an open file is activated. For an external one only a warning
            // is shown, so the file is not opened a second time.
            if (IsFileEditorOpened(proxy))
            {
                if (!editor.IsExternal)
                {
                    ActivateOpenedFileEditor(proxy);
                }
                else
                {
                    StudioMessageBox.Show(LanguageResources.GetString("FileIsOpen"), LanguageResources.GetString("Warning"), MessageBoxButtons.OK, MessageBoxIcon.Information);
                }
                return;
            }
            else
            {
                // The editor is used only when FilesManager.ValidateEditor accepts it.
                if (FilesManager.ValidateEditor(editor, true))
                {
                    // A related external editor gets the local data model path of the file's
                    // device as its arguments before opening; with no device its arguments are
                    // left as they were.
                    RelatedFileExternalEditor externalEditor = editor as RelatedFileExternalEditor;

                    if (externalEditor != null)
                    {
                        DataDevice dataDevice = proxy.Data.GetFirstParentByType<DataDevice>();
                        if (dataDevice != null)
                        {
                            externalEditor.RelatedEditor.Arguments = Helper.GetLocalDatamodelPath(DataFacade, dataDevice);
                        }
                    }

                    editor.OpenFile(ExtenstionSites[KnownExtensionSites.DockPanel] as DockPanel, proxy, knownExtension);
                }
            }

            // Also reached when validation fails, so the selection is broadcast in either case.
            DataFacade.BroadcastSelection();
        }

        /// <summary>
        /// Hands the selected file to the operating system's default program through shell
        /// execution. Any exception from Process.Start, for example for a type with no associated
        /// program, is caught, and nothing is shown to the user.
        /// </summary>
        [CommandHandler("SystemOpenWith")]
        public void OnNodeSystemOpenWith(object sender, EventArgs e)
        {
            IFileProxy proxy;
            if (!IsFileProxySelected(out proxy)) return;

            if (proxy != null)
            {
                try
                {
                    Process.Start(new ProcessStartInfo(proxy.Path) { UseShellExecute = true });
                }
                catch (Exception)
                {
                }
            }
        }

        /// <summary>
        /// Overload for callers that do not need the extension.
        /// </summary>
        private IFileEditor FindEditor(IFileProxy fileProxy)
        {
            string knownExtension;
            return FindEditor(fileProxy, out knownExtension);
        }

        /// <summary>
        /// Picks an editor for the file's type in three steps. It takes the type's first internal
        /// editor. Failing that, it takes the first external editor of any related type and sets
        /// extension to that type's extension without the dot. Otherwise it takes the type's first
        /// editor. extension stays empty except in the related-type case.
        /// </summary>
        private IFileEditor FindEditor(IFileProxy fileProxy, out string extension)
        {
            FileType type = GetUnderlyingFileType(fileProxy);
            extension = string.Empty;

            // Only an unknown type shows a message; a known type without editors returns null
            // silently.
            if (type == null)
            {
                StudioMessageBox.Show(string.Format("{0}.", LanguageResources.GetString("FileTypeIsNotDefinedInStudio")), LanguageResources.GetString("Information"), MessageBoxButtons.OK, MessageBoxIcon.Information);
            }
            else
            {
                // Try to find internal editor. Some example: IcsViewer, ProcessusEditor, xxx.
                if (type.RelatedEditors != null)
                {
                    foreach (IFileEditor editor in type.RelatedEditors)
                    {
                        if (!editor.IsExternal)
                        {
                            return editor;
                        }
                    }
                }

                // Try to find related external editor. Some example: HMI files.
                if (type.RelatedTypes != null)
                {
                    foreach (RelatedFileType relatedType in type.RelatedTypes)
                    {
                        FileType type2 = relatedType.RelatedType;

                        if (type2 != null && type2.RelatedEditors != null)
                        {
                            foreach (IFileEditor editor in type2.RelatedEditors)
                            {
                                if (editor.IsExternal)
                                {
                                    extension = type2.NoDotExtension;
                                    return editor;
                                }
                            }
                        }
                    }
                }

                // Default way. If no editor found previously, then use the first editor.
                if (type.RelatedEditors != null && type.RelatedEditors.Count > 0)
                {
                    // This is reached only when the type has no internal editor, so it returns an
                    // external editor of the type itself.
                    return type.RelatedEditors[0];
                }
            }

            return null;
        }

        /// <summary>
        /// Returns null for a null device; otherwise it returns the languages the facade lists for
        /// the device's settings data model, by protocol, type and model.
        /// </summary>
        private ReadOnlyCollection<string> GetLanguages(DataDevice device)
        {
            if (device == null) return null;
            return DataFacade.GetAvailableLanguages(device.ProtocolType, (int)FileFolderEnum.Settings, device.Type, device.Model);
        }

        [CommandHandler("OpenSettingsFileInReferenceLanguage")]
        public void OnOpenSettingsFileInReferenceLanguage(object sender, EventArgs e)
        {
            OpenSettingsFile("REF");
        }

        [CommandHandler("OpenSettingsFileInRegionalLanguage")]
        public void OnOpenSettingsFileInRegionalLanguage(object sender, EventArgs e)
        {
            OpenSettingsFile("REG");
        }

        /// <summary>
        /// Opens the selected settings file through FindEditor in the given language code; the two
        /// callers pass REF and REG. If the file is already open, a warning is shown and its window
        /// is activated instead.
        /// </summary>
        private void OpenSettingsFile(string language)
        {
            IFileProxy fileProxy;
            // Check if selected file is valid and opened file is accessible
            if (!TryAccessFileProxy(out fileProxy)) return;
            if (TryActivateOpenedFileEditor(fileProxy, true)) return;

            IFileEditor editor = FindEditor(fileProxy);

            if (editor != null)
            {
                editor.OpenFileInLanguage(ExtenstionSites[KnownExtensionSites.DockPanel] as DockPanel, fileProxy, language);
                DataFacade.BroadcastSelection();
            }
            else
            {
                StudioMessageBox.Show(string.Format("{0}.", LanguageResources.GetString("FileTypeHasNoEditors")), LanguageResources.GetString("Information"), MessageBoxButtons.OK, MessageBoxIcon.Information);
            }
        }

        /// <summary>
        /// Lets the user pick one of the device's data model languages and opens the file in it. An
        /// empty list means no data model is installed and shows an error. Cancelling the picker
        /// opens nothing but still broadcasts the selection.
        /// </summary>
        [CommandHandler("OpenSettingsFileInSelectedLanguage")]
        public void OnOpenSettingsFileInSelectedLanguage(object sender, EventArgs e)
        {
            IFileProxy fileProxy;
            // Check if selected file is valid and opened file is accessible
            if (!TryAccessFileProxy(out fileProxy)) return;
            if (TryActivateOpenedFileEditor(fileProxy, true)) return;

            IFileEditor editor = FindEditor(fileProxy);
            // Without an editor it returns quietly, since FindEditor has already shown any
            // message.
            if (editor == null) return;

            DataDevice device = fileProxy.Data.GetFirstParentByType<DataDevice>();
            ReadOnlyCollection<string> languages = GetLanguages(device);
            if (languages.Count > 0)
            {
                using (DialogStringSelection dialog = new DialogStringSelection(
                                                            languages,
                                                            LanguageResources.GetString("Language"),
                                                            LanguageResources.GetString("ChooseALanguageAndPressOK"),
                                                            LanguageResources.GetString("AvailableLanguages") + ":",
                                                            LanguageResources.GetString("Language")))
                {
                    if (dialog.ShowDialog(ServicesManager.Get<IApplicationController>().GetActiveForm()) == DialogResult.OK)
                    {
                        string language = dialog.Language;
                        editor.OpenFileInLanguage(ExtenstionSites[KnownExtensionSites.DockPanel] as DockPanel, fileProxy, language);
                    }
                }
            }
            else
            {
                StudioMessageBox.Show(LanguageResources.GetString("DataModelIsNotInstalled"), LanguageResources.GetString("Error"), MessageBoxButtons.OK, MessageBoxIcon.Error);
            }

            DataFacade.BroadcastSelection();
        }

        /// <summary>
        /// Joins the FileFolderOperation command when a settings folder is opened: it adds a
        /// settings extraction worker to the operation and marks it processed. It ignores other
        /// operations, folders of other types, operations already processed and operations without
        /// a reporter.
        /// </summary>
        [CommandHandler("FileFolderOperation")]
        public void OnFileFolderOperationSettingsExtractAll(object sender, EventArgs e)
        {
            CommandEventArgs commandEventArgs = e as CommandEventArgs;
            if (commandEventArgs == null) return;

            FolderOperationEventArgs args = commandEventArgs.EventArguments as FolderOperationEventArgs;
            if (args == null) return;

            if (args.Operation != FileFolderOperationEnum.Open || args.Processed || args.Reporter == null || args.Folder == null || args.Folder.TypedData == null || args.Folder.TypedData.FolderTypeId != (int)FileFolderEnum.Settings) return;

            args.AddWorker(ExtractSettingsWorker(args.Folder));
            // Setting Processed makes the other FileFolderOperation handlers, which all test it,
            // leave this operation alone.
            args.Processed = true;
        }

        /// <summary>
        /// Returns the DataDevice above the selected folder, or null when nothing or a non-folder
        /// is selected; the extraction workers use it to find the telegram directory.
        /// </summary>
        private DataDevice GetSelectedDevice()
        {
            IElementProxy proxy = DataFacade.SelectedElement;
            if (proxy == null) return null;

            IFileFolderProxy folderProxy = proxy as IFileFolderProxy;
            if (folderProxy == null) return null;

            return folderProxy.Data.GetFirstParentByType<DataDevice>();
        }

        /// <summary>
        /// Builds a worker with templates enabled that writes to the folder's next free file name;
        /// the telegram directory is looked up from the device of the current selection through
        /// GetSelectedDevice.
        /// </summary>
        private ExtractSettingsWorker ExtractSettingsWorker(IFileFolderProxy folderProxy)
        {
            return new ExtractSettingsWorker(folderProxy.GetNextFileName(), DataFacade, FilesManager, folderProxy, true, Helper.GetTelegramDirectory(DataFacade, GetSelectedDevice()));
        }

        /// <summary>
        /// Same pattern for event folders: it adds an ExtractEventsWorker and marks the operation
        /// processed.
        /// </summary>
        [CommandHandler("FileFolderOperation")]
        public void OnFileFolderOperationEventsExtractAll(object sender, EventArgs e)
        {
            CommandEventArgs commandEventArgs = e as CommandEventArgs;
            if (commandEventArgs == null) return;

            FolderOperationEventArgs args = commandEventArgs.EventArguments as FolderOperationEventArgs;
            if (args == null) return;

            if (args.Operation != FileFolderOperationEnum.Open || args.Processed || args.Reporter == null || args.Folder == null || args.Folder.TypedData == null || args.Folder.TypedData.FolderTypeId != (int)FileFolderEnum.Events)
                return;

            args.AddWorker(ExtractEventsWorker(args.Folder));

            // Progress reporting is switched off for TMU event folders.
            if (args.Folder.TypedData.ProtocolType == (int)DriverType.Tmu)
                args.SupportProgress = false;

            args.Processed = true;
        }

        private ExtractEventsWorker ExtractEventsWorker(IFileFolderProxy folderProxy)
        {
            // The events worker gets the folder's path rather than a file name, together with the
            // Extract action.
            return new ExtractEventsWorker(folderProxy.Path, DataFacade, folderProxy, Studio.Data.Facade.Workers.ExtractEventsWorker.ExtractEventsAction.Extract);
        }

        [CommandHandler("DeviceTSIExtractSettings")]
        public void OnDeviceExtractSettings(object sender, EventArgs e)
        {
            ExtractSettings(true, LanguageResources.GetString("ExtractingSettingsFromDevice"));
        }

        [CommandHandler("DeviceTSIExtractDefaultSettings")]
        public void OnDeviceExtractDefautSettings(object sender, EventArgs e)
        {
            ExtractSettings(false, LanguageResources.GetString("ExtractingDefaultSettingsFromDevice"));
        }

        /// <summary>
        /// Extracts settings from the device of the selected folder, over its port's default
        /// connection, into the folder's next free file. ePro devices use
        /// EProExtractSettingsWorker. useTemplates matters only on the other route, where the TSI
        /// command passes true and the default-settings command false.
        /// </summary>
        private void ExtractSettings(bool useTemplates, string label)
        {
            IFileFolderProxy folderProxy;
            IConnectionProxy connProxy;
            GetFolderAndConnectionProxesFromSelected(out folderProxy, out connProxy);
            // A missing proxy ends the command; the helper has already shown a message if the port
            // has no connection.
            if (folderProxy == null || connProxy == null) return;
		    string fileName = folderProxy.GetNextFileName();

            DataDevice device = folderProxy.TypedData.GetFirstParentByType<DataDevice>();
            if (device != null && device.IsEProDevice)
            {
                using (EProExtractSettingsWorker worker = new EProExtractSettingsWorker(fileName, connProxy, FilesManager))
                {
                    // Create a progress user interface while extracting
                    ProgressDialog progressDialog =
                        ProgressDialog.Create(
                            LanguageResources.GetString("Extract"),
                            label,
                            worker,
                            !Settings.Default.DisplayConfirmationOfSuccessfulFileOp);

                    progressDialog.Start();
                    // The ePro branch builds a DataFile node for the file itself, and only when
                    // the worker succeeded and the file exists on disk.
                    if (worker.Succeeded && File.Exists(fileName))
                    {
                        IDatabaseElement element = new DataFile(-1, Path.GetFileName(fileName), folderProxy.Data);
                        if (element != null)
                        {
                            DataFacade.MainContainer.Insert(element, folderProxy.Data);
                        }
                    }

                    progressDialog.Dispose();
                }
            }
            else
            {
                using (ExtractSettingsWorker worker = new ExtractSettingsWorker(fileName, DataFacade, FilesManager, folderProxy, useTemplates, Helper.GetTelegramDirectory(DataFacade, GetSelectedDevice())))
                {
                    // Create a progress user interface while extracting
                    ProgressDialog progressDialog =
                        ProgressDialog.Create(
                            LanguageResources.GetString("Extract"),
                            label,
                            worker,
                            !Settings.Default.DisplayConfirmationOfSuccessfulFileOp);

                    progressDialog.Start();

                    // Link all extracted nodes if any
                    if (worker.Succeeded && worker.ResultElements != null)
                    {
                        foreach (IElement element in worker.ResultElements)
                        {
                            IDatabaseElement dbElement = element as IDatabaseElement;

                            if (dbElement != null)
                            {
                                DataFacade.MainContainer.Insert(dbElement, folderProxy.Data);
                            }
                        }
                    }

                    progressDialog.Dispose();
                }
            }
        }

        /// <summary>
        /// Extracts settings for a given element. The folder is the first Settings folder beneath
        /// it, found through its port's default connection, and the extracted elements are inserted
        /// there; the telegram directory still comes from the current selection's device.
        /// </summary>
        private void ExtractSettings(IElement element)
        {
            IFileFolderProxy folderProxy;
            IConnectionProxy connProxy;
            GetFolderAndConnectionProxesFromElement(out folderProxy, out connProxy, element, FileFolderEnum.Settings);
            if (folderProxy == null || connProxy == null) return;
            using (ExtractSettingsWorker worker = new ExtractSettingsWorker(folderProxy.GetNextFileName(), DataFacade, FilesManager, folderProxy, true, Helper.GetTelegramDirectory(DataFacade, GetSelectedDevice())))
            {
                // Create a progress user interface while extracting
                ProgressDialog progressDialog =
                    ProgressDialog.Create(
                        LanguageResources.GetString("Extract"),
                        LanguageResources.GetString("ExtractingDefaultSettingsFromDevice"),
                        worker,
                        !Settings.Default.DisplayConfirmationOfSuccessfulFileOp);

                progressDialog.Start();

                // Link all extracted nodes if any
                if (worker.Succeeded && worker.ResultElements != null)
                {
                    foreach (IElement resultElement in worker.ResultElements)
                    {
                        IDatabaseElement dbElement = resultElement as IDatabaseElement;

                        if (dbElement != null)
                        {
                            DataFacade.MainContainer.Insert(dbElement, folderProxy.Data);
                        }
                    }
                }

                progressDialog.Dispose();
            }
        }

        /// <summary>
        /// Resolves the selected folder and the proxy of its port's default connection. Both
        /// outputs start null and are set step by step, so folderProxy can be set while connProxy
        /// stays null; callers must check both. The folder's direct parent has to be a
        /// DataDevicePort.
        /// </summary>
        private void GetFolderAndConnectionProxesFromSelected(out IFileFolderProxy folderProxy, out IConnectionProxy connProxy)
        {
            folderProxy = null;
            connProxy = null;
            IElementProxy proxy = DataFacade.SelectedElement;
            if (proxy == null) return;

            // Configuration folder
            folderProxy = proxy as IFileFolderProxy;
            if (folderProxy == null) return;

            // Configuration port
            DataDevicePort devicePort = folderProxy.Data.Parent as DataDevicePort;
            if (devicePort == null) return;

            DataConnection dataConnection = devicePort.DefaultConnection;
            if (dataConnection == null)
            {
                // This is the only failure that tells the user; the other checks return silently.
                StudioMessageBox.Show(ServicesManager.Get<IApplicationController>().GetActiveForm(), LanguageResources.GetString("PleaseDefineConnection"), LanguageResources.GetString("Error"), MessageBoxButtons.OK, MessageBoxIcon.Error);
                return;
            }

            // Contains guards the indexer, so a connection without a proxy leaves connProxy null.
            if (!DataFacade.Proxies.Contains(dataConnection)) return;

            connProxy = (IConnectionProxy)DataFacade.Proxies[dataConnection];
            if (connProxy == null) return;
        }

        /// <summary>
        /// Same resolution as GetFolderAndConnectionProxesFromSelected, but for a given element: it
        /// uses the first DataFileFolder of folderType among its descendants, in the order
        /// GetAllChildrenByType returns them.
        /// </summary>
        private void GetFolderAndConnectionProxesFromElement(out IFileFolderProxy folderProxy, out IConnectionProxy connProxy, IElement element, FileFolderEnum folderType)
        {
            folderProxy = null;
            connProxy = null;

            // Configuration folder
            DataFacade.GetDevices(element);
            DataFileFolder[] dataFileFolders = element.GetAllChildrenByType<DataFileFolder>();

            DataFileFolder dataFileFolder = null;
            foreach (DataFileFolder currFolder in dataFileFolders)
            {
                if (currFolder.FolderTypeId == (int)folderType)
                {
                    dataFileFolder = currFolder;
                    break;
                }
            }
            if (dataFileFolder == null)
            {
                return;
            }

            // A proxy that is not a folder proxy becomes null here and ends the lookup.
            folderProxy = DataFacade.Proxies[dataFileFolder] as IFileFolderProxy;
            if (folderProxy == null) return;

            // Configuration port
            DataDevicePort devicePort = folderProxy.Data.Parent as DataDevicePort;
            if (devicePort == null) return;

            DataConnection dataConnection = devicePort.DefaultConnection;
            if (dataConnection == null)
            {
                StudioMessageBox.Show(ServicesManager.Get<IApplicationController>().GetActiveForm(), LanguageResources.GetString("PleaseDefineConnection"), LanguageResources.GetString("Error"), MessageBoxButtons.OK, MessageBoxIcon.Error);
                return;
            }

            if (!DataFacade.Proxies.Contains(dataConnection)) return;

            connProxy = (IConnectionProxy)DataFacade.Proxies[dataConnection];
            if (connProxy == null) return;
        }

        #region ExtractBank to cid/mcl file
        /// <summary>
        /// Joins FileFolderOperation when an ICD or SCD folder is opened. The operation's Params
        /// choose the banks: an ActiveBank or InactiveBank entry set to true adds one
        /// Iec61850ExtractBankWorker for that bank, so both banks can be extracted in one
        /// operation. The operation is marked processed even when no bank was requested.
        /// </summary>
        [CommandHandler("FileFolderOperation")]
        public void OnFileFolderOperationExtractIEC61850(object sender, EventArgs e)
        {
            CommandEventArgs commandEventArgs = e as CommandEventArgs;
            if (commandEventArgs == null) return;

            FolderOperationEventArgs args = commandEventArgs.EventArguments as FolderOperationEventArgs;
            if (args == null) return;

            if (args.Operation != FileFolderOperationEnum.Open || args.Processed || args.Reporter == null
                    || args.Folder == null || args.Folder.TypedData == null || (
                        args.Folder.TypedData.FolderTypeId != (int)FileFolderEnum.Icd
                        && args.Folder.TypedData.FolderTypeId != (int)FileFolderEnum.Scd))
            {
                return;
            }

            // Create Worker
            bool bExtractInactiveBank = false;
            bool bExtractActiveBank = false;

            if (args.Params != null)
            {
                Dictionary<string, object> dParams = args.Params;
                if (dParams != null)
                {
                    // Each value is read through the indexer and cast to bool, so both keys are
                    // expected to be present with a bool or null value; null counts as false.
                    bExtractInactiveBank = dParams["InactiveBank"] == null ? false : (bool)dParams["InactiveBank"];
                    bExtractActiveBank = dParams["ActiveBank"] == null ? false : (bool)dParams["ActiveBank"];
                }
            }

            // The common base is a full path without an extension, such as folder\007, and the
            // extension comes from the folder's next file name.
            string fileName = GetNextIEC61850FileNameWithoutExtension(args.Folder);
            string extension = Path.GetExtension(args.Folder.GetNextFileName());

            // cid/mcl file with exact name of file
            if (bExtractActiveBank)
            {
                // Each bank file gets the bank label after an underscore, for example 007_<active
                // label>.cid.
                args.AddWorker(new Iec61850ExtractBankWorker(CreateFileNameForBank(fileName, extension, true), DataFacade,
                    args.Folder,
                    true));
            }
            if (bExtractInactiveBank)
            {
                args.AddWorker(new Iec61850ExtractBankWorker(CreateFileNameForBank(fileName, extension, false), DataFacade,
                    args.Folder,
                    false));
            }

            args.Processed = true;
        }

        /// <summary>
        /// Finds a three-digit number that neither bank file uses yet. The next file name must be a
        /// plain integer, because int.Parse throws otherwise. For 7.cid it starts at 007 and checks
        /// 007_&lt;inactive&gt;.cid and 007_&lt;active&gt;.cid in the folder, moving on to 008 and
        /// beyond while either exists. It returns the folder path plus the number. D3 only pads, so
        /// 1000 stays four digits.
        /// </summary>
        private string GetNextIEC61850FileNameWithoutExtension(IFileFolderProxy folder)
        {
            // Create a valid file name
            string fileNameWithExtension = folder.GetNextFileName();
            string parentPath = folder.Path;
            string fileNameWithoutExtension = Path.GetFileNameWithoutExtension(fileNameWithExtension);
            string extension = Path.GetExtension(fileNameWithExtension);

            int index = int.Parse(fileNameWithoutExtension);
            string commonFileName = index.ToString("D3");
            string inactiveFile = Path.Combine(parentPath, CreateFileNameForBank(commonFileName, extension, false));
            string activeFile = Path.Combine(parentPath, CreateFileNameForBank(commonFileName, extension, true));
            while (File.Exists(inactiveFile) || File.Exists(activeFile))
            {
                index++;
                commonFileName = index.ToString("D3");
                inactiveFile = Path.Combine(parentPath, CreateFileNameForBank(commonFileName, extension, false));
                activeFile = Path.Combine(parentPath, CreateFileNameForBank(commonFileName, extension, true));
            }

            return Path.Combine(parentPath, commonFileName);
        }

        /// <summary>
        /// Builds name_label plus extension, where label is the localized ActiveBank or
        /// InactiveBank text with only its outer spaces trimmed; inner spaces are kept.
        /// </summary>
        private string CreateFileNameForBank(string fileNameWithoutExt, string ext, bool isActive)
        {
            string sBankFolder = isActive ? LanguageResources.GetString("ActiveBank") : LanguageResources.GetString("InactiveBank");
            sBankFolder = sBankFolder.Trim(new char[] {' '});
            return string.Format("{0}_{1}{2}", fileNameWithoutExt, sBankFolder, ext);
        }

        /// <summary>
        /// Extracts the active bank of the selected folder, for TSI or Courier folders only; other
        /// protocols or a non-folder selection do nothing. Unlike the folder-operation route, the
        /// worker is built here without a file name.
        /// </summary>
        [CommandHandler("ExtractActiveBank")]
        public void OnExtractActiveBank(object sender, EventArgs args)
        {
            IFileFolderProxy selectedFolderProxy = DataFacade.SelectedElement as IFileFolderProxy;
            if (selectedFolderProxy == null) return;

            if (selectedFolderProxy.TypedData.ProtocolType != (int)DriverType.Tsi &&
                    selectedFolderProxy.TypedData.ProtocolType != (int)DriverType.Courier)
            {
                return;
            }

            // do extract
            const bool isActiveBank = true;
            using (Iec61850ExtractBankWorker worker = new Iec61850ExtractBankWorker(
                    DataFacade, selectedFolderProxy, isActiveBank))
            {
                // Create a progress user interface while extracting
                ProgressDialog progressDialog =
                    ProgressDialog.Create(
                            LanguageResources.GetString("ExtractActiveBank"),
                            LanguageResources.GetString("ExtractActiveBank"),
                            worker,
                            !Settings.Default.DisplayConfirmationOfSuccessfulFileOp);

                progressDialog.Start();
                progressDialog.Dispose();
            }
        }

        /// <summary>
        /// Runs the same steps, worker and texts as OnExtractActiveBank.
        /// </summary>
        [CommandHandler("ExtractActiveBankEd2")]
        public void OnExtractActiveBankEd2(object sender, EventArgs args)
        {
            IFileFolderProxy selectedFolderProxy = DataFacade.SelectedElement as IFileFolderProxy;
            if (selectedFolderProxy == null) return;

            if (selectedFolderProxy.TypedData.ProtocolType != (int)DriverType.Tsi &&
                    selectedFolderProxy.TypedData.ProtocolType != (int)DriverType.Courier)
            {
                return;
            }

            // do extract
            const bool isActiveBank = true;
            using (Iec61850ExtractBankWorker worker = new Iec61850ExtractBankWorker(
                    DataFacade, selectedFolderProxy, isActiveBank))
            {
                // Create a progress user interface while extracting
                ProgressDialog progressDialog =
                    ProgressDialog.Create(
                            LanguageResources.GetString("ExtractActiveBank"),
                            LanguageResources.GetString("ExtractActiveBank"),
                            worker,
                            !Settings.Default.DisplayConfirmationOfSuccessfulFileOp);

                progressDialog.Start();
                progressDialog.Dispose();
            }
        }

        /// <summary>
        /// Inactive-bank counterpart of OnExtractActiveBank, with the same protocol check.
        /// </summary>
        [CommandHandler("ExtractInActiveBank")]
        public void OnExtractInActiveBank(object sender, EventArgs args)
        {
            IFileFolderProxy selectedFolderProxy = DataFacade.SelectedElement as IFileFolderProxy;
            if (selectedFolderProxy == null) return;

            if (selectedFolderProxy.TypedData.ProtocolType != (int)DriverType.Tsi &&
                    selectedFolderProxy.TypedData.ProtocolType != (int)DriverType.Courier)
            {
                return;
            }

            // do extract
            const bool isActiveBank = false;
            using (Iec61850ExtractBankWorker worker = new Iec61850ExtractBankWorker(
                    DataFacade, selectedFolderProxy, isActiveBank))
            {
                // Create a progress user interface while extracting
                ProgressDialog progressDialog =
                    ProgressDialog.Create(
                            LanguageResources.GetString("ExtractInActiveBank"),
                            LanguageResources.GetString("ExtractInActiveBank"),
                            worker,
                            !Settings.Default.DisplayConfirmationOfSuccessfulFileOp);

                progressDialog.Start();
                progressDialog.Dispose();
            }
        }

        /// <summary>
        /// Runs the same steps, worker and texts as OnExtractInActiveBank.
        /// </summary>
        [CommandHandler("ExtractInActiveBankEd2")]
        public void OnExtractInActiveBankEd2(object sender, EventArgs args)
        {
            IFileFolderProxy selectedFolderProxy = DataFacade.SelectedElement as IFileFolderProxy;
            if (selectedFolderProxy == null) return;

            if (selectedFolderProxy.TypedData.ProtocolType != (int)DriverType.Tsi &&
                    selectedFolderProxy.TypedData.ProtocolType != (int)DriverType.Courier)
            {
                return;
            }

            // do extract
            const bool isActiveBank = false;
            using (Iec61850ExtractBankWorker worker = new Iec61850ExtractBankWorker(
                    DataFacade, selectedFolderProxy, isActiveBank))
            {
                // Create a progress user interface while extracting
                ProgressDialog progressDialog =
                    ProgressDialog.Create(
                            LanguageResources.GetString("ExtractInActiveBank"),
                            LanguageResources.GetString("ExtractInActiveBank"),
                            worker,
                            !Settings.Default.DisplayConfirmationOfSuccessfulFileOp);

                progressDialog.Start();
                progressDialog.Dispose();
            }
        }
        #endregion
        /// <summary>
        /// The &amp;&amp; short-circuits, so accessibility is checked only when a file proxy is
        /// selected; fileProxy is still set when access is refused.
        /// </summary>
        private bool TryAccessFileProxy(out IFileProxy fileProxy)
        {
            return IsFileProxySelected(out fileProxy)
                && IsFileProxyAccessible(fileProxy);
        }

        private bool IsFileProxySelected(out IFileProxy fileProxy)
        {
            fileProxy = DataFacade.SelectedElement as IFileProxy;
            return fileProxy != null;
        }

        private bool IsFileProxyAccessible(IFileProxy fileProxy)
        {
            return Tools.IsElementAccessible(fileProxy.Data);
        }

        /// <summary>
        /// Returns true when the file is already open, after warning if asked and activating its
        /// window; callers then stop instead of opening it again.
        /// </summary>
        private bool TryActivateOpenedFileEditor(IFileProxy fileProxy, bool showOpenedFileEditorWarning)
        {
            if (IsFileEditorOpened(fileProxy))
            {
                if (showOpenedFileEditorWarning)
                {
                    ShowAlreadyOpenedFileEditorWarning();
                }

                ActivateOpenedFileEditor(fileProxy);
                return true;
            }

            return false;
        }

        private bool IsFileEditorOpened(IFileProxy fileProxy)
        {
            // A file counts as open when the files manager's OpenFiles holds its proxy as a key.
            return FilesManager.OpenFiles.ContainsKey(fileProxy);
        }

        private void ShowAlreadyOpenedFileEditorWarning()
        {
            StudioMessageBox.Show(LanguageResources.GetString("FileIsAlreadyOpened"), LanguageResources.GetString("Warning"), MessageBoxButtons.OK, MessageBoxIcon.Warning);
        }

        /// <summary>
        /// The open entry is cast to DockContent and activated, which brings the existing window to
        /// the front; callers check IsFileEditorOpened first.
        /// </summary>
        private void ActivateOpenedFileEditor(IFileProxy fileProxy)
        {
            (FilesManager.OpenFiles[fileProxy] as DockContent).Activate();
        }

        /// <summary>
        /// Finds the file type from the extension of the element's name and its protocol. If none
        /// is registered, it tries each pattern of the parent folder's filter in turn and keeps the
        /// first that matches; *.set, for example, gives .set. A pattern that throws is skipped.
        /// </summary>
        private FileType GetUnderlyingFileType(IFileProxy fileProxy)
        {
            FileType type = FilesManager.Types.GetFileType(Path.GetExtension(fileProxy.Name), fileProxy.TypedData.ProtocolType);

            if (type == null && fileProxy.TypedData != null)
            {
                DataFileFolder folder = fileProxy.Data.GetFirstParentByType<DataFileFolder>();
                if (folder != null)
                {
                    // Try to reduce from filter array
                    foreach (string extension in folder.Filter.Split(';'))
                    {
                        if (!string.IsNullOrEmpty(extension))
                        {
                            try
                            {
                                string reduxExtension = Path.GetExtension(extension);
                                type = FilesManager.Types.GetFileType(reduxExtension, fileProxy.TypedData.ProtocolType);

                                if (type != null)
                                {
                                    break;
                                }
                            }
                            catch (Exception)
                            {
                            }
                        }
                    }
                }
            }

            return type;
        }

        /// <summary>
        /// Applied to files in Analysis folders: OnNodeOpen does not open CID, SystemRelay, MCL or
        /// CEV files there, and opens every other type.
        /// </summary>
        private bool IsDoubleClickOpenAvailable(DataFile file)
        {
            // Double click opening is not available for these file types
            if (file.DataFileType == DataFileType.Cid ||
                file.DataFileType == DataFileType.SystemRelay ||
                file.DataFileType == DataFileType.Mcl ||
                file.DataFileType == DataFileType.Cev)
            {
                return false;
            }
            return true;
        }
    }
}
