/*
 * Registers Courier protocol support with the studio's shared services and handles the Courier
 * commands issued from the project tree. OnInstall adds tree node helpers to the general view
 * module, and registers internal editors, file types and comparators with FilesManager. Each
 * method marked with CommandHandlerAttribute starts from DataFacade.SelectedElement or from a
 * FolderOperationEventArgs. It walks up from the file or folder to its DataDevicePort and
 * DataDevice, runs a worker under a ProgressDialog, and inserts the resulting elements into
 * DataFacade.MainContainer under the folder. Two fields carry the user's event-extraction choices
 * from one extraction to the next.
 */
using Melrovex.Globalization;
using Melrovex.Registry;
using Microsoft.Win32;
using Studio.Data.Driver;
using Studio.Data.Driver.Utilities;
using Studio.Data.Facade;
using Studio.Data.Facade.FilesManagement;
using Studio.Data.Facade.Workers;
using Studio.Data.Library;
using Studio.Data.Library.Container;
using Studio.Data.Library.Device;
using Studio.Data.Library.Device.Connection;
using Studio.Data.Model;
using Studio.Data.Model.Configuration;
using Studio.Data.Model.Configuration.Connection;
using Studio.Data.Model.Configuration.PSL;
using Studio.Data.Model.Events;
using Studio.Infrastructure;
using Studio.Logger;
using Studio.MsgBox;
using Studio.View.Controls;
using Studio.View.Controls.Dialog;
using Studio.View.Library;
using Studio.View.Library.Classes;
using Studio.View.Library.Module;
using Studio.View.Module.Courier.Documents;
using Studio.View.Module.Courier.Documents.Compare;
using Studio.View.Module.Courier.Documents.Dialogs;
using Studio.View.Module.Courier.Documents.Disturbances;
using Studio.View.Module.Courier.Documents.Events;
using Studio.View.Module.Courier.Documents.MenuText;
using Studio.View.Module.Courier.Documents.Readout;
using Studio.View.Module.Courier.Dialogs;
using Studio.View.Module.Courier.Workers;
using Studio.View.Module.Device;
using Studio.View.Module.Device.DeviceWizard;
using Studio.View.Module.Device.OpenDefaultSettingsWizard;
using Studio.View.Module.Document.Disturbances;
using Studio.View.Module.General;
using System;
using System.Collections.Generic;
using System.IO;
using System.Text;
using System.Windows.Forms;

namespace Studio.View.Module.Courier
{
    /// <summary>
    /// A view module whose public handlers are bound to command names through
    /// CommandHandlerAttribute. Three of them share the "FileFolderOperation" command and tell
    /// themselves apart by the folder type inside the event arguments.
    /// </summary>
    public class CourierViewModule : AbstractViewModule
    {
        /// <summary>
        /// Remembers whether the events dialog last filtered by record count rather than by date
        /// range. It starts true, is passed to DialogExtractEvents as the initial choice, and is
        /// overwritten from the dialog after it closes, even when the dialog is cancelled.
        /// </summary>
        private bool filterEventsByNymber = true;
        /// <summary>
        /// Remembers the dialog's StartWithLatest choice in the same way as the field above, so the
        /// next extraction opens with the user's last choice.
        /// </summary>
        private bool extractEventsStartingWithLatest = true;

        /// <summary>
        /// Node helpers are installed before the editors. Each install step reaches shared
        /// registries, the general module's NodeHelpers and FilesManager, rather than state held by
        /// this module.
        /// </summary>
        protected override void OnInstall()
        {
            // Does nothing if the general ViewModule is not registered, so Courier tree nodes then
            // get none of these helpers.
            InstallNodeHelpers();
            InstallInternalEditors();
        }

        protected override void OnUninstall()
        {
            var x = Installed;
        }

        public override string Name
        {
            get
            {
                return "CourierModule";
            }
        }

        /// <summary>
        /// Each editor is added to FilesManager.Editors unconditionally, but it is tied to its
        /// extension only when InstallFileType returns a type. A null return leaves the editor
        /// registered but not listed as a RelatedEditor of any type.
        /// </summary>
        private void InstallInternalEditors()
        {
            // Only the settings editor is built with FileInternalEditorWithLanguage. The other
            // four use FileInternalEditor. The string argument is the editor's label.
            IFileEditor e1 = new FileInternalEditorWithLanguage<CourierSettingsDocument>("Studio Courier S&R Editor");
            FilesManager.Editors.Add(e1);

            IFileEditor e2 = new FileInternalEditor<CourierEventDocument>("Studio Events Viewer");
            FilesManager.Editors.Add(e2);

            IFileEditor e3 = new FileInternalEditor<CourierDNPDocument>("Studio Courier DNP3 Editor");
            FilesManager.Editors.Add(e3);

            IFileEditor e4 = new FileInternalEditor<CourierMenuTextDocument>("Studio Courier Device Text Language Editor");
            FilesManager.Editors.Add(e4);

            // InstallFileType takes the extension, the Courier protocol id and a description. Its
            // result may be null, which is checked before use.
            FileType fileType = FilesManager.InstallFileType(".set", (int)ProtocolTypeEnum.Courier, "Settings File");

            if (fileType != null)
            {
                fileType.RelatedEditors.Add(e1);
            }

            fileType = FilesManager.InstallFileType(".evt", (int)ProtocolTypeEnum.Courier, "Events File");

            if (fileType != null)
            {
                fileType.RelatedEditors.Add(e2);
            }

            fileType = FilesManager.InstallFileType(".dnp", (int)ProtocolTypeEnum.Courier, "DNP3 File");

            if (fileType != null)
            {
                fileType.RelatedEditors.Add(e3);
            }

            fileType = FilesManager.InstallFileType(".lng", (int)ProtocolTypeEnum.Courier, "Device Text Language File");

            if (fileType != null)
            {
                fileType.RelatedEditors.Add(e4);
            }

            // The measurements editor follows the same register-then-link pattern, with its type
            // kept in a separate variable.
            IFileEditor e5 = new FileInternalEditor<CourierReadoutDocument>("Studio Courier Measurements Editor");
            FilesManager.Editors.Add(e5);

            FileType readoutFileType = FilesManager.InstallFileType(".mea", (int)ProtocolTypeEnum.Courier, "Courier Measurements File");

            if (readoutFileType != null)
            {
                readoutFileType.RelatedEditors.Add(e5);
            }

            // Comparators are keyed by extension and Courier protocol id, and only .set and .dnp
            // get one. The .evt, .lng and .mea types have no comparator here.
            FilesManager.Comparators.Add(new GenericFileComparator<CourierCompareDocument>(".set", (int)ProtocolTypeEnum.Courier));
            FilesManager.Comparators.Add(new GenericFileComparator<CourierCompareDNPDocument>(".dnp", (int)ProtocolTypeEnum.Courier));
        }

        /// <summary>
        /// Looks up the general ViewModule by its type's full name in the singleton collection.
        /// Contains is tested before the indexer, and the as-cast guards against an entry of
        /// another type. Eleven Courier helpers are then appended to its NodeHelpers.
        /// </summary>
        private void InstallNodeHelpers()
        {
            if (ViewModulesCollection.Instance.Contains(typeof(ViewModule).FullName))
            {
                ViewModule moduleGeneral = ViewModulesCollection.Instance[typeof(ViewModule).FullName] as ViewModule;

                if (moduleGeneral != null)
                {
                    moduleGeneral.NodeHelpers.Add(new CourierDeviceNodeHelper());
                    moduleGeneral.NodeHelpers.Add(new CourierDevicePortNodeHelper());
                    moduleGeneral.NodeHelpers.Add(new CourierEventsFolderNodeHelper());
                    moduleGeneral.NodeHelpers.Add(new CourierSettingsFolderNodeHelper());
                    moduleGeneral.NodeHelpers.Add(new CourierReadoutFolderNodeHelper());
                    moduleGeneral.NodeHelpers.Add(new CourierMenuFolderNodeHelper());
                    moduleGeneral.NodeHelpers.Add(new CourierPSLFolderNodeHelper());
                    moduleGeneral.NodeHelpers.Add(new CourierDNPFolderNodeHelper());
                    moduleGeneral.NodeHelpers.Add(new CourierDRFolderNodeHelper());
                    moduleGeneral.NodeHelpers.Add(new CourierIEC61850FolderNodeHelper());
                    moduleGeneral.NodeHelpers.Add(new CourierIEC61850Ed2FolderNodeHelper());
                }
            }
        }

        /// <summary>
        /// Runs three checks in order: an installation path from the registry, that path existing
        /// on disk, and a current language. The first failure logs a warning and stops. Otherwise
        /// it updates the registry value for two PSL editors, then the Monitor and S&amp;R-Courier
        /// tool files.
        /// </summary>
        [CommandHandlerAttribute("ChangeLanguage")]
        public void OnLanguageChange(object sender, EventArgs args)
        {
            string language = Studio.Registry.Settings.Instance.Language;

            string installationDir = AppRegistry.GetValueAsString("Path");

            // Used only in the warning texts below.
            string application = "S&R-Courier";

            if (string.IsNullOrEmpty(installationDir))
            {
                EventLogger.Instance.WriteWarning(
                    string.Format("Unable to change the language of the {0}. Cause: Tortenor Studio installation path cannot be retrieved from the registry.", application));
                return;
            }

            if (!Directory.Exists(installationDir))
            {
                EventLogger.Instance.WriteWarning(
                    string.Format("Unable to change the language of the {0}. Cause: Tortenor Studio installation path retrieved from the registry is invalid ({1}).",
                    application, installationDir));
                return;
            }

            if (string.IsNullOrEmpty(language))
            {
                EventLogger.Instance.WriteWarning(
                    string.Format("Unable to change the language of the {0}. Cause: Cannot retrieve current Tortenor Studio language from the registry.", application));
                return;
            }

            // The two names are subkey names under the current user's application key. Each is
            // opened and closed separately, so a missing or failing subkey does not stop the
            // other.
            ChangePSLEditorLanguage("PSL Editor", language);
            ChangePSLEditorLanguage("PSL Editor (Px30)", language);
            // Both helpers read "Path" from the registry again. They rely on the checks above
            // having passed, since Path.Combine throws on a null path.
            ChangeMonitorLanguage(language);
            ChangeSRCourierLanguage(language);
        }

        /// <summary>
        /// Opens the named subkey and writes the HMILanguage value chosen by culture name. A null
        /// subkey writes nothing and logs nothing. Exceptions are logged and not rethrown, so
        /// OnLanguageChange carries on with its remaining steps.
        /// </summary>
        private static void ChangePSLEditorLanguage(string whichPslEditor, string language)
        {
            RegistryKey subKey = null;

            try
            {
                subKey = AppRegistry.OpenCurrUserSubKey(whichPslEditor);

                if (subKey != null)
                {
                    // A string switch compares ordinally and with case. "fr-fr" or an unlisted
                    // culture such as "it-IT" falls to the default and gets the same value as
                    // "en-GB".
                    switch (language)
                    {
                        case "fr-FR":
                            subKey.SetValue("HMILanguage", "040C_French");
                            break;
                        case "de-DE":
                            subKey.SetValue("HMILanguage", "0407_German");
                            break;
                        case "en-GB":
                            subKey.SetValue("HMILanguage", "0809_English");
                            break;
                        case "es-ES":
                            subKey.SetValue("HMILanguage", "0C0A_Spanish");
                            break;
                        case "ru-RU":
                            subKey.SetValue("HMILanguage", "0419_Russian");
                            break;
                        case "zh-CN":
                            subKey.SetValue("HMILanguage", "0004_Chinese");
                            break;
                        // Default
                        default:
                            subKey.SetValue("HMILanguage", "0809_English");
                            break;
                    }
                }
            }
            catch (Exception ex)
            {
                EventLogger.Instance.WriteException(ex);
            }
            finally
            {
                // Runs whether or not SetValue threw, so the opened key is always closed. Nulling
                // it only clears the local.
                if (subKey != null)
                {
                    subKey.Close();
                    subKey = null;
                }
            }
        }

        /// <summary>
        /// Builds the tool directory under the installation path, warns and returns if it is
        /// missing, and then hands the "__saved" help and resource paths and the file prefixes to
        /// ToolsLanguageChangeUtils.ChangeEditorLanguage, which decides how the files change.
        /// </summary>
        private static void ChangeSRCourierLanguage(string language)
        {
            var installationDir = AppRegistry.GetValueAsString("Path");
            // Nested because of the two-argument overload. An installation path of "<install>"
            // gives "<install>\Courier\S&R-Courier".
            var srCourierDirectory = Path.Combine(installationDir, Path.Combine("Courier",
                "S&R-Courier"));

            if (!Directory.Exists(srCourierDirectory))
            {
                EventLogger.Instance.WriteWarning(
                    string.Format("Unable to change the language of the S&R-Courier. Cause: Path to S&R-Courier is invalid ({0}).", srCourierDirectory));
                return;
            }

            var srCourierHelpPath = Path.Combine(srCourierDirectory, "S&R-Courier__saved.chm");
            var srCourierResPath = Path.Combine(srCourierDirectory, "SARRes__saved.dll");

            // Arguments are the culture, the saved help and resource paths, the help and resource
            // file prefixes, a display name and the help extension without a dot.
            ToolsLanguageChangeUtils.ChangeEditorLanguage(language, srCourierHelpPath, srCourierResPath, "S&R-Courier_",
                "SARRes_", "S&R Courier", "chm");
        }

        /// <summary>
        /// Same pattern as ChangeSRCourierLanguage, for the Courier\Monitor directory with the
        /// "Monitor_" and "MNTRes_" prefixes. The warning text names M&amp;T-Courier.
        /// </summary>
        private static void ChangeMonitorLanguage(string language)
        {
            var installationDir = AppRegistry.GetValueAsString("Path");
            var monitorDirectory = Path.Combine(installationDir, Path.Combine("Courier",
                "Monitor"));

            if (!Directory.Exists(monitorDirectory))
            {
                EventLogger.Instance.WriteWarning(
                    string.Format("Unable to change the language of the M&T-Courier. Cause: Path to M&T-Courier is invalid ({0}).", monitorDirectory));
                return;
            }

            var monitorHelpPath = Path.Combine(monitorDirectory, "Monitor__saved.chm");
            var monitorResPath = Path.Combine(monitorDirectory, "MNTRes__saved.dll");

            ToolsLanguageChangeUtils.ChangeEditorLanguage(language, monitorHelpPath, monitorResPath, "Monitor_",
                "MNTRes_", "M&T-Courier", "chm");
        }

        /// <summary>
        /// Same pattern again, for the Courier\Menu directory with the "Menu_" and "MTERes_"
        /// prefixes. OnLanguageChange does not call it.
        /// </summary>
        private static void ChangeMenuLanguage(string language)
        {
            var installationDir = AppRegistry.GetValueAsString("Path");
            var menuDirectory = Path.Combine(installationDir, Path.Combine("Courier",
                "Menu"));

            if (!Directory.Exists(menuDirectory))
            {
                EventLogger.Instance.WriteWarning(
                    string.Format("Unable to change the language of the Menu Text Editor. Cause: Path to Menu Text Editor is invalid ({0}).", menuDirectory));
                return;
            }

            var menuHelpPath = Path.Combine(menuDirectory, "Menu__saved.chm");
            var menuResPath = Path.Combine(menuDirectory, "MTERes__saved.dll");

            ToolsLanguageChangeUtils.ChangeEditorLanguage(language, menuHelpPath, menuResPath, "Menu_",
                "MTERes_", "Menu Text Editor", "chm");
        }

        /// <summary>
        /// Needs the selected element to be a file whose direct parent is a folder directly under a
        /// Courier port, with a DataDevice somewhere above the port. Every failed step returns
        /// silently. Otherwise DialogMenuUpload is shown modally and disposed by the using block.
        /// </summary>
        [CommandHandlerAttribute("FileUploadMenu")]
        public void OnFileUploadMenu(object sender, EventArgs e)
        {
            IElementProxy selectedElement = DataFacade.SelectedElement;

            if (selectedElement == null)
            {
                return;
            }

            IFileProxy file = selectedElement as IFileProxy;

            if (file == null)
            {
                return;
            }

            // The file's parent must be the folder itself and the folder's parent the port itself.
            // Only the device lookup below searches further up the tree.
            DataFileFolder folder = file.Data.Parent as DataFileFolder;

            if (folder == null)
            {
                return;
            }

            DataDevicePort port = folder.Parent as DataDevicePort;

            if (port == null)
            {
                return;
            }

            if (port.ProtocolType != (int)ProtocolTypeEnum.Courier)
            {
                return;
            }

            DataDevice device = port.GetFirstParentByType<DataDevice>();

            if (device == null)
            {
                return;
            }

            using (DialogMenuUpload dialog = new DialogMenuUpload(device, port, file))
            {
                dialog.ShowDialog();
            }
        }

        /// <summary>
        /// Unlike the handlers that call FindDefaultConnection, this one resolves the port's
        /// default connection inline. It tests the connection under a progress dialog, works out
        /// whether the link counts as fast, then runs the disturbance records dialog with a worker.
        /// Finally it passes the proxy to the modem manager and closes it.
        /// </summary>
        [CommandHandlerAttribute("DeviceCourierExtractDisturbances")]
        public void OnDeviceExtractDisturbances(object sender, EventArgs e)
        {
            IElementProxy selectedElement = DataFacade.SelectedElement;

            if (selectedElement == null)
            {
                return;
            }

            IFileFolderProxy folderProxy = selectedElement as IFileFolderProxy;

            if (folderProxy == null)
            {
                return;
            }

            DataDevicePort port = folderProxy.Data.Parent as DataDevicePort;

            if (port == null)
            {
                return;
            }

            if (port.ProtocolType != (int)ProtocolTypeEnum.Courier)
            {
                return;
            }

            DataDevice device = port.GetFirstParentByType<DataDevice>();

            if (device == null)
            {
                return;
            }

            DataConnection conn = port.DefaultConnection;

            // The only failure in this chain that tells the user anything. The other early returns
            // are silent.
            if (conn == null)
            {
                StudioMessageBox.Show(ServicesManager.Get<IApplicationController>().GetActiveForm(), LanguageResources.GetString("PleaseDefineConnection"),
                    LanguageResources.GetString("Error"), MessageBoxButtons.OK, MessageBoxIcon.Error);
                return;
            }

            if (!DataFacade.Proxies.Contains(conn))
            {
                return;
            }

            IConnectionProxy connectionProxy = DataFacade.Proxies[conn] as IConnectionProxy;

            if (connectionProxy == null)
            {
                return;
            }

            bool isOpened;

            // Start is expected to return once the test has ended, because Succeeded is read right
            // after it. A failed test closes the proxy before returning, so the extraction below
            // never starts.
            using (TestConnectionWorker worker = new TestConnectionWorker(connectionProxy, DataFacade, false))
            {
                ProgressDialog.Create(LanguageResources.GetString("TestConnection"),
                    string.Format("{0} '{1}'...", LanguageResources.GetString("ConnectionTest"), conn.Name), worker, true).Start();

                if (!worker.Succeeded)
                {
                    connectionProxy.Close();
                    return;
                }
            }

            // Examples for the rule below. A non-serial connection gives true. A serial one with
            // Response 20000 and BusyCount 0 gives false. One named "Front Port" gives false,
            // because "front port" contains "front". A serial "COM1" with Response 5000 gives
            // true.
            isOpened = false;

            if (connectionProxy != null)
            {
                DataSerialConnection serialConn = connectionProxy.Data as DataSerialConnection;

                isOpened = !(serialConn != null && ((serialConn.Response > 10000 && serialConn.BusyCount == 0) || serialConn.Name.ToLower().Contains("front")));
            }

            // WorkMode keeps the value set by the constructor here, whereas the ExtractAll path
            // sets Silent. The dialog gets the device, the isOpened flag and the worker, and
            // FormatProvider must be set before Start.
            using (ExtractCourierDRWorker oper = new ExtractCourierDRWorker(folderProxy.Path, DataFacade, device, folderProxy, FilesManager))
            {
                using (DialogDisturbanceRecords dialog = new DialogDisturbanceRecords(device, isOpened, oper))
                {
                    dialog.FormatProvider = new CourierDisturbanceFormatProvider();
                    dialog.Start(ServicesManager.Get<IApplicationController>().GetActiveForm());
                }
            }

            // The modem manager receives the proxy while it is still open. The Close below
            // follows.
            Studio.Data.Facade.Connection.RestrictedConnectionsManager.Instance.ModemConn.HangUpButAsk(connectionProxy);

            if (connectionProxy != null)
            {
                connectionProxy.Close();
            }
        }

        /// <summary>
        /// Builds a silent disturbance worker for a Courier DR folder during an ExtractAll run. Of
        /// the three FileFolderOperation handlers, only this one sets ConnectionSupportOutside.
        /// </summary>
        [CommandHandlerAttribute("FileFolderOperation")]
        public void OnFileFolderOperationDRExtractAll(object sender, EventArgs e)
        {
            CommandEventArgs commendArgs = e as CommandEventArgs;

            if (commendArgs == null)
            {
                return;
            }

            FolderOperationEventArgs folderOperArgs = commendArgs.EventArguments as FolderOperationEventArgs;

            if (folderOperArgs == null)
            {
                return;
            }

            // Several handlers share the "FileFolderOperation" command. Each one claims the event
            // only if it is ExtractAll, not yet Processed, and aimed at its own folder type. It
            // then sets Processed so no other handler adds a worker as well.
            if (folderOperArgs.Operation != FileFolderOperationEnum.ExtractAll
                || folderOperArgs.Processed
                || folderOperArgs.Reporter == null
                || folderOperArgs.Folder == null
                || folderOperArgs.Folder.TypedData == null
                || folderOperArgs.Folder.TypedData.FolderTypeId != (int)FileFolderEnum.DR
                || folderOperArgs.Folder.TypedData.ProtocolType != (int)ProtocolTypeEnum.Courier)
            {
                return;
            }

            // Sets Processed after adding the worker, so the other handlers skip the event.
            folderOperArgs.AddWorker(GetExtractCourierDRWorker(folderOperArgs.Folder));
            folderOperArgs.ConnectionSupportOutside = true;
            folderOperArgs.Processed = true;
        }

        /// <summary>
        /// Returns null when the folder has no DataDevice ancestor. Otherwise it returns a worker
        /// built with the same arguments that OnDeviceExtractDisturbances uses.
        /// </summary>
        private ExtractCourierDRWorker GetExtractCourierDRWorker(IFileFolderProxy folderProxy)
        {
            DataDevice device = folderProxy.Data.GetFirstParentByType<DataDevice>();

            if (device == null)
            {
                return null;
            }

            ExtractCourierDRWorker oper = new ExtractCourierDRWorker(folderProxy.Path, DataFacade, device, folderProxy, FilesManager);
            // Silent makes the worker extract every record without asking the user to pick.
            oper.WorkMode = DRWorkModeEnum.Silent;
            return oper;
        }

        /// <summary>
        /// Extraction runs in two phases. LoadGroupsWorker reads the device's group count, then
        /// DialogSendExtractPSLParams lets the user pick a group and a CRC type. ExtractPSLWorker
        /// writes the chosen group to the folder's next file name, and the results are inserted
        /// under the folder.
        /// </summary>
        [CommandHandlerAttribute("DeviceTSIExtractPSL")]
        public void OnDeviceExtractPSL(object sender, EventArgs e)
        {
            IFileFolderProxy folderProxy = DataFacade.SelectedElement as IFileFolderProxy;
            // FindDefaultConnection returns null for a null folder, so one combined test below
            // covers both values.
            IConnectionProxy connectionProxy = FindDefaultConnection(folderProxy);

            if (folderProxy == null || connectionProxy == null)
            {
                return;
            }

            // Query the TSI for the number of groups
            int numberOfGroups = 0;

            using (LoadGroupsWorker worker = new LoadGroupsWorker(DataFacade, connectionProxy))
            {
                ProgressDialog dlg = ProgressDialog.Create(LanguageResources.GetString("Extract"), LanguageResources.GetString("ExtractingDataFromDevice"),
                   BackgroundChoiceButtons.Cancel, worker, true);
                dlg.Start();

                // On failure the proxy is closed and the dialog is disposed before returning. On
                // success the connection stays open for the extraction worker.
                if (!worker.Succeeded)
                {
                    if (connectionProxy != null)
                    {
                        connectionProxy.Close();
                        dlg.Dispose();
                    }

                    return;
                }

                // Get number of group
                numberOfGroups = worker.Result;
                dlg.Dispose();
            }

            // Create dialog with number of groups (2B/2C/2D)
            DialogSendExtractPSLParams dialog = new DialogSendExtractPSLParams(true, numberOfGroups);
            // The dialog's Group and CRCType are read only after it returns OK. Any other result
            // closes the proxy and stops.
            DialogResult dialogResult = dialog.ShowDialog();

            if (dialogResult != DialogResult.OK)
            {
                if (connectionProxy != null)
                {
                    connectionProxy.Close();
                }

                return;
            }

            // The last Create argument is the negated DisplayConfirmationOfSuccessfulFileOp
            // setting, whereas the group query above passes true.
            using (ExtractPSLWorker oper = new ExtractPSLWorker(folderProxy.GetNextFileName(), DataFacade, folderProxy, connectionProxy, dialog.Group, dialog.CRCType))
            {
                ProgressDialog pDialog = ProgressDialog.Create(LanguageResources.GetString("Extract"), LanguageResources.GetString("ExtractingPSLFromDevice"),
                   BackgroundChoiceButtons.Cancel, oper, !Studio.Settings.Properties.Settings.Default.DisplayConfirmationOfSuccessfulFileOp);

                pDialog.Start();

                // Only IDatabaseElement results are inserted, under the folder's data. Other
                // element types are skipped.
                if (oper.Succeeded && oper.ResultElements != null)
                {
                    foreach (IElement element in oper.ResultElements)
                    {
                        IDatabaseElement dbElement = element as IDatabaseElement;

                        if (dbElement != null)
                        {
                            DataFacade.MainContainer.Insert(dbElement, folderProxy.Data);
                        }
                    }
                }

                pDialog.Dispose();
            }
        }

        /// <summary>
        /// Converts a Courier settings file to another device model. The wizard picks the target
        /// model, a save dialog picks the path, and CreateDefaultFileWorker creates a default file
        /// there for an in-memory DataDevice. ConvertCourierSettingsFileWorker then fills it from
        /// the source using both data models.
        /// </summary>
        [CommandHandlerAttribute("FileCourierConvertSettingsFile")]
        public void OnConvertSettingsFile(object sender, EventArgs e)
        {
            IFileProxy sourceFileProxy = DataFacade.SelectedElement as IFileProxy;

            if (sourceFileProxy == null)
            {
                return;
            }

            if (sourceFileProxy.TypedData.ProtocolType != (int)ProtocolTypeEnum.Courier)
            {
                return;
            }

            DataFileFolder parentFolder = sourceFileProxy.Data.Parent as DataFileFolder;

            if (parentFolder == null)
            {
                return;
            }

            DataDevicePort port = parentFolder.Parent as DataDevicePort;

            if (port == null)
            {
                return;
            }

            DataDevice device = port.GetFirstParentByType<DataDevice>();

            if (device == null)
            {
                return;
            }

            // CONVERT_SETTING mode is seeded with the source device's type, and the wizard then
            // supplies the target model details read below.
            OpenDefaultSettingsWizard wizard = new OpenDefaultSettingsWizard(null, WizardModeEnum.CONVERT_SETTING, device.Type, string.Empty);

            DialogResult result = wizard.ShowDialog(ServicesManager.Get<IApplicationController>().GetActiveForm());

            if (result == DialogResult.OK)
            {
                // Lowercased so the filter and the name match. "Relay.SET" gives ".set". A name
                // with no extension leaves ext empty, and the filter becomes "(*)|*".
                string ext = Path.GetExtension(sourceFileProxy.TypedData.Name);

                if (!String.IsNullOrEmpty(ext))
                {
                    ext = ext.ToLower();
                }

                // Invalid characters are replaced by '_'. A model "A/B:C" with ".set" becomes
                // "A_B_C.set".
                StringBuilder proposedFileName = new StringBuilder(string.Format("{0}{1}", wizard.DeviceModel, ext));

                foreach (char invalidFileNameChar in Path.GetInvalidFileNameChars())
                {
                    proposedFileName.Replace(invalidFileNameChar, '_');
                }

                using (SaveFileDialog dlg = new SaveFileDialog())
                {
                    dlg.Filter = String.Format("{0} (*{1})|*{2}", LanguageResources.GetString("SettingFiles"), ext, ext);
                    dlg.FilterIndex = 0;
                    dlg.RestoreDirectory = true;
                    dlg.CheckPathExists = true;
                    dlg.FileName = proposedFileName.ToString();
                    dlg.AddExtension = true;

                    if (dlg.ShowDialog() == DialogResult.OK)
                    {
                        IDriverManager driverManager = DataFacade.Drivers.GetManager((int)ProtocolTypeEnum.Courier);
                        String dataModelFilename = string.Empty;

                        // The data model file name is looked up only when a manager exists and
                        // both type and model are set, using the key "Type - Model". Otherwise it
                        // stays empty.
                        if (driverManager != null && !String.IsNullOrEmpty(wizard.DeviceType) && !String.IsNullOrEmpty(wizard.DeviceModel))
                        {
                            dataModelFilename = driverManager.GetExpectedDataModelFilename(wizard.DeviceType + " - " + wizard.DeviceModel);
                        }

                        // The target device exists only in memory and is never inserted into
                        // MainContainer here. Its protocol is fixed to Courier, whereas
                        // OnConvertDnpFile takes it from the wizard.
                        DataDevice destDevice = new DataDevice(-1L, (int)ProtocolTypeEnum.Courier,
                            string.Empty, string.Empty, wizard.DeviceType, wizard.DeviceModel, wizard.DeviceModelId,
                            wizard.DeviceIssue, wizard.DeviceLanguage, wizard.DeviceDataModel, string.Empty, string.Empty, 
                            string.Empty, string.Empty, string.Empty, string.Empty, dataModelFilename, (int)VISIBILITY.VISIBILITY_FULL, false, 
                            string.Empty, string.Empty, string.Empty, string.Empty, null);

                        CreateDefaultFileWorker createOper = new CreateDefaultFileWorker(DataFacade, FilesManager, destDevice, dlg.FileName);

                        ProgressDialog pDialog = ProgressDialog.Create(LanguageResources.GetString("NewFile"), string.Format("{0}...", LanguageResources.GetString("NewFile")),
                            BackgroundChoiceButtons.Cancel, createOper, true);

                        pDialog.Start(ServicesManager.Get<IApplicationController>().GetActiveForm());
                        pDialog.Dispose();
                        // Read before Dispose, and it needs both a success and no cancel. Either
                        // failure returns without converting.
                        bool created = createOper.Succeeded && !createOper.Canceled;
                        createOper.Dispose();

                        if (!created)
                        {
                            // Disposed here because this return skips the Dispose at the end of
                            // the method.
                            wizard.Dispose();
                            return;
                        }

                        // The conversion takes the source proxy, the source device's data model,
                        // the new file's path and the target model the wizard chose.
                        ConvertCourierSettingsFileWorker convertOper = new ConvertCourierSettingsFileWorker(
                            sourceFileProxy, device.DataModel, dlg.FileName, destDevice.DataModel);

                        ProgressDialog dlgConvert = ProgressDialog.Create(LanguageResources.GetString("ConvertingFile"),
                            string.Format("{0}...", LanguageResources.GetString("ConvertingFile")),
                            BackgroundChoiceButtons.Nothing, convertOper, false);
                        dlgConvert.Start(ServicesManager.Get<IApplicationController>().GetActiveForm());
                        dlgConvert.Dispose();

                        // Only a completed conversion shows a message, which suggests comparing
                        // with the external file. Otherwise nothing is reported here.
                        if (convertOper.Converted)
                        {
                            StudioMessageBox.Show(LanguageResources.GetString("PleaseUseTheCompareWithExternalFile"),
                                LanguageResources.GetString("OperationSuccess"), MessageBoxButtons.OK, MessageBoxIcon.Information);
                        }

                        convertOper.Dispose();
                    }
                }
            }

            wizard.Dispose();
        }

        /// <summary>
        /// The default connection is only checked for presence. ExtractDNPWorker is given no
        /// connection and the proxy is not closed in this handler. Results are inserted under the
        /// folder in the same way as for PSL.
        /// </summary>
        [CommandHandlerAttribute("DeviceCourierExtractDNP")]
        public void OnDeviceCourierExtractDNP(object sender, EventArgs e)
        {
            IFileFolderProxy folderProxy = DataFacade.SelectedElement as IFileFolderProxy;
            IConnectionProxy connectionProxy = FindDefaultConnection(folderProxy);

            if (folderProxy == null || connectionProxy == null)
            {
                return;
            }

            using (ExtractDNPWorker oper = new ExtractDNPWorker(folderProxy.GetNextFileName(), DataFacade, FilesManager, folderProxy))
            {
                ProgressDialog pDialog = ProgressDialog.Create(LanguageResources.GetString("Extract"), LanguageResources.GetString("ExtractingFromDevice"),
                   oper, !Studio.Settings.Properties.Settings.Default.DisplayConfirmationOfSuccessfulFileOp);
                pDialog.Start();

                if (oper.Succeeded && oper.ResultElements != null)
                {
                    foreach (IElement element in oper.ResultElements)
                    {
                        IDatabaseElement dbElement = element as IDatabaseElement;

                        if (dbElement != null)
                        {
                            DataFacade.MainContainer.Insert(dbElement, folderProxy.Data);
                        }
                    }
                }

                pDialog.Dispose();
            }
        }

        /// <summary>
        /// The finally block closes the connection on every exit, including the early returns for a
        /// failed or cancelled metadata pass, zero events and a cancelled dialog.
        /// </summary>
        [CommandHandlerAttribute("DeviceCourierExtractEvents")]
        public void OnDeviceExtractEvents(object sender, EventArgs e)
        {
            IFileFolderProxy folderProxy = DataFacade.SelectedElement as IFileFolderProxy;
            IConnectionProxy connectionProxy = FindDefaultConnection(folderProxy);

            if (folderProxy == null || connectionProxy == null)
            {
                return;
            }

            try
            {
                // The worker runs twice. The first pass, ReadMetadata, only reads the count and
                // date range. The second pass, after the Action is changed, produces the files.
                using (ExtractEventsWorker oper = new ExtractEventsWorker(folderProxy.Path, DataFacade, folderProxy, ExtractEventsWorker.ExtractEventsAction.ReadMetadata))
                {
                    ProgressDialog pDialogPre = ProgressDialog.Create(LanguageResources.GetString("Extract"), LanguageResources.GetString("ExtractingEventsFromDevice"),
                       oper, true);
                    pDialogPre.Start();
                    pDialogPre.Dispose();

                    if (!oper.Succeeded || oper.Canceled)
                    {
                        return;
                    }

                    // Zero records is reported as a success with no files. The return still
                    // reaches the finally block.
                    if (oper.EventsCount == 0)
                    {
                        StudioMessageBox.Show(LanguageResources.GetString("NoEventRecordsAvailableOnTheIED"), LanguageResources.GetString("OperationSuccess"),
                            MessageBoxButtons.OK, MessageBoxIcon.Information);
                        return;
                    }

                    // An EventsCount of -1 skips the selection dialog. The second pass then runs
                    // as Extract without calling SetExtractParameters.
                    if (oper.EventsCount == -1)
                    {
                        oper.Action = ExtractEventsWorker.ExtractEventsAction.Extract;
                    }
                    else
                    {
                        DialogExtractEvents dialog = new DialogExtractEvents(oper.EventsCount, oper.OldestEventDate,
                            oper.LatestEventDate, filterEventsByNymber, extractEventsStartingWithLatest);

                        DialogResult result = dialog.ShowDialog();
                        // Stored before the result is checked, so the choices are remembered even
                        // when the user cancels.
                        filterEventsByNymber = dialog.FilterByNumber;
                        extractEventsStartingWithLatest = dialog.StartWithLatest;

                        if (result != DialogResult.OK)
                        {
                            return;
                        }

                        oper.Action = ExtractEventsWorker.ExtractEventsAction.Extract;

                        // By count, the worker gets the record count and the direction, and both
                        // dates are DateTime.Now. By date, the count is 0 and the range is widened
                        // to whole seconds. From 10:15:30.250 becomes 10:15:30.000, and To
                        // 10:20:05.700 becomes 10:20:05.999, so the whole last second is included.
                        if (dialog.FilterByNumber)
                        {
                            oper.SetExtractParameters(dialog.NumberOfRecords, dialog.StartWithLatest, DateTime.Now, DateTime.Now);
                        }
                        else
                        {
                            oper.SetExtractParameters(0, false, ResetMilliseconds(dialog.DateFrom), ResetMilliseconds(dialog.DateTo).AddMilliseconds(999));
                        }
                    }

                    ProgressDialog pDialog = ProgressDialog.Create(LanguageResources.GetString("Extract"), LanguageResources.GetString("ExtractingEventsFromDevice"),
                       oper, !Studio.Settings.Properties.Settings.Default.DisplayConfirmationOfSuccessfulFileOp);
                    pDialog.Start();
                    pDialog.Dispose();

                    // Each result file that exists on disk is inserted under the folder only when
                    // the second pass succeeded and was not cancelled. Otherwise it is deleted, so
                    // a partial run leaves no files behind.
                    if (oper.ResultElements != null)
                    {
                        foreach (IElement element in oper.ResultElements)
                        {
                            DataFile file = element as DataFile;
                            string tmpFilePath = FileSystemAdapter.GetPath(file);

                            if (File.Exists(tmpFilePath))
                            {
                                if (oper.Succeeded && !oper.Canceled)
                                {
                                    DataFacade.MainContainer.Insert(file, folderProxy.Data);
                                }
                                else
                                {
                                    File.Delete(tmpFilePath);
                                }
                            }
                        }
                    }
                }
            }
            finally
            {
                if (connectionProxy != null)
                {
                    connectionProxy.Close();
                }
            }
        }

        /// <summary>
        /// Subtracts the leftover ticks within the current second, one second being 10,000,000
        /// ticks. A leftover of 2,500,000 ticks removes 250 ms. AddTicks keeps the DateTime's Kind.
        /// </summary>
        private DateTime ResetMilliseconds(DateTime dateTime)
        {
            return dateTime.AddTicks(-(dateTime.Ticks % TimeSpan.FromSeconds(1).Ticks));
        }

        /// <summary>
        /// Sets the mode on the selected device, or on its nearest DataDevice ancestor. Nothing is
        /// saved or refreshed here.
        /// </summary>
        [CommandHandlerAttribute("CALVITECPx40SwitchToEdition1")]
        public void OnCALVITECPx40SwitchToEdition1(object sender, EventArgs e)
        {
            DataDevice device = FindSelectedDevice();

            if (device == null)
            {
                return;
            }

            device.IEC61850EditionMode = (int)FileTransferMode.SpecificFileTransfer;
        }

        /// <summary>
        /// The Edition 2 counterpart. It writes CIDEdition2FileTransfer where the handler above
        /// writes SpecificFileTransfer.
        /// </summary>
        [CommandHandlerAttribute("CALVITECPx40SwitchToEdition2")]
        public void OnCALVITECPx40SwitchToEdition2(object sender, EventArgs e)
        {
            DataDevice device = FindSelectedDevice();

            if (device == null)
            {
                return;
            }

            device.IEC61850EditionMode = (int)FileTransferMode.CIDEdition2FileTransfer;
        }

        /// <summary>
        /// Claims ExtractAll for DNP folders by folder type alone, with no protocol test. It adds
        /// one ExtractDNPWorker for the folder's next file name and sets Processed so the other
        /// handlers skip the event.
        /// </summary>
        [CommandHandlerAttribute("FileFolderOperation")]
        public void OnFileFolderOperationExtractDNP3(object sender, EventArgs e)
        {
            CommandEventArgs commendArgs = e as CommandEventArgs;

            if (commendArgs == null)
            {
                return;
            }

            FolderOperationEventArgs folderOperArgs = commendArgs.EventArguments as FolderOperationEventArgs;

            if (folderOperArgs == null)
            {
                return;
            }

            if (folderOperArgs.Operation != FileFolderOperationEnum.ExtractAll
                || folderOperArgs.Processed
                || folderOperArgs.Reporter == null
                || folderOperArgs.Folder == null
                || folderOperArgs.Folder.TypedData == null
                || folderOperArgs.Folder.TypedData.FolderTypeId != (int)FileFolderEnum.DNP)
            {
                return;
            }

            folderOperArgs.AddWorker(new ExtractDNPWorker(folderOperArgs.Folder.GetNextFileName(), DataFacade, FilesManager, folderOperArgs.Folder));
            folderOperArgs.Processed = true;
        }

        /// <summary>
        /// Claims ExtractAll for PSL folders. It adds one ExtractPSLWorker per group flag set in
        /// Params, each with CRC type NONE, and all workers share one connection proxy and one base
        /// file name. If no flag is set, no worker is added, but the event is still marked
        /// Processed.
        /// </summary>
        [CommandHandlerAttribute("FileFolderOperation")]
        public void OnFileFolderOperationExtractPSL(object sender, EventArgs e)
        {
            CommandEventArgs commendArgs = e as CommandEventArgs;

            if (commendArgs == null)
            {
                return;
            }

            FolderOperationEventArgs folderOperArgs = commendArgs.EventArguments as FolderOperationEventArgs;

            if (folderOperArgs == null)
            {
                return;
            }

            if (folderOperArgs.Operation != FileFolderOperationEnum.ExtractAll
                || folderOperArgs.Processed
                || folderOperArgs.Reporter == null
                || folderOperArgs.Folder == null
                || folderOperArgs.Folder.TypedData == null
                || folderOperArgs.Folder.TypedData.FolderTypeId != (int)FileFolderEnum.PSL)
            {
                return;
            }

            // Check params
            var g1 = false;
            var g2 = false;
            var g3 = false;
            var g4 = false;

            if (folderOperArgs.Params != null)
            {
                var pars = folderOperArgs.Params; //of Dictionary<string, object>
                if (pars != null)
                {
                    // A null dictionary value counts as false through the ?? operator. Otherwise
                    // the stored object must be a bool for the cast.
                    g1 = (bool)(pars["Group1"] ?? false);
                    g2 = (bool)(pars["Group2"] ?? false);
                    g3 = (bool)(pars["Group3"] ?? false);
                    g4 = (bool)(pars["Group4"] ?? false);

                }

            }

            // Resolved once for all groups. This may show the missing-connection error box, and a
            // null result is passed to the workers as is.
            IConnectionProxy connectionProxy = FindDefaultConnection(folderOperArgs.Folder);

            // Prepare the file names for the different 2B/2C/2D groups
            var nextFileNameWoExt = GetNextPSLFileNameWithoutExtension(folderOperArgs.Folder);
            var ext = Path.GetExtension(folderOperArgs.Folder.GetNextFileName());

            // Create the background worker for each group
            if (g1)
            {
                folderOperArgs.AddWorker(new ExtractPSLWorker(CreateFileNameForGroup(nextFileNameWoExt, ext, (int)PSLGroupType.G1), DataFacade, folderOperArgs.Folder, connectionProxy, (int)PSLGroupType.G1, (int)ExtractPSLWorker.CRCTypes.NONE));
            }
            if (g2)
            {
                folderOperArgs.AddWorker(new ExtractPSLWorker(CreateFileNameForGroup(nextFileNameWoExt, ext, (int)PSLGroupType.G2), DataFacade, folderOperArgs.Folder, connectionProxy, (int)PSLGroupType.G2, (int)ExtractPSLWorker.CRCTypes.NONE));
            }
            if (g3)
            {
                folderOperArgs.AddWorker(new ExtractPSLWorker(CreateFileNameForGroup(nextFileNameWoExt, ext, (int)PSLGroupType.G3), DataFacade, folderOperArgs.Folder, connectionProxy, (int)PSLGroupType.G3, (int)ExtractPSLWorker.CRCTypes.NONE));
            }
            if (g4)
            {
                folderOperArgs.AddWorker(new ExtractPSLWorker(CreateFileNameForGroup(nextFileNameWoExt, ext, (int)PSLGroupType.G4), DataFacade, folderOperArgs.Folder, connectionProxy, (int)PSLGroupType.G4, (int)ExtractPSLWorker.CRCTypes.NONE));
            }

            folderOperArgs.Processed = true;
        }

        /// <summary>
        /// The word between '_' and the number comes from LanguageResources, so the file names
        /// depend on the interface language.
        /// </summary>
        private string CreateFileNameForGroup(string fileNameWithoutExt, string ext, int groupNo)
        {
            return String.Format("{0}_{1}{2}{3}", fileNameWithoutExt, LanguageResources.GetString("Group"), groupNo.ToString(), ext);
        }

        /// <summary>
        /// Parses the stem of the folder's next file name as an integer, so a non-numeric stem
        /// throws FormatException. It pads the number to at least three digits and increments it
        /// until none of the four group files exists. It returns the folder path joined with that
        /// number and no extension.
        /// </summary>
        private string GetNextPSLFileNameWithoutExtension(IFileFolderProxy folder)
        {
            string nextFileName = folder.GetNextFileName();
            var path = folder.Path;
            string name = Path.GetFileNameWithoutExtension(nextFileName); //ie. "11"
            string ext = Path.GetExtension(nextFileName);
            int baseNumber = int.Parse(name);
            string numberFormat = baseNumber.ToString("D3"); //Three-digit format, ie "011"
            var pslG1File = Path.Combine(path, CreateFileNameForGroup(numberFormat, ext, (int)PSLGroupType.G1));
            var pslG2File = Path.Combine(path, CreateFileNameForGroup(numberFormat, ext, (int)PSLGroupType.G2));
            var pslG3File = Path.Combine(path, CreateFileNameForGroup(numberFormat, ext, (int)PSLGroupType.G3));
            var pslG4File = Path.Combine(path, CreateFileNameForGroup(numberFormat, ext, (int)PSLGroupType.G4));
            // If any one group file exists, the number moves on, so all four groups always share a
            // free number. With "011_…" taken, 012 is tried next. "D3" is only a minimum width, so
            // 1000 formats as "1000".
            while (File.Exists(pslG1File) || File.Exists(pslG2File) || File.Exists(pslG3File) || File.Exists(pslG4File))
            {
                baseNumber++;
                numberFormat = baseNumber.ToString("D3");
                pslG1File = Path.Combine(path, CreateFileNameForGroup(numberFormat, ext, (int)PSLGroupType.G1));
                pslG2File = Path.Combine(path, CreateFileNameForGroup(numberFormat, ext, (int)PSLGroupType.G2));
                pslG3File = Path.Combine(path, CreateFileNameForGroup(numberFormat, ext, (int)PSLGroupType.G3));
                pslG4File = Path.Combine(path, CreateFileNameForGroup(numberFormat, ext, (int)PSLGroupType.G4));
            }
            return Path.Combine(path, numberFormat);
        }


        /// <summary>
        /// Requires the folder's direct parent to be a port. A port with no default connection
        /// shows an error box, the only case that tells the user. A connection without a proxy, or
        /// a proxy that is not an IConnectionProxy, gives null silently.
        /// </summary>
        private IConnectionProxy FindDefaultConnection(IFileFolderProxy folderProxy)
        {
            if (folderProxy == null)
            {
                return null;
            }

            DataDevicePort port = folderProxy.Data.Parent as DataDevicePort;

            if (port == null)
            {
                return null;
            }

            DataConnection conn = port.DefaultConnection;

            if (conn == null)
            {
                StudioMessageBox.Show(ServicesManager.Get<IApplicationController>().GetActiveForm(), LanguageResources.GetString("PleaseDefineConnection"),
                    LanguageResources.GetString("Error"), MessageBoxButtons.OK, MessageBoxIcon.Error);
                return null;
            }

            if (!DataFacade.Proxies.Contains(conn))
            {
                return null;
            }

            return DataFacade.Proxies[conn] as IConnectionProxy;
        }

        /// <summary>
        /// Returns the selected device itself, or the nearest DataDevice above the selection. It
        /// returns null when nothing is selected.
        /// </summary>
        private DataDevice FindSelectedDevice()
        {
            IElementProxy selectedElement = DataFacade.SelectedElement;

            if (selectedElement == null)
            {
                return null;
            }

            DataDevice device = selectedElement.Data as DataDevice;

            if (device != null)
            {
                return device;
            }

            device = selectedElement.Data.GetFirstParentByType<DataDevice>();

            return device;
        }

        /// <summary>
        /// Converts a Courier file inside a DNP folder. Unlike the settings conversion, the target
        /// device's protocol, name and description come from the wizard, and the driver manager for
        /// that protocol goes to the worker. The proposed name always ends in ".dnp". A cancelled
        /// conversion deletes the output and its related files.
        /// </summary>
        [CommandHandlerAttribute("ConvertDnpFile")]
        public void OnConvertDnpFile(object sender, EventArgs e)
        {
            IFileProxy sourceFileProxy = DataFacade.SelectedElement as IFileProxy;

            if (sourceFileProxy == null)
            {
                return;
            }

            if (sourceFileProxy.TypedData.ProtocolType != (int)ProtocolTypeEnum.Courier)
            {
                return;
            }

            DataFileFolder parentFolder = sourceFileProxy.Data.Parent as DataFileFolder;

            if (parentFolder == null || parentFolder.FolderTypeId != (int)FileFolderEnum.DNP)
            {
                return;
            }

            var device = parentFolder.GetFirstParentByType<DataDevice>();

            if (device == null)
            {
                return;
            }


            OpenDefaultSettingsWizard wizard = new OpenDefaultSettingsWizard(null, WizardModeEnum.CONVERT_PASCAL_DNP, device.Type, string.Empty);

            DialogResult result = wizard.ShowDialog(ServicesManager.Get<IApplicationController>().GetActiveForm());
            if (result == DialogResult.OK)
            {
                // May be null, and it is passed to the worker as is.
                IDriverManager driverManager = DataFacade.Drivers.GetManager(wizard.DeviceProtocolType);
                String dataModelFilename = string.Empty;
                if (driverManager != null && !String.IsNullOrEmpty(wizard.DeviceType) && !String.IsNullOrEmpty(wizard.DeviceModel))
                {
                    dataModelFilename = driverManager.GetExpectedDataModelFilename(wizard.DeviceType + " - " + wizard.DeviceModel);
                }

                DataDevice destDevice = new DataDevice(
                    -1L, wizard.DeviceProtocolType, wizard.DeviceName,
                    wizard.DeviceDescription, wizard.DeviceType, wizard.DeviceModel, wizard.DeviceModelId,
                    wizard.DeviceIssue, wizard.DeviceLanguage, wizard.DeviceDataModel, string.Empty, string.Empty,
                    string.Empty, string.Empty, string.Empty, string.Empty, dataModelFilename, (int)VISIBILITY.VISIBILITY_FULL,
                    false, string.Empty, string.Empty, string.Empty, string.Empty, null);

                string ext = ".dnp";
                StringBuilder proposedFileName =
                    new StringBuilder(string.Format("{0}{1}", wizard.DeviceModel, ext));

                foreach (char invalidFileNameChar in Path.GetInvalidFileNameChars())
                {
                    proposedFileName.Replace(invalidFileNameChar, '_');
                }

                using (SaveFileDialog dlg = new SaveFileDialog())
                {
                    dlg.Filter =
                        String.Format("{0} (*{1})|*{2}",
                                      LanguageResources.GetString("DNP3Files"),
                                      ext, ext);
                    dlg.FilterIndex = 0;
                    dlg.RestoreDirectory = true;
                    dlg.CheckPathExists = true;
                    dlg.FileName = proposedFileName.ToString();
                    dlg.AddExtension = true;

                    if (dlg.ShowDialog() == DialogResult.OK)
                    {
                        ConvertCourierDNP3FileWorker convertOper = new ConvertCourierDNP3FileWorker(
                            sourceFileProxy.Path, dlg.FileName,
                            destDevice, driverManager);

                        ProgressDialog dlgConvert = ProgressDialog.Create(LanguageResources.GetString("ConvertingFile"),
                            string.Format("{0}...", LanguageResources.GetString("ConvertingFile")),
                            BackgroundChoiceButtons.Nothing, convertOper, false);
                        dlgConvert.Start();
                        dlgConvert.Dispose();

                        // Cleanup runs only on cancel and uses the target device's protocol to
                        // find related files. Other failures leave whatever was written.
                        if (convertOper.Canceled)
                        {
                            CleanupFileAndRelatedFiles(dlg.FileName, destDevice.ProtocolType);
                        }

                        convertOper.Dispose();
                    }
                }
            }

            wizard.Dispose();
        }

        /// <summary>
        /// Deletes the related files that FilesManager reports for the path and protocol, then the
        /// file itself. Each delete has its own try block, so one failure does not stop the rest,
        /// and errors are ignored.
        /// </summary>
        private void CleanupFileAndRelatedFiles(string filePath, int protocolType)
        {
            List<string> existRelatedFiles = FilesManager.GetExistRelatedFiles(filePath, protocolType, true);

            foreach (string relatedFilePath in existRelatedFiles)
            {
                try
                {
                    File.Delete(relatedFilePath);
                }
                catch (Exception) { }
            }

            try
            {
                File.Delete(filePath);
            }
            catch (Exception) { }
        }
    }
}
