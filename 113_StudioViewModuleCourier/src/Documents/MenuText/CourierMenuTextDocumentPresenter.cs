using System;
using System.ComponentModel;
using System.IO;
using System.Windows.Forms;
using Studio.Data.Driver.Courier;
using Studio.Data.Driver.File;
using Studio.Data.Library;
using Studio.Data.Model.Configuration;
using Studio.View.Module.Document.MenuTextDocument;
using Studio.View.Module.Document.MenuTextDocument.Model;
using Melrovex.Globalization;
using System.Collections.Generic;

namespace Studio.View.Module.Courier.Documents.MenuText
{
    /// <summary>
    /// Courier menu text document presenter.
    /// </summary>
    public class CourierMenuTextDocumentPresenter : MenuTextDocumentPresenter
    {
        /// <summary>
        /// Work errors enumeration.
        /// </summary>
        private enum WorkError
        {
            /// <summary>
            /// Returned through e.Result by the load worker and mapped to a user message in
            /// CompleteLoadData.
            /// </summary>
            None,
            NullReferenceMenuFile,
            TargetFileNotExist,
            ReadTargetFileFailed,
            FindReferenceFileFailed,
            ReferenceFileNotExist,
            ReadReferenceFileFailed,
            CorruptedReferenceFile
        }

        /// <summary>
        /// Stores the menu text items.
        /// </summary>
        private List<MenuTextDocumentItem> menuTextItems;

        /// <summary>
        /// The device Type.
        /// </summary>
        private string deviceType;

        /// <summary>
        /// The device model.
        /// </summary>
        private string deviceModel;

        /// <summary>
        /// The device model issue.
        /// </summary>
        private string deviceModelIssue;

        /// <summary>
        /// The device language.
        /// </summary>
        private string deviceLanguage;

        /// <summary>
        /// Boolean to detect the number of disposes.
        /// </summary>
        private bool isDisposed;

        /// <summary>
        /// Initializes a new instance of the <see cref="CourierMenuTextDocumentPresenter"/> class.
        /// </summary>
        /// <param name="view">The view.</param>
        public CourierMenuTextDocumentPresenter(IMenuTextDocumentView view)
            : base(view)
        {
            // StoreDeviceInfo fills the device fields with empty strings so they are never null
            // before the first load.
            this.menuTextItems = new List<MenuTextDocumentItem>();
            this.StoreDeviceInfo(string.Empty, string.Empty, string.Empty, string.Empty);
        }

        /// <summary>
        /// Processes the loading of the data.
        /// </summary>
        /// <param name="e">The <see cref="System.ComponentModel.DoWorkEventArgs"/> instance containing the event data.</param>
        protected override void ProcessLoadData(DoWorkEventArgs e)
        {
            // Cleared first so a failed or cancelled load never leaves items from an earlier file.
            this.menuTextItems.Clear();
            // None is set up front; any later early return overwrites it with the specific error.
            e.Result = WorkError.None;

            ACourierMTEFile menuFile = MenuTextFile as ACourierMTEFile;

            // Check menu file.
            if (menuFile == null)
            {
                e.Result = WorkError.NullReferenceMenuFile;
                return;
            }

            // Check if target file exist.
            if (!File.Exists(Path.Combine(menuFile.FilePath, menuFile.FileName)))
            {
                e.Result = WorkError.TargetFileNotExist;
                return;
            }

            // Store information about the device (type/model/issue/language).
            this.StoreDeviceInfo(menuFile.Type, menuFile.Model, menuFile.Issue, menuFile.Language);

            // Read the target file.
            RegisterMenuFileHandlers(menuFile);
            // Handlers are attached only for the read, so file progress reaches this presenter
            // only while the read runs. A nonzero result means the read failed.
            int result = menuFile.Read();
            UnregisterMenuFileHandlers(menuFile);
            if (result != 0)
            {
                e.Result = WorkError.ReadTargetFileFailed;
                return;
            }
            // Cancellation is checked only after the target read finishes, so that read itself is
            // never interrupted from here.
            if (this.CancellationPending)
            {
                CancelMenuFileAction(menuFile);
                e.Cancel = true;
                return;
            }

            // Find the reference file.
            string referenceFile = string.Empty;
            // The reference file path comes from the device info stored from the target file, so
            // the target file must have Type, Model, Issue and Language set. A nonzero return is
            // treated as failure.
            if (ACourierMTEDll.GetDefaultFilePath(deviceType, deviceModel, deviceModelIssue, deviceLanguage, ref referenceFile) != 0)
            {
                e.Result = WorkError.FindReferenceFileFailed;
                return;
            }

            if (!File.Exists(referenceFile))
            {
                e.Result = WorkError.ReferenceFileNotExist;
                return;
            }
            {
                // Read the reference file.
                using (ACourierMTEFile mEFile = new ACourierMTEFile { Type = deviceType, Model = deviceModel, Issue = deviceModelIssue, Language = deviceLanguage, FilePath = Path.GetDirectoryName(referenceFile), FileName = Path.GetFileName(referenceFile) })
                {
                    // Progress restarts at 0 for the reference read and again for building the
                    // list.
                    this.ReportProgress(0);
                    RegisterMenuFileHandlers(mEFile);
                    result = mEFile.Read();
                    UnregisterMenuFileHandlers(mEFile);
                    if (result != 0)
                    {
                        e.Result = WorkError.ReadReferenceFileFailed;
                        return;
                    }
                    // A reference file that reads without error but holds no strings counts as
                    // corrupted.
                    if (mEFile.GetStringsNumber() <= 0)
                    {
                        e.Result = WorkError.CorruptedReferenceFile;
                        return;
                    }

                    this.ReportProgress(0);
                    this.SetProgressMessage(string.Format("{0}...", LanguageResources.GetString("ProcessingData")));

                    // FillMenuItemList returns false only on cancellation, so a false result marks
                    // the work as cancelled rather than failed.
                    bool error = !this.FillMenuItemList(mEFile, menuFile);
                    e.Cancel = error;
                }
            }
        }

        /// <summary>
        /// Stores all device informations.
        /// </summary>
        /// <param name="type">Device type.</param>
        /// <param name="model">Device model.</param>
        /// <param name="issue">Device issue.</param>
        /// <param name="language">Device language.</param>
        private void StoreDeviceInfo(string type, string model, string issue, string language)
        {
            // Kept in fields so the reference file lookup and the reference file's own settings
            // match the target device.
            this.deviceType = type;
            this.deviceModel = model;
            this.deviceModelIssue = issue;
            this.deviceLanguage = language;
        }

        /// <summary>
        /// Filles the menu item list.
        /// </summary>
        /// <param name="referenceFile">The reference file.</param>
        /// <param name="targetFile">The target file.</param>
        /// <returns>Whether the operation has succeed.</returns>
        private bool FillMenuItemList(ACourierMTEFile referenceFile, ACourierMTEFile targetFile)
        {
            // Pairs strings by index up to the shorter count, then adds the rest of the longer
            // file with an empty string on the other side. For 5 reference strings and 3 target
            // strings, items 3 and 4 have an empty target.
            this.menuTextItems.Clear();
            int referenceFileStringNbr = referenceFile.GetStringsNumber();
            int targetFileStringNbr = targetFile.GetStringsNumber();
            int minFileStringNbr = Math.Min(referenceFileStringNbr, targetFileStringNbr);
            int maxFileStringNbr = Math.Max(referenceFileStringNbr, targetFileStringNbr);

            int index = 0;
            string referenceValue;
            string targetValue;
            // The target file's maximum string length limits every item, including rows that exist
            // only in the reference.
            int maxDisplayLength = targetFile.MaxStringLength;
            for (int i = 0; i < minFileStringNbr; i++)
            {
                if (this.CancellationPending)
                {
                    CancelMenuFileAction(referenceFile);
                    CancelMenuFileAction(targetFile);
                    return false;
                }

                // GetString may return null; it is turned into an empty string so items never hold
                // null text.
                referenceValue = SetEmptyIfNull(referenceFile.GetString(i));
                targetValue = SetEmptyIfNull(targetFile.GetString(i));
                this.menuTextItems.Add(new MenuTextDocumentItem(index++, referenceValue, targetValue, maxDisplayLength));

                // Progress is measured against the larger count, so it keeps rising through the
                // trailing loops.
                this.ReportProgress(this.CountProgressPercentage(i, maxFileStringNbr));
            }

            // Add the string differences.
            if (referenceFileStringNbr > targetFileStringNbr)
            {
                // Get reference values.
                targetValue = string.Empty;
                for (int i = targetFileStringNbr; i < referenceFileStringNbr; i++)
                {
                    if (this.CancellationPending)
                    {
                        CancelMenuFileAction(referenceFile);
                        CancelMenuFileAction(targetFile);
                        return false;
                    }

                    referenceValue = SetEmptyIfNull(referenceFile.GetString(i));
                    this.menuTextItems.Add(new MenuTextDocumentItem(index++, referenceValue, targetValue, maxDisplayLength));

                    this.ReportProgress(this.CountProgressPercentage(i, maxFileStringNbr));
                }

            }
            else if (referenceFileStringNbr < targetFileStringNbr)
            {
                // Get target values.
                referenceValue = string.Empty;
                for (int i = referenceFileStringNbr; i < targetFileStringNbr; i++)
                {
                    if (this.CancellationPending)
                    {
                        CancelMenuFileAction(referenceFile);
                        CancelMenuFileAction(targetFile);
                        return false;
                    }

                    targetValue = SetEmptyIfNull(targetFile.GetString(i));
                    this.menuTextItems.Add(new MenuTextDocumentItem(index++, referenceValue, targetValue, maxDisplayLength));

                    this.ReportProgress(this.CountProgressPercentage(i, maxFileStringNbr));
                }
            }

            return true;
        }

        /// <summary>
        /// Counts the progress percentage.
        /// </summary>
        /// <param name="currentValue">The current value.</param>
        /// <param name="maximumValue">The maximum value.</param>
        /// <returns>The progress percentage.</returns>
        private int CountProgressPercentage(int currentValue, int maximumValue)
        {
            // Integer percentage; for 250 of 1000 it gives 25. A maximum of zero would divide by
            // zero, but the callers only reach here when at least one count is above zero.
            return (currentValue * 100) / maximumValue;
        }

        /// <summary>
        /// Sets the empty if null.
        /// </summary>
        /// <param name="value">The value.</param>
        /// <returns>The input value or string.empty if <paramref name="value"/> equals null.</returns>
        private string SetEmptyIfNull(string value)
        {
            if (value == null)
                return string.Empty;

            return value;
        }

        /// <summary>
        /// Completes the loading of data.
        /// </summary>
        /// <param name="e">The <see cref="System.ComponentModel.RunWorkerCompletedEventArgs"/> instance containing the event data.</param>
        protected override void CompleteLoadData(RunWorkerCompletedEventArgs e)
        {
            // A non-WorkError result, such as null after an exception or a cancellation, is
            // reported as a generic read failure.
            if (!(e.Result is WorkError))
            {
                this.EndProgress(LanguageResources.GetString("CannotReadFile"), false);
                return;
            }

            string message = string.Empty;
            bool success = false;
            switch ((WorkError)e.Result)
            {
                case WorkError.None:
                    message = LanguageResources.GetString("OperationSuccess");
                    success = true;
                    // The view is updated only on success; on failure the items cleared at the
                    // start of the load are not shown.
                    this.ViewInstance.UpdateData(menuTextItems);
                    break;
                case WorkError.TargetFileNotExist:
                    message = LanguageResources.GetString("FileDoesNotExist");
                    break;
                case WorkError.ReadTargetFileFailed:
                    message = LanguageResources.GetString("ReadingFileFailed");
                    break;
                // Both lookup failures show one message, meaning no reference data exists for this
                // device.
                case WorkError.FindReferenceFileFailed:
                case WorkError.ReferenceFileNotExist:
                    message = LanguageResources.GetString("UnableToFindMatchingDataModel");
                    break;
                case WorkError.ReadReferenceFileFailed:
                case WorkError.CorruptedReferenceFile:
                    message = LanguageResources.GetString("ErrorWhileReadingReferenceFile");
                    break;
                default:
                    message = LanguageResources.GetString("CannotReadFile");
                    break;
            }
            this.EndProgress(message, success);
        }

        /// <summary>
        /// Processes the save.
        /// </summary>
        /// <param name="e">The <see cref="System.ComponentModel.DoWorkEventArgs"/> instance containing the event data.</param>
        protected override void ProcessSaveData(DoWorkEventArgs e)
        {
            // A cancellation requested before writing aborts the save without touching the file.
            if (this.CancellationPending)
            {
                CancelMenuFileAction(MenuTextFile as ACourierMTEFile);
                e.Cancel = true;
                return;
            }

            RegisterMenuFileHandlers(MenuTextFile as ACourierMTEFile);
            // A result of 0 means success, which is stored as a bool for the completion handler.
            int result = MenuTextFile.Write();
            UnregisterMenuFileHandlers(MenuTextFile as ACourierMTEFile);

            e.Result = (result == 0);
        }

        /// <summary>
        /// Complete operation data save.
        /// </summary>
        /// <param name="e">The <see cref="System.ComponentModel.RunWorkerCompletedEventArgs"/> instance containing the event data.</param>
        protected override void CompleteSaveData(RunWorkerCompletedEventArgs e)
        {
            bool success = (e.Result is bool ? (bool)e.Result : false);
            if (success)
            {
                this.EndProgress(LanguageResources.GetString("OperationSuccess"), true);
                this.ViewInstance.MarkAsModified(false);
            }
            else
                this.EndProgress(LanguageResources.GetString("CannotWriteFile"), false);
        }

        /// <summary>
        /// Processes the saving of data for the specified file name.
        /// </summary>
        /// <param name="e">The <see cref="System.ComponentModel.DoWorkEventArgs"/> instance containing the event data.</param>
        protected override void ProcessSaveDataAs(DoWorkEventArgs e)
        {
            // The argument is a file name only; the new file goes in the same directory as the
            // current one.
            string fileName = e.Argument as string;

            if (string.IsNullOrEmpty(fileName))
                throw new ArgumentException("File name cannot be null nor empty.");

            // The file path and name are changed before saving, so later saves write to the new
            // file even if this save fails.
            string currentPath = Path.GetDirectoryName(this.FileProxy.Path);

            // Store file name.
            this.MenuTextFile.FileName = fileName;
            this.MenuTextFile.FilePath = currentPath;

            this.ProcessSaveData(e);
        }

        /// <summary>
        /// Completes the operation data save.
        /// </summary>
        /// <param name="e">The <see cref="System.ComponentModel.RunWorkerCompletedEventArgs"/> instance containing the event data.</param>
        protected override void CompleteSaveDataAs(RunWorkerCompletedEventArgs e)
        {
            bool success = (e.Result is bool ? (bool)e.Result : false);
            if (success)
            {
                // Display completion message.
                this.EndProgress(LanguageResources.GetString("OperationSuccess"), true);

                // The data model and open-file list are switched to the new file before the
                // document is marked unmodified and its title refreshed.
                this.ChangeOpenedFile();
                this.ViewInstance.MarkAsModified(false);
                this.ViewInstance.RefreshTitle();
            }
            else
                this.EndProgress(LanguageResources.GetString("CannotWriteFile"), false);
        }

        /// <summary>
        /// Changes the opened file.
        /// </summary>
        /// <returns><b>true</b> if file name changed successfully, otherwise <b>false</b>.</returns>
        private bool ChangeOpenedFile()
        {
            // Clone the current proxy.
            DataFile newDataFile = this.FileProxy.Data.Clone() as DataFile;

            // If the operation has failed, exit.
            if (newDataFile == null)
                return false;

            // Change name.
            newDataFile.Name = this.MenuTextFile.FileName;
            // The clone keeps the original file's parent and gets the new name and the user's
            // description.
            newDataFile.Description = this.UserFileDescription;

            // Insert the new file.
            this.DataFacade.MainContainer.Insert(newDataFile, this.FileProxy.Data.Parent);

            // The open-file entry is replaced only when the old proxy is still known to the data
            // facade.
            if (this.DataFacade.Proxies.Contains(this.FileProxy))
            {
                // Replace old file with the new one.
                this.FilesManager.OpenFiles.Remove(this.FileProxy);
                // The proxy lookup may give null; the null is still registered in the open files,
                // and selection is skipped.
                this.FileProxy = this.DataFacade.Proxies[newDataFile] as IFileProxy;
                this.FilesManager.OpenFiles.Add(this.FileProxy, this.ViewInstance as Form);
                if (this.FileProxy != null)
                    this.DataFacade.SelectedElement = this.FileProxy;
            }

            return true;
        }

        /// <summary>
        /// Sets the label.
        /// </summary>
        /// <param name="item">The item.</param>
        public override void SetLabel(MenuTextDocumentItem item)
        {
            // Edits go straight into the loaded file, so a later Save writes them.
            ACourierMTEFile menuFile = MenuTextFile as ACourierMTEFile;
            if (menuFile == null)
                return;

            // Rows that exist only in the reference file have no target string, so edits to them
            // are ignored and never reach the base.
            if (item.Index >= menuFile.GetStringsNumber())
                return;

            menuFile.SetString(item.Index, item.Value);

            base.SetLabel(item);
        }

        /// <summary>
        /// Registers event raising of the <see cref="ACourierMTEFile"/>.
        /// </summary>
        /// <param name="file">The menu file</param>
        private void RegisterMenuFileHandlers(ACourierMTEFile file)
        {
            // Each register must be matched by one unregister; otherwise the handler stays
            // attached and reports progress twice.
            if (file != null)
                file.ProgressChanged += new EventHandler<AProgressMonitorEventArgs>(OnMenuTextFileProgressChanged);
        }

        /// <summary>
        /// Unregisters event raising of the <see cref="ACourierMTEFile"/>.
        /// </summary>
        /// <param name="file">The menu file</param>
        private void UnregisterMenuFileHandlers(ACourierMTEFile file)
        {
            if (file != null)
                file.ProgressChanged -= new EventHandler<AProgressMonitorEventArgs>(OnMenuTextFileProgressChanged);
        }

        /// <summary>
        /// Called when the <see cref="AFileProgressed.ProgressChanged"/> event has been raised.
        /// </summary>
        /// <param name="sender">Sender of the event.</param>
        /// <param name="e">Event values.</param>
        private void OnMenuTextFileProgressChanged(object sender, AProgressMonitorEventArgs e)
        {
            // Progress from the file is passed on only while the worker runs. ProgressMax must not
            // be zero.
            if (this.IsWorking)
                this.ReportProgress(e.ProgressCurrent * 100 / e.ProgressMax);
        }

        /// <summary>
        /// Cancels the specified menu file action.
        /// </summary>
        /// <param name="file">The <see cref="ACourierMTEFile"/> instance.</param>
        private void CancelMenuFileAction(ACourierMTEFile file)
        {
            if (file != null)
                file.ActionCanceled(this, EventArgs.Empty);
        }

        /// <summary>
        /// Disposes the presenter.
        /// </summary>
        /// <param name="dispose">Whether to dispose the object.</param>
        protected override void Dispose(bool dispose)
        {
            // The guard makes sure the handler is removed only once, while the base Dispose is
            // still called every time.
            if (!isDisposed)
            {
                if (dispose)
                {
                    this.UnregisterMenuFileHandlers(this.MenuTextFile as ACourierMTEFile);
                }
                isDisposed = true;
            }
            base.Dispose(dispose);
        }
    }
}
