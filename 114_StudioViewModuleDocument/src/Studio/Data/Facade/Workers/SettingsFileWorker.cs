/*
 * Runs settings-file operations as background operations: reading a settings file into a
 * SettingsDocument, sending or extracting a block of setting elements to or from a device over a
 * connection, and saving elements to a printable text file. Each worker does its work in OnDoWork,
 * then reports the outcome in OnRunWorkerCompleted. Cancel handlers pass the cancellation on to
 * the AFileSetting through ActionCanceled. Progress comes from AFileSetting.ProgressChanged events
 * and is turned into a percentage. That percentage goes either to a SetProgress delegate or to
 * ReportProgress. Handlers on the file setting are added before an operation and removed after it,
 * so that repeated runs on the same AFileSetting do not stack them.
 */
using Melrovex.Globalization;
using Studio.Data.Driver.File;
using Studio.Data.Facade;
using Studio.Data.Facade.Connection;
using Studio.Data.Facade.FilesManagement;
using Studio.Data.Library;
using Studio.Data.Library.Device.Connection;
using Studio.Data.Model.Configuration;
using Studio.Logger;
using Studio.Data.Model;
using Studio.Data.Driver;
using System;
using System.ComponentModel;
using System.IO;
using System.Windows.Forms;
using Studio.View.Module.Document.SettingsDocumentWorkers.Enums;
using Studio.View.Module.Document;
using Studio.View.Module.Document.SettingsDocumentWorkers.Validators;

namespace Studio.Data.Facade.Workers
{
    /// <summary>
    /// Bas class for files that will contain settings.
    /// </summary>
    public class SettingsDocumentFileWorker : BackgroundOperation
    {
        /// <summary>
        /// If there is a work in progress, use this delegate for reporting the progress status.
        /// </summary>
        private SetProgress mSetProgressMethod;

        /// <summary>
        /// Performs the actual read and raises the progress events. Derived workers reach it
        /// through FileSetting.
        /// </summary>
        private AFileSetting mFileSetting;

        protected AFileSetting FileSetting { get { return this.mFileSetting; } }

        /// <summary>
        /// Derived workers pass the file setting and an optional progress delegate, which may be
        /// null.
        /// </summary>
        protected SettingsDocumentFileWorker(AFileSetting fileSetting, SetProgress setProgressMethod)
        {
            this.mFileSetting = fileSetting;
            this.mSetProgressMethod = setProgressMethod;
            // Routes this operation's cancellation to OnRunWorkerCanceled, so the file setting is
            // told before the base cancel handling runs.
            this.OperationCanceled += new EventHandler(OnRunWorkerCanceled);
        }

        /// <summary>
        /// Calls must be paired: true before the work and false afterwards. Removing through a new
        /// delegate instance works because delegates compare equal by target and method. Enabling
        /// twice without disabling would report each progress step twice.
        /// </summary>
        protected void BindSettingsFileWithProgress(bool enabled)
        {
            if (enabled)
            {
                mFileSetting.ProgressChanged += new EventHandler<AProgressMonitorEventArgs>(
                    OnFileSettingsProgressChanged);
            }
            else
            {
                mFileSetting.ProgressChanged -= new EventHandler<AProgressMonitorEventArgs>(
                    OnFileSettingsProgressChanged);
            }
        }

        /// <summary>
        /// Always reports against a fixed maximum of 100. It does nothing when no delegate was
        /// supplied.
        /// </summary>
        private void UpdateProgressValue(int APercents)
        {
            if (mSetProgressMethod != null)
            {
                this.mSetProgressMethod.Invoke(APercents, 100);
            }
        }

        /// <summary>
        /// Integer percentage with the multiplication done first to keep precision. For example,
        /// current 37 of max 200 gives 3700 / 200 = 18.
        /// </summary>
        public void OnFileSettingsProgressChanged(object sender,
            AProgressMonitorEventArgs e)
        {
            //Calculate percents
            int percent = (e.ProgressCurrent * 100) / e.ProgressMax;

            //Update Progress bar
            UpdateProgressValue(percent);
        }

        /// <summary>
        /// The file setting is notified first, then the base class finishes its own cancel
        /// handling.
        /// </summary>
        protected virtual void OnRunWorkerCanceled(object sender, EventArgs e)
        {
            mFileSetting.ActionCanceled(this, EventArgs.Empty);
            base.OnRunWorkerCanceled();
        }
    }

    /// <summary>
    /// Worker that loads settings from the selected file.
    /// </summary>
    public class SettingsDocumentReadFromFileWorker : SettingsDocumentFileWorkerWithMessages
    {
        /// <summary>
        /// Current status of the worker.
        /// </summary>
        private WorkerReadError mWorkStatus;

        /// <summary>
        /// Document we work with.
        /// </summary>
        private SettingsDocument mViewInstance;

        /// <summary>
        /// Runs before any read. Check can add flags to the work status through its ref parameter.
        /// </summary>
        private SettingsFileValidator mSettingsFileValidator;

        /// <summary>
        /// Optional callback, invoked only after a successful load to clear the document's modified
        /// state.
        /// </summary>
        private MarkAsNonModified mMarkAsNonModifiedMethod;

        /// <summary>
        /// Standard ctor, creates instance of the worker object.
        /// </summary>
        public SettingsDocumentReadFromFileWorker(AFileSetting fileWrapper, SettingsDocument viewInstance,
            SettingsFileValidator settingsFileValidator, MarkAsNonModified markAsNonModified)
			: base(fileWrapper, viewInstance.SetProgress)
        {
            mViewInstance = viewInstance;

            // Hands this worker's Cancel to the document, so the view can stop the read.
            mViewInstance.SetupCancel(Cancel);

            this.mSettingsFileValidator = settingsFileValidator;

            this.mMarkAsNonModifiedMethod = markAsNonModified;
        }

        /// <summary>
        /// Background worker work logic - handling of all worker data and connections.
        /// </summary>
        /// <param name="e">The argument for background action handled.</param>
        protected override void OnDoWork(DoWorkEventArgs e)
        {
            // Reset on every run because the flags below are OR-ed into it.
            mWorkStatus = WorkerReadError.None;

            // This subscription is removed at the end of OnRunWorkerCompleted.
            this.BindSettingsFileWithProgress(true);

            // Stays -1 when the validator rejects the file or Read throws, so completion treats
            // either case as a failure.
            int error = -1;
            try
            {
                // Read runs only when the validator passes. On rejection, its flags in mWorkStatus
                // carry the reason.
                if (mSettingsFileValidator.Check(ref mWorkStatus))
                {
                    error = FileSetting.Read();
                    if (error != 0)
                    {
                        // Read returns 0 on success. A return of 10 maps to
                        // UnableToFindMatchingDataModel, and any other non-zero value maps to
                        // OperationFail.
                        if (error == 10)
                        {
                            mWorkStatus |= WorkerReadError.UnableToFindMatchingDataModel;
                        }
                        else
                        {
                            mWorkStatus |= WorkerReadError.OperationFail;
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                mWorkStatus |= WorkerReadError.GeneralError;

                EventLogger.Instance.WriteException(ex);
            }
            finally
            {
                // In finally, so the cancel flag and the result are set even after an exception.
                if (CancellationPending)
                {
                    e.Cancel = true;
                }

                // Holds the raw Read code, or -1. Completion reads it back as errorCode.
                e.Result = error;
            }

            base.OnDoWork(e);
        }

        protected override void OnRunWorkerCompleted(RunWorkerCompletedEventArgs e)
        {
            string statusMessage = string.Empty;
            int errorCode = -1;
            bool closeWindow = false;

            // On cancellation e.Result is not read: errorCode stays -1, the aborted message is
            // shown and the document closes.
            if (e.Cancelled == false)
            {
                errorCode = (int)e.Result;
                // Any flag, including one set by the validator, produces a message instead of
                // data. Data is shown only when the status is None.
                if (mWorkStatus != WorkerReadError.None)
                {
                    statusMessage = StatusToMessage(mWorkStatus);
                }
                else
                {
                    mViewInstance.ShowData(FileSetting.UserHeaderDescription,
                        FileSetting.SettingsCollection);
                    
                    if(mMarkAsNonModifiedMethod != null)
                        mMarkAsNonModifiedMethod.Invoke();
                }
            }
            else
            {
                statusMessage = LanguageResources.GetString("OperationAborted");
                closeWindow = true;
            }

            if (FileSetting != null)
            {
                //Reset progress bar
                FileSetting.ResetCancel();
            }

            // The view's success state depends only on the read code being 0. For example, a
            // cancel leaves -1, so the view shows failure together with the aborted message.
            mViewInstance.SetViewState(errorCode == 0, statusMessage, true);

            if (closeWindow)
            {
                mViewInstance.Close();
            }

            // Pairs the subscription made at the start of OnDoWork.
            BindSettingsFileWithProgress(false);

            base.OnRunWorkerCompleted(e);
        }
    }

    /// <summary>
    /// Sends setting elements to a device or extracts them from it through the device's connection,
    /// and reports the device error list as messages.
    /// </summary>
    public class SettingsDocumentDeviceWorker : AbstractConnectionRelatedWorker
    {
        /// <summary>
        /// Chooses the direction. wstUnknown reaches DiagnoseAndThrow in every switch on this
        /// value.
        /// </summary>
        public enum WorkerServiceType
        {
            wstUnknown, wstAsSender, wstAsExtractor
        }

        private AFileSetting mSettingsFile;
        private SettingsDocumentDeviceWorker.WorkerServiceType mWorkerServiceType;
        private ASettingElement[] mSettingElements;
        private IFileProxy mFileProxy;

        /// <summary>
        /// Resolved once from the file's parent device and stays null when there is none. Only the
        /// send path uses it.
        /// </summary>
        private string m_telegramDirectory;
        public SettingsDocumentDeviceWorker(IDataFacade dataFacade,
            SettingsDocumentDeviceWorker.WorkerServiceType workerServiceType, AFileSetting settingsFile,
            ASettingElement[] settingElements, IFileProxy fileProxy)
            : base(dataFacade)
        {
            this.mWorkerServiceType = workerServiceType;
            this.mSettingsFile = settingsFile;

            DataDevice dev = fileProxy.Data.GetFirstParentByType<DataDevice>();
            if (dev != null) m_telegramDirectory = Studio.View.Module.Document.Helper.GetTelegramDirectory(dataFacade, dev);

            this.mSettingElements = settingElements;
            this.mFileProxy = fileProxy;
        }

        protected override void OnDoWork(DoWorkEventArgs e)
        {
            int error = -1;

            if (mSettingsFile != null)
            {
                // Clears any earlier cancel state on the file setting before a new transfer
                // starts.
                mSettingsFile.ResetCancel();
            }
            try
            {
                error = SendOrExtractBlockOfSettings(this.mWorkerServiceType);

                // True only when the send or extract step returned 0.
                Succeeded = (error == 0);
            }
            catch (Exception ex)
            {
                EventLogger.Instance.WriteException(ex);
                Succeeded = false;
            }
            finally
            {
                // In finally, so hang-up is offered after every outcome, including exceptions. A
                // modem connection is then refreshed in the data facade.
                RestrictedConnectionsManager.Instance.ModemConn.HangUpButAsk(ConnectionProxy);

                if (ConnectionProxy != null && ConnectionProxy.IsModemConnection)
                {
                    DataFacade.RefreshElement(ConnectionProxy);
                }

                base.OnDoWork(e);
            }
        }

        /// <summary>
        /// Completely finish the worker.
        /// </summary>
        /// <param name="e">Parameters that are passed from OnDoWork method.</param>
        protected override void OnRunWorkerCompleted(RunWorkerCompletedEventArgs e)
        {
            try
            {
                // Only a cancellation produces a direction-specific message here.
                if (Canceled)
                {
                    string message = "";
                    switch (this.mWorkerServiceType)
                    {
                        case SettingsDocumentDeviceWorker.WorkerServiceType.wstAsSender:
                            message = LanguageResources.GetString("TheSendingOfSettingsGroupToTheDeviceHasBeenTerminated");
                            break;
                        case SettingsDocumentDeviceWorker.WorkerServiceType.wstAsExtractor:
                            message = string.Format("{0}.",
                                LanguageResources.GetString("ExtractingSettingsFromDeviceHasBeenTerminated"));
                            break;
                        default:
                            //Should never get here
                            DiagnoseAndThrow();
                            break;
                    }

                    ChangeMessage(message);
                }
            }
            finally
            {
                // The log-file check runs after the base completion, so its message and
                // Succeeded_with_warnings status are set last.
                base.OnRunWorkerCompleted(e);

                if (Succeeded && mSettingsFile != null && mSettingsFile.WasLogFileGenerated())
                {
                    ChangeMessage(LanguageResources.GetString("DuringTransmissionALogFileWithNotes"));

                    this.Status = BackgroundOperationStatus.Succeeded_with_warnings;
                }
            }
        }

        /// <summary>
        /// If worker is canceled by the user, we need to clean after it.
        /// Cleaning isn't big deal - Insure that the worker can't block the application
        /// </summary>
        protected override void OnRunWorkerCanceled()
        {
            try
            {
                lock (this)
                {
                    if (mSettingsFile != null)
                    {
                        // Detaches the progress handler, since a cancel can arrive while
                        // SendOrExtractBlockOfSettings is still subscribed.
                        mSettingsFile.ProgressChanged -= new EventHandler<AProgressMonitorEventArgs>(
                            this.OnFileProgressChanged);
                        mSettingsFile.ActionCanceled(this, EventArgs.Empty);
                    }
                }
            }
            finally
            {
                base.OnRunWorkerCanceled();
            }
        }

        /// <summary>
        /// Callback sink, notified about a progress in the file.
        /// </summary>
        /// <param name="sender">Notification sender</param>
        /// <param name="e">Progress, that was made.</param>
        private void OnFileProgressChanged(object sender, AProgressMonitorEventArgs e)
        {
            // Same integer percentage as the file-worker base, e.g. 50 of 400 gives 12.
            this.ReportProgress((e.ProgressCurrent * 100) / e.ProgressMax);
        }

        /// <summary>
        /// Callback sink, notified that file settings operation was canceled
        /// </summary>
        /// <param name="sender">Notification sender.</param>
        /// <param name="e">Empty parameters.</param>
        private void OnFileWrapperProgressCanceled(object sender, EventArgs e)
        {
            // A cancel raised on the file side marks this worker canceled, so completion shows the
            // terminated message.
            Canceled = true;
        }

        /// <summary>
        /// This method SHOULD never be called because it is programming error.
        /// The sub-operation with unknown status was found.
        /// </summary>
        private void DiagnoseAndThrow()
        {
            //If exception is thrown, well we are in deep problems.
            //Can't find solution for this, well its programming error.
            throw new NotSupportedException("Communication type not supported");
        }

        /// <summary>
        /// Throws on a missing file setting or an empty element list. It then resolves the device
        /// and its connection, tests a closed connection, runs the transfer with progress and
        /// cancel handlers bound, and collects device errors. Returns -1 when any step fails or
        /// errors were collected; otherwise it returns the file setting's code.
        /// </summary>
        private int SendOrExtractBlockOfSettings(SettingsDocumentDeviceWorker.WorkerServiceType workerServiceType)
        {
            if (mSettingsFile == null || this.mSettingElements == null || this.mSettingElements.Length < 1)
            {
                Succeeded = false;
                throw new Exception("Invalid method parameters.");
            }

            int lRet = -1; //Return value from the method.

            DataDevice dev = GetDevice(mFileProxy);

            if (dev == null)
            {
                // A missing device or connection ends the run quietly with -1.
                return lRet;
            }

            IConnectionProxy proxy = GetConnectionProxy(mFileProxy);

            if (proxy == null)
            {
                return lRet;
            }

            ConnectionProxy = proxy;

            // Only a closed connection is tested. A failed test is logged and returns -1.
            if (!ConnectionProxy.IsConnectionOpened)
            {
                bool testSucceeded = TestConnection();

                if (!testSucceeded)
                {
                    LogTestConnection(ConnectionProxy, testSucceeded);

                    return lRet;
                }
            }

            string messageId = string.Empty;

            switch (workerServiceType)
            {
                case WorkerServiceType.wstAsSender:
                    messageId = "Sending";
                    break;
                case WorkerServiceType.wstAsExtractor:
                    messageId = "ExtractingFromDevice";
                    break;
                default:
                    //Should never get here
                    DiagnoseAndThrow();
                    break;
            }

            ChangeMessage(string.Format(LanguageResources.CultureInformation, "{0}...",
                LanguageResources.GetString(messageId)));

            // The error list is initialized before the transfer and filled after it, bracketing
            // the errors gathered during the operation.
            AErrorListWrapper errorListWrapper = DataFacade.Drivers.GetManager(dev).
                GetErrorListWrapper(AErrorListWrapper.ErrorListSource.mcErrorListDevice);
            errorListWrapper.InitErrorList();

            // Starts the progress display at zero before the handlers are attached.
            ReportProgress(0);

            mSettingsFile.ProgressChanged += new EventHandler<AProgressMonitorEventArgs>(
                this.OnFileProgressChanged);
            mSettingsFile.ProgressCanceled += new EventHandler(this.OnFileWrapperProgressCanceled);

            switch (workerServiceType)
            {
                case WorkerServiceType.wstAsSender:
                    // Sending also passes the telegram directory found in the constructor;
                    // extracting does not use it.
                    lRet = mSettingsFile.SendSettingsBlock(this.mSettingElements, this.m_telegramDirectory);
                    break;
                case WorkerServiceType.wstAsExtractor:
                    lRet = mSettingsFile.ExtractSettingsBlock(this.mSettingElements);
                    break;
                default:
                    //Should never get here
                    DiagnoseAndThrow();
                    break;
            }

            // Handlers are removed after the transfer so later runs on the same file setting do
            // not stack them.
            mSettingsFile.ProgressChanged -= new EventHandler<AProgressMonitorEventArgs>(
                this.OnFileProgressChanged);
            mSettingsFile.ProgressCanceled -= new EventHandler(this.OnFileWrapperProgressCanceled);

            errorListWrapper.FillErrorList();

            // Device errors override a successful return. For example, a return of 0 with 2 errors
            // becomes -1.
            if (errorListWrapper.Errors.Count > 0)
            {
                lRet = -1;
            }

            ChangeMessages(errorListWrapper.Errors.ToArray());

            return lRet;
        }
    }

    /// <summary>
    /// Background worker, that will print SettingsElements to file.
    /// </summary>
    public class SettingsDocumentSaveInPrintFileWorker : BackgroundOperation
    {
        /// <summary>
        /// Back-end that writes the printable file. It also receives the cancel notification.
        /// </summary>
        private AFileSetting mFileWrapper;
        private ASettingElement[] mOperatingElements;
        private string mSelectedFilePath;

        private IFilesManager mFilesManager;

        private string mUserNotes;

        /// <summary>
        /// Standard constructor.
        /// </summary>
        /// <param name="fileWrapper">Back-end driver for settings</param>
        /// <param name="operatingElements">Elements that are to be saved</param>
        /// <param name="selectedFilePath">Path to a file where the settings are to be saved</param>
        /// <param name="userNotes">String containing notes about the file</param>
        public SettingsDocumentSaveInPrintFileWorker(
            IFilesManager filesManager, 
            AFileSetting fileWrapper, 
            ASettingElement[] operatingElements,
            string selectedFilePath, 
            string userNotes)
            : base()
        {
            this.mFilesManager = filesManager;

            this.mFileWrapper = fileWrapper;
            this.mOperatingElements = operatingElements;
            this.mUserNotes = userNotes;
            this.mSelectedFilePath = selectedFilePath;
        }

        /// <summary>
        /// Writes the elements to the chosen path and, when that works, opens the result in a text
        /// editor.
        /// </summary>
        protected override void OnDoWork(DoWorkEventArgs e)
        {
            try
            {
                int error = -1;

                if (mFileWrapper != null)
                {
                    mFileWrapper.ResetCancel();
                }

                // With nothing to save, the method returns early with Succeeded false and no
                // message.
                if (mFileWrapper == null || this.mOperatingElements == null || this.mOperatingElements.Length < 1)
                {
                    Succeeded = false;
                    return;
                }

                ChangeMessage(string.Format(LanguageResources.CultureInformation, "{0}",
                    LanguageResources.GetString("Saving")));

                // An empty path skips saving, so error stays -1 and Succeeded ends up false.
                if (!string.IsNullOrEmpty(this.mSelectedFilePath))
                {
                    error = this.mFileWrapper.SaveInPrintFile(mOperatingElements,
                        mSelectedFilePath, this.mUserNotes);

                    // The file opens in the editor only when writing returned 0, the file exists
                    // and CheckTextEditor passes.
                    if (error == 0 && System.IO.File.Exists(mSelectedFilePath))
                    {
                        if (this.mFilesManager.CheckTextEditor())
                        {
                            this.mFilesManager.OpenTextFile(mSelectedFilePath, null);
                        }
                    }
                }

                Succeeded = (error == 0);
            }
            catch (Exception ex)
            {
                EventLogger.Instance.WriteException(ex);
                Succeeded = false;
            }
            finally
            {
                // In finally, so the base work step runs after the early return and after
                // exceptions too.
                base.OnDoWork(e);
            }
        }

        protected override void OnRunWorkerCompleted(RunWorkerCompletedEventArgs e)
        {
            try
            {
                if (Canceled)
                {
                    string message = LanguageResources.GetString("OperationCancelled");

                    ChangeMessage(message);
                }
            }
            finally
            {
                base.OnRunWorkerCompleted(e);
            }
        }

        /// <summary>
        /// Passes the cancellation to the file wrapper, when there is one, before the base
        /// handling.
        /// </summary>
        protected override void OnRunWorkerCanceled()
        {
            try
            {
                if (mFileWrapper != null)
                {
                    mFileWrapper.ActionCanceled(this, EventArgs.Empty);
                }
            }
            finally
            {
                base.OnRunWorkerCanceled();
            }
        }
    }
}
