/*
 * Runs data-model export, import and update through a progress dialog, and lets the user pick the
 * archive files. Each public operation builds the matching DmmsOperation subclass and passes it to
 * RunByProgessDialog. That method wraps the operation in a DataModelsServiceWorker and hands the
 * worker to a ProgressDialog. Once Start returns, the caller reads the operation's status through
 * IsSucceded. If the worker raises WaitForCredentials, the handler shows an authorization dialog
 * and writes the login back onto the worker. GetExportPath and GetImportPath return the chosen
 * file path, or null when the user cancels.
 */
using Melrovex;
using Melrovex.Globalization;
using Melrovex.V12010163;
using Studio.Data.Facade;
using Studio.Data.Library;
using Studio.Data.Model.Configuration;
using Studio.Infrastructure;
using Studio.Settings.Properties;
using Studio.View.Controls.Dialog;
using Studio.View.Module.Systems.Dialogs;
using Studio.View.Module.Systems.Managers.Utils;
using Studio.View.Module.Systems.Workers;
using System.Windows.Forms;

namespace Studio.View.Module.Systems.Managers
{
    /// <summary>
    /// Data models services manager.
    /// </summary>
    public class DataModelsServiceManager
    {
        /// <summary>
        /// Created once per manager and handed out by GetRules; nothing in this class calls its
        /// Check.
        /// </summary>
        private DmmsRules dmmsRules;

        public DataModelsServiceManager()
        {
            this.dmmsRules = new DmmsRules();
        }

        /// <summary>
        /// Gets a data models services rules.
        /// </summary>
        /// <returns>Data models services rules object.</returns>
        public DmmsRules GetRules()
        {
            return this.dmmsRules;
        }

        /// <summary>
        /// Runs data models services worker, which showes progress background dialog window.
        /// </summary>
        /// <param name="dmmsOperationIn">
        /// Indexator/importer actual object.
        /// </param>
        /// <param name="operationDescriptionIn">
        /// Description of indexer operation in industrial manner.
        /// </param>
        private void RunByProgessDialog(DmmsOperation dmmsOperationIn, string operationDescriptionIn)
        {
            // Creates a dialog for indexing process progress visualization.
            using (DataModelsServiceWorker dmmsWorker = new DataModelsServiceWorker(dmmsOperationIn))
            {
                // The handler is attached before the dialog is started, so a credentials request
                // raised during the run reaches DmmsWorker_WaitForCredentials.
                dmmsWorker.WaitForCredentials += new System.EventHandler<CredentialsEventArgs>(DmmsWorker_WaitForCredentials);

                // The same resource text is used as the dialog title and, with "..." appended, as
                // its message; for example, a resource "Export" gives the message "Export...". The
                // confirmation setting is passed negated.
                ProgressDialog progress = ProgressDialog.Create(
                    LanguageResources.GetString(operationDescriptionIn),
                    string.Format("{0}...", LanguageResources.GetString(operationDescriptionIn)),
                    BackgroundChoiceButtons.Cancel,
                    dmmsWorker,
                    !Studio.Settings.Properties.Settings.Default.DisplayConfirmationOfSuccessfulFileOp);

                // Start initialization of progress dialog.
                progress.Start(ServicesManager.Get<IApplicationController>().GetActiveForm());
            }
        }

        /// <summary>
        /// Answers the worker's request for a login by setting the worker's Credentials; events
        /// from any other sender type are ignored.
        /// </summary>
        private void DmmsWorker_WaitForCredentials(object sender, CredentialsEventArgs e)
        {
            if (sender is DataModelsServiceWorker)
            {
                DataModelsServiceWorker worker = sender as DataModelsServiceWorker;

                // The server name carried in the event's Credentials is passed to the
                // authorization dialog, which is disposed when the using block ends.
                using (ServiceAuthorizationDialog authDialog = new ServiceAuthorizationDialog(e.Credentials.ServerName))
                {
                    if (DialogResult.OK == authDialog.ShowDialog(ServicesManager.Get<IApplicationController>().GetActiveForm()))
                    {
                        // On OK a new Credentials holding only Login and Password is stored, so
                        // its ServerName stays null.
                        worker.Credentials = new Credentials
                        {
                            Login = authDialog.UserName,
                            Password = authDialog.Password,
                        };
                    }
                    else
                    {
                        // Any result other than OK clears the worker's Credentials to null.
                        worker.Credentials = null;
                    }
                }
            }
        }

        /// <summary>
        /// Exports the data models of the filtered devices to the given path, and returns whether
        /// the operation ended in the succeeded state.
        /// </summary>
        public bool ExportDataModels(DataDevice[] allDevicesIn, string exportFilePathIn)
        {
            DmmsExport export = new DmmsExport(allDevicesIn, exportFilePathIn);

            RunByProgessDialog(export, "ExportDataModels");

            // The outcome is read from the operation's status, not from Run's OperationResult.
            // Only dsSucceded, which is set through SetOperationStatusSuccess, yields true, so a
            // cancelled, aborted or unfinished run returns false.
            return export.IsSucceded();
        }

        public bool ImportDataModels(string importFilePathIn)
        {
            // The import passes no devices, so the operation's device list stays null.
            DmmsImport import = new DmmsImport(importFilePathIn);

            RunByProgessDialog(import, "ImportDataModels");

            return import.IsSucceded();
        }

        public bool UpdateDataModels(DataDevice[] allDevicesIn)
        {
            // The update passes no file path; only the filtered devices reach the service.
            DmmsUpdate updater = new DmmsUpdate(allDevicesIn);

            RunByProgessDialog(updater, "UpdateDataModels");

            return updater.IsSucceded();
        }

        /// <summary>
        /// Get export file path chosen by user.
        /// </summary>
        /// <returns>File path.</returns>
        public string GetExportPath()
        {
            // Stays null when the user cancels, so callers must check for null before starting an
            // export.
            string result = null;

            using (SaveFileDialog saveFileDialog = new SaveFileDialog())
            {
                // Given without a dot, because the filter pattern and DefaultExt add their own.
                string extension = "sdma";
                saveFileDialog.Title = LanguageResources.GetString("SaveAs");
                // Builds a single filter entry; for example, a localized name "Archive" gives
                // "Archive (*.sdma)|*.sdma".
                saveFileDialog.Filter = string.Format("{0} (*.{1})|*.{1}", LanguageResources.GetString("DataModelsArchive"), extension);
                saveFileDialog.DefaultExt = extension;
                saveFileDialog.AddExtension = true;
                saveFileDialog.CheckPathExists = true;
                saveFileDialog.ValidateNames = true;
                // With AddExtension, a name typed without an extension gets ".sdma". With
                // OverwritePrompt, choosing an existing file asks for confirmation before the path
                // is returned.
                saveFileDialog.OverwritePrompt = true;

                if (saveFileDialog.ShowDialog(ServicesManager.Get<IApplicationController>().GetActiveForm()) == DialogResult.OK)
                {
                    result = saveFileDialog.FileName;
                }
            }

            return result;
        }

        /// <summary>
        /// Get import file path chosen by user.
        /// </summary>
        /// <returns>File path.</returns>
        public string GetImportPath()
        {
            // Stays null when the user cancels.
            string result = null;

            using (OpenFileDialog openFileDialog = new OpenFileDialog())
            {
                string extensionSingle = "sdma";
                string extensionMultiple = "dma";
                openFileDialog.Title = LanguageResources.GetString("ImportDataModels");
                // Two entries share one localized name, for example "Archive
                // (*.sdma)|*.sdma|Archive (*.dma)|*.dma". The first entry is the one selected when
                // the dialog opens.
                openFileDialog.Filter = string.Format(
                    "{0} (*.{1})|*.{1}|{0} (*.{2})|*.{2}",
                    LanguageResources.GetString("DataModelsArchive"),
                    extensionSingle,
                    extensionMultiple);

                openFileDialog.DefaultExt = extensionSingle;
                openFileDialog.AddExtension = true;
                openFileDialog.CheckPathExists = true;
                openFileDialog.ValidateNames = true;
                // RestoreDirectory puts the process's current directory back after the dialog
                // closes, so picking a file does not change later relative paths.
                openFileDialog.RestoreDirectory = true;

                if (openFileDialog.ShowDialog(ServicesManager.Get<IApplicationController>().GetActiveForm()) == DialogResult.OK)
                {
                    result = openFileDialog.FileName;
                }
            }

            // Returns the full path of the chosen file, or null when the dialog was closed with
            // any result other than OK.
            return result;
        }
    }
}
