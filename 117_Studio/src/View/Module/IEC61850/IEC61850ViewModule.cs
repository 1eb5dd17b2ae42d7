/*
 * A view module whose command handlers cover IEC 61850 SCL work: importing SCL files into
 * documents, exporting the selected file as .cid or .iid, and starting the MCL template conversion
 * and CID verification workers. Each file command takes the selected element from DataFacade and
 * requires an IFileProxy whose protocol is IEC61850 or IEC103. It then runs its worker inside a
 * ProgressDialog whose last argument is the negation of the DisplayConfirmationOfSuccessfulFileOp
 * setting. Import instead shows an open dialog, passes each chosen file through SclMngTransformer,
 * and shows it as a DocumentImportSCL in the dock panel, or activates a document already
 * registered for that file. Install and uninstall do nothing.
 */
using System;
using System.Diagnostics;
using System.Globalization;
using System.IO;
using System.Windows.Forms;

using Melrovex.Globalization;

using CommonsLib.SclMngWrapper;

using Studio.Data.Driver;
using Studio.Data.Facade.Workers;
using Studio.Data.Library;
using Studio.Data.Library.Device;
using Studio.Data.Library.File;
using Studio.Data.Model;
using Studio.Data.Model.Configuration;
using Studio.Infrastructure;
using Studio.View.Controls;
using Studio.View.Controls.Dialog;
using Studio.View.Library.Module;
using Studio.Data.Driver.Iec61850;
using Studio.Data.Facade.Workers;

using WinFormsUI.Docking;
using Studio.MsgBox;

namespace Studio.View.Module.IEC61850
{
    public class IEC61850ViewModule : AbstractViewModule
    {
        public override string Name
        {
            // A fixed identifier for the module.
            get { return "IEC61850ViewModule"; }
        }

        [CommandHandler("OnSCLImport")]
        public void OnImportSCL(object sender, EventArgs args)
        {
            using (var openFileDialog = new OpenFileDialog())
            {
                openFileDialog.InitialDirectory = Settings.Properties.Settings.Default.ImportSclFileCommonFolder;

                // Four filter entries; FilterIndex is 1-based in WinForms, so index 1 selects the
                // SCD filter.
                openFileDialog.Filter = String.Format("{0} (*.scd)|*.scd|" +
                                                      "{1} (*.cid)|*.cid|" +
                                                      "{2} (*.iid)|*.iid|" +
                                                      "{3} (*.*)|*.*"
                                                      , LanguageResources.GetString("SubstationConfigurationFiles")
                                                      , LanguageResources.GetString("ConfiguredIEDDescriptionFiles")
                                                      , LanguageResources.GetString("IndividualIEDDescriptionFiles")
                                                      , LanguageResources.GetString("AllFiles"));
                openFileDialog.FilterIndex = 1;
                openFileDialog.RestoreDirectory = true;

                // Multiselect is left at its default of false, so FileNames holds only the chosen
                // file and the loop runs once.
                if (openFileDialog.ShowDialog() == DialogResult.OK)
                {
                    // The start page is left before any document is shown.
                    if (ServicesManager.Get<IApplicationController>().IsStartPageActive)
                        ServicesManager.Get<IApplicationController>().SwapMainForm();

                    Settings.Properties.Settings.Default.ImportSclFileCommonFolder = Path.GetDirectoryName(openFileDialog.FileName);

                    foreach (var filePath in openFileDialog.FileNames)
                    {
                        // A path-only proxy serves as the key for finding a document already open
                        // for this file.
                        var fileProxy = new DummyFileProxy(filePath);
                        var filesDictionary = FilesManager.OpenFiles;
                        var openDocument = filesDictionary.Get(fileProxy) as DockContent;

                        if (openDocument != null)
                        {
                            openDocument.Activate();
                        }
                        else
                        {
                            var ipCompFilePath = string.Empty;
                            DocumentImportSCL docSCL;
                            bool isSCLimported = false;
                            try
                            {
                                // Returns whether the file was transformed, and fills
                                // ipCompFilePath by reference with the internal file's path.
                                isSCLimported = SclMngTransformer.ToInternal(filePath, ref ipCompFilePath);
                            }
                            catch (SclMngTransfromerException)
                            {
                                StudioMessageBox.Show(string.Format("{0}.", LanguageResources.GetString("SclFileTransformationFailed")),
                                                      LanguageResources.GetString("ImportSCL"),
                                                      MessageBoxButtons.OK,
                                                      MessageBoxIcon.Error,
                                                      MessageBoxDefaultButton.Button1);
                                // break leaves the foreach, so no document is created for this
                                // file or any later one.
                                break;
                            }
                            catch (Exception ex)
                            {
                                // The full exception goes to the trace output, while the user sees
                                // only a generic message.
                                Trace.WriteLine(string.Format("SclMngTransformer.ToInternal() failed. Exception occured: {0}", ex.ToString()));
                                StudioMessageBox.Show(string.Format("{0}.", LanguageResources.GetString("PreparingFileToSclTransformationFailed")),
                                LanguageResources.GetString("ImportSCL"),
                                MessageBoxButtons.OK,
                                MessageBoxIcon.Error,
                                MessageBoxDefaultButton.Button1);
                                break;
                            }
                            // A transformed file opens from the internal path while keeping the
                            // original path, and an untransformed one opens straight from the
                            // original path.
                            if (isSCLimported)
                            {
                                docSCL = new DocumentImportSCL(ipCompFilePath, filePath, true);
                            }
                            else
                            {
                                docSCL = new DocumentImportSCL(filePath);
                            }
                            // Registering under the original path lets a later import of the same
                            // file activate this document instead of opening a second one.
                            filesDictionary.AddDummy(filePath, docSCL);
                            docSCL.SetTitle(fileProxy.Name);
                            docSCL.Show(ExtenstionSites[KnownExtensionSites.DockPanel] as DockPanel);
                            // Data is loaded after the document is docked.
                            docSCL.LoadData();
                        }
                    }
                }
            }
        }

        [CommandHandler(CommandDefinitions.ExportSclFile)]
        public void OnExportScl(object sender, EventArgs args)
        {
            var fileProxy = DataFacade.SelectedElement as IFileProxy;

            if (fileProxy == null)
            {
                return;
            }

            // Other protocols are ignored without a message.
            if (fileProxy.TypedData.ProtocolType != (int)ProtocolTypeEnum.IEC61850 && fileProxy.TypedData.ProtocolType != (int)ProtocolTypeEnum.IEC103)
            {
                return;
            }

            var path = fileProxy.Path;
            var fileName = fileProxy.Name;

            // With ExportShortFileNames on, the suggested name comes from
            // FileUtilities.GetLongNameForFile instead of the proxy's name.
            if (Settings.Properties.Settings.Default.ExportShortFileNames)
            {
                fileName = FileUtilities.GetLongNameForFile(fileProxy);
            }

            using (var saveFileDialog = new SaveFileDialog())
            {
                saveFileDialog.InitialDirectory = Path.GetDirectoryName(path);
                // Example: a file named "bay1.icd" is offered as "bay1.cid", formatted with the
                // invariant culture.
                saveFileDialog.FileName = string.Format(CultureInfo.InvariantCulture, "{0}.cid", Path.GetFileNameWithoutExtension(fileName));
                saveFileDialog.Filter = String.Format("{0} (*.cid)|*.cid|" +
                                                      "{1} (*.iid)|*.iid|" +
                                                      "{2} (*.*)|*.*"
                                                      , LanguageResources.GetString("ConfiguredIEDDescriptionFiles")
                                                      , LanguageResources.GetString("IndividualIEDDescriptionFiles")
                                                      , LanguageResources.GetString("AllFiles"));
                saveFileDialog.FilterIndex = 1;
				saveFileDialog.RestoreDirectory = true;
                saveFileDialog.DefaultExt = "cid";
                saveFileDialog.AddExtension = true;
                // Together with AddExtension and DefaultExt, a name typed without an extension
                // gets ".cid", and an existing file needs confirmation.
                saveFileDialog.OverwritePrompt = true;

                // The active form owns the dialog, so the dialog stays in front of it.
                if (saveFileDialog.ShowDialog(ServicesManager.Get<IApplicationController>().GetActiveForm()) == DialogResult.OK)
                {
                    var filePath = saveFileDialog.FileName;

                    using (var worker = new Iec61850ExportSclFileWorker(DataFacade, fileProxy, filePath))
                    {
                        var dialog = ProgressDialog.Create(LanguageResources.GetString("ExportSclFile"),
                            LanguageResources.GetString("ExportSclFile"),
                             worker,
                             !Settings.Properties.Settings.Default.DisplayConfirmationOfSuccessfulFileOp);

                        dialog.Start();
                        // The dialog is disposed right after Start returns, inside the worker's
                        // using block, so both are released before the handler ends.
                        dialog.Dispose();
                    }
                }
            }
        }

        /// <summary>
        /// Same flow as OnExportScl, but only .iid and all-files filters are offered and a
        /// different worker does the export.
        /// </summary>
        [CommandHandler(CommandDefinitions.ExportSclEd2File)]
        public void OnExportSclEd2(object sender, EventArgs args)
        {
            var fileProxy = DataFacade.SelectedElement as IFileProxy;

            if (fileProxy == null)
            {
                return;
            }

            if (fileProxy.TypedData.ProtocolType != (int)ProtocolTypeEnum.IEC61850 && fileProxy.TypedData.ProtocolType != (int)ProtocolTypeEnum.IEC103)
            {
                return;
            }

            var path = fileProxy.Path;
            var fileName = fileProxy.Name;

            if (Settings.Properties.Settings.Default.ExportShortFileNames)
            {
                fileName = FileUtilities.GetLongNameForFile(fileProxy);
            }

            using (var saveFileDialog = new SaveFileDialog())
            {
                saveFileDialog.InitialDirectory = Path.GetDirectoryName(path);
                // Example: "bay1.icd" is offered as "bay1.iid".
                saveFileDialog.FileName = string.Format(CultureInfo.InvariantCulture, "{0}.iid", Path.GetFileNameWithoutExtension(fileName));
                saveFileDialog.Filter = String.Format("{0} (*.iid)|*.iid|" +
                                                      "{1} (*.*)|*.*"
                                                      , LanguageResources.GetString("IndividualIEDDescriptionFiles")
                                                      , LanguageResources.GetString("AllFiles"));
                saveFileDialog.FilterIndex = 1;
                saveFileDialog.RestoreDirectory = true;
                saveFileDialog.DefaultExt = "iid";
                saveFileDialog.AddExtension = true;
                saveFileDialog.OverwritePrompt = true;

                if (saveFileDialog.ShowDialog(ServicesManager.Get<IApplicationController>().GetActiveForm()) == DialogResult.OK)
                {
                    var filePath = saveFileDialog.FileName;

                    using (var worker = new Iec61850ExportSclEd2FileWorker(DataFacade, fileProxy, filePath))
                    {
                        var dialog = ProgressDialog.Create(LanguageResources.GetString("ExportSclFile"),
                            LanguageResources.GetString("ExportSclFile"),
                             worker,
                             !Settings.Properties.Settings.Default.DisplayConfirmationOfSuccessfulFileOp);

                        dialog.Start();
                        dialog.Dispose();
                    }
                }
            }
        }

        /// <summary>
        /// When device managment was not performed and conversion undertaken
        /// then suitable ICD template is set. "DeviceManagement" should be performed before conversion
        /// to be sure that proper template is set and ICD file can be saved as CID.
        /// </summary>
        [CommandHandler("VerifyIcdTemplate")]
        public void OnVerifyIcdTemplate(object sender, EventArgs args)
        {
            var fileProxy = DataFacade.SelectedElement as IFileProxy;

            if (fileProxy == null)
            {
                return;
            }

            if (fileProxy.TypedData.ProtocolType != (int)ProtocolTypeEnum.IEC61850 && fileProxy.TypedData.ProtocolType != (int)ProtocolTypeEnum.IEC103)
            {
                return;
            }

            // The worker asks the user itself before converting, and may replace the selected file
            // on disk.
            using (var worker = new Iec61850VerifyTemplateWorker(DataFacade, fileProxy))
            {
                var dialog = ProgressDialog.Create(LanguageResources.GetString("ConvertMCLFile"),
                    LanguageResources.GetString("ConvertMCLFile"),
                    worker,
                    !Settings.Properties.Settings.Default.DisplayConfirmationOfSuccessfulFileOp);

                dialog.Start();
                dialog.Dispose();
            }
        }

        [CommandHandler("VerifyCid")]
        public void OnVerifyCid(object sender, EventArgs args)
        {
            var fileProxy = DataFacade.SelectedElement as IFileProxy;

            if (fileProxy == null)
            {
                return;
            }

            if (fileProxy.TypedData.ProtocolType != (int)ProtocolTypeEnum.IEC61850 && fileProxy.TypedData.ProtocolType != (int)ProtocolTypeEnum.IEC103)
            {
                return;
            }

            // On success the worker marks the proxy validated and supported when it completes.
            using (var worker = new Iec61850VerifyCidWorker(DataFacade, fileProxy))
            {
                var dialog = ProgressDialog.Create(LanguageResources.GetString("Verify"),
                    LanguageResources.GetString("Verify"),
                    worker,
                    !Settings.Properties.Settings.Default.DisplayConfirmationOfSuccessfulFileOp);

                dialog.Start();
                dialog.Dispose();
            }
        }

        /// <summary>
        /// The module needs no setup or teardown; commands bind through the CommandHandler
        /// attributes.
        /// </summary>
        protected override void OnInstall()
        {
        }

        protected override void OnUninstall()
        {
        }


    }
}
