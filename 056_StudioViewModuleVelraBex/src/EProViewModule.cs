/*
 * Registers the VelraBex node helpers with the general view module and handles the FileUploadEPro
 * command. At install, the general module is looked up by its full type name in the shared
 * ViewModulesCollection, and eight helpers are appended to its NodeHelpers list. If that module is
 * missing or is not a ViewModule, nothing is added. The upload handler takes the selected file
 * from DataFacade, finds the device port that owns it, and runs an EProSendSettingsWorker inside a
 * progress dialog.
 */
using System;
using Studio.Infrastructure;
using Studio.View.Library.Module;
using Studio.View.Library.Classes;
using Studio.View.Module.General;
using Studio.Data.Library;
using Studio.Data.Facade.Workers.EProWorkers;
using Studio.View.Controls.Dialog;
using Melrovex.Globalization;
using Studio.Settings.Properties;
using Studio.Data.Model.Configuration;
using Studio.Data.Model;
using Studio.Data.Facade;

namespace Studio.View.Module.VelraBex
{
    public class EProViewModule : AbstractViewModule
    {
        public override String Name
        {
            get
            {
                return "EProViewModule";
            }
        }

        protected override void OnInstall()
        {
            InstallNodeHelpers();
            InstallInternalEditors();
        }

        private void InstallNodeHelpers()
        {
            // Contains guards the indexer lookup, and the as-cast gives null when the registered
            // module is of another type; in both cases registration is skipped without any
            // message.
            if (ViewModulesCollection.Instance.Contains("Studio.View.Module.General.ViewModule"))
            {
                ViewModule viewModule = ViewModulesCollection.Instance["Studio.View.Module.General.ViewModule"] as ViewModule;
                if (viewModule != null)
                {
                    viewModule.NodeHelpers.Add(new NodeHelpers.VelraBexDeviceNodeHelper());
                    viewModule.NodeHelpers.Add(new NodeHelpers.VelraBexDevicePortNodeHelper());
                    viewModule.NodeHelpers.Add(new NodeHelpers.VelraBexDRFolderNodeHelper());
                    viewModule.NodeHelpers.Add(new NodeHelpers.VelraBexEventsFolderNodeHelper());
                    viewModule.NodeHelpers.Add(new NodeHelpers.VelraBexIEC61850Ed2FolderNodeHelper());
                    viewModule.NodeHelpers.Add(new NodeHelpers.VelraBexLogicFolderNodeHelper());
                    viewModule.NodeHelpers.Add(new NodeHelpers.VelraBexMimicFolderNodeHelper());
                    viewModule.NodeHelpers.Add(new NodeHelpers.VelraBexSettingsFolderNodeHelper());
                }
            }
        }

        private void InstallInternalEditors()
        {
        }

        protected override void OnUninstall()
        {
        }

        /// <summary>
        /// Bound by name to the FileUploadEPro command; it returns quietly when the selection is
        /// not a file proxy or has no underlying data.
        /// </summary>
        [CommandHandler("FileUploadEPro")]
        public void OnFileUploadEPro(Object sender, EventArgs e)
        {
            IFileProxy proxy = DataFacade.SelectedElement as IFileProxy;
            if (proxy == null)
            {
                return;
            }

            if (proxy.Data == null)
            {
                return;
            }
            DataDevicePort devicePort = proxy.Data.GetFirstParentByType<DataDevicePort>();

            // A file that sits under no device port gets a null connection proxy, which is passed
            // to the worker as is.
            Studio.Data.Library.Device.Connection.IConnectionProxy connectionProxy = devicePort != null ? Toolbox.GetDefaultConnectionProxy(devicePort, DataFacade) : null;

            using (EProSendSettingsWorker sendWorker = new EProSendSettingsWorker(proxy.Path, connectionProxy, FilesManager))
            {
                // The last argument is the negation of the DisplayConfirmationOfSuccessfulFileOp
                // setting, so the dialog receives true when that confirmation is switched off.
                ProgressDialog dlg = ProgressDialog.Create(
                    LanguageResources.GetString("Send"),
                    LanguageResources.GetString("SendingDataToDevice"),
                    sendWorker,
                    !Studio.Settings.Properties.Settings.Default.DisplayConfirmationOfSuccessfulFileOp);
                // The dialog is disposed right after Start returns, and the worker is disposed
                // afterwards when the using block ends.
                dlg.Start();
                dlg.Dispose();
            }
        }
    }
}
