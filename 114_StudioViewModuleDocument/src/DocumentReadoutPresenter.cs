/*
 * Drives a readout document view by running load, save, add-settings and cyclic-read jobs on one
 * BackgroundWorker, then turning each outcome into a view state and a message. A caller starts a
 * job through one of the *Async methods, which pass a WorkMode to OnWork. OnWork resets Status,
 * runs DoWork and always closes the CSV log. OnWorkComplete then reads the Status flags, the
 * return code and the driver's CFGLib error list to build the message. Status, Mode,
 * IsCyclicReadout and the communication lock on the protocol's driver manager are shared between
 * the worker thread and the UI-thread handlers. While reading, the file wrapper's per-setting
 * readout events restyle the view's rows.
 */
using Studio.View.Library;
using Studio.Data.Library;
using Melrovex.Globalization;
using Studio.Data.Driver;
using Studio.Data.Facade;
using Studio.Data.Model;
using System;
using System.ComponentModel;
using System.Globalization;
using System.Linq;
using System.Threading;
using System.Text;
using System.Windows.Forms;
using Studio.Data.Driver.File;
using Studio.View.Controls.Dialog;
using Studio.Data.Library.Device;
using Studio.Data.Facade.Workers;
using Studio.Data.Library.Device.Connection;
using Studio.Data.Model.Configuration;
using Studio.Data.Facade.Connection;
using Studio.Logger;

namespace Studio.View.Module.Document
{
    /// <summary>
    /// Provide controller.
    /// </summary>
    public class DocumentReadoutPresenter : GenericPresenter<IDocumentReadoutView>
    {
        #region Fields


        /// <summary>
        /// Stores a hard reference to an IO driver wrapper. Keeping a strong reference to it prevents it to
        /// be garbage collected, which would preserve the entire DataFacade since it is referenced by the wrapper.
        /// </summary>
        private AFileReadout mFileWrapper;

        /// <summary>
        /// Indicate dirty state.
        /// </summary>
        private bool mIsModified;

        #endregion

        #region Properties

        /// <summary>
        /// When true, a cyclic read opens a CSV log before its loop and writes one entry per
        /// iteration through LogFile.SaveLog. SaveLog also ends the loop after the configured
        /// number of rows.
        /// </summary>
        public bool LogMeasurementsToCSV { get; set; }

        /// <summary>
        /// Passed to OpenConnectionIfRequired in Load mode; when false, loading skips the
        /// connection test entirely.
        /// </summary>
        public bool EstablishConnectionOnLoadData { get; set; }

        /// <summary>
        /// The same as the load flag, but for CyclicRead; the cyclic job still opens the port's
        /// default connection for its loop whatever this flag says.
        /// </summary>
        public bool EstablishConnectionOnCyclicRead { get; set; }

        /// <summary>
        /// Settings for LogFile
        /// </summary>
        public LogFileConfiguration LogFileConfiguration { get; private set; }

        /// <summary>
        /// Created once in the constructor with this presenter as its owner; DoWork and
        /// OnWorkComplete read back its Cancel and CannotReadFile flags.
        /// </summary>
        public LogFile LogFile { get; private set; }

        /// <summary>
        /// Bit flags gathered during a job; OnWork resets them to None at the start of each run,
        /// and OnWorkComplete picks one message from them in a fixed order of priority.
        /// </summary>
        public WorkStatus Status { get; private set; }

        /// <summary>
        /// Set from the worker argument in OnWork, so it keeps the last job's mode after
        /// completion; CancelCurrentWork uses it to choose how to stop.
        /// </summary>
        public WorkMode Mode { get; private set; }

        /// <summary>
        /// Indicate that we are performing a cyclic readout.
        /// </summary>
        public bool IsCyclicReadout { get; set; }

        /// <summary>
        /// Number of selection of setting.
        /// </summary>
        internal Int32 SettingsSelectionNumber { get; set; }

        /// <summary>
        /// Stores a collection of <c>ISetting</c> for selection.
        /// </summary>
        internal System.Collections.IEnumerable SettingsSelection { get; set; }

        /// <summary>
        /// Gets or sets the file wrapper associated to this presenter.
        /// A strong reference is used. This is not an error.
        /// </summary>
        public AFileReadout ReadoutFileWrapper
        {
            get
            {
                return mFileWrapper;
            }
            set
            {
                // Detaching from the old wrapper before replacing it means a discarded wrapper no
                // longer restyles rows in this view; assigning null simply unsubscribes.
                if (mFileWrapper != null)
                {
                    mFileWrapper.SettingReadoutEnded -= OnSettingReadoutEnded;
                    mFileWrapper.SettingReadoutStarting -= OnSettingReadoutStarting;
                }

                mFileWrapper = value;

                if (mFileWrapper != null)
                {
                    mFileWrapper.SettingReadoutEnded += OnSettingReadoutEnded;
                    mFileWrapper.SettingReadoutStarting += OnSettingReadoutStarting;
                }
            }
        }

        /// <summary>
        /// Supplies the path, protocol type and data node of the document's file; it must be set
        /// before any job starts, because OnWork and LockCommunication read its protocol type
        /// directly.
        /// </summary>
        public IFileProxy TemplateFileProxy { get; set; }

        /// <summary>
        /// Determines whether this template is supported by its underlying data model.
        /// </summary>
        /// <returns>true if the file is supported by the device data model.</returns>
        public bool IsSupported()
        {
            // A missing file, device or device proxy counts as supported; the result is false only
            // when a proxy reports that its model or its type is unsupported.
            if (TemplateFileProxy == null)
            {
                return true;
            }

            DataDevice device = TemplateFileProxy.TypedData.GetFirstParentByType<DataDevice>();

            if (device == null)
            {
                return true;
            }

            IDeviceProxy deviceProxy = DataFacade.Proxies[device] as IDeviceProxy;

            if (deviceProxy == null)
            {
                return true;
            }

            return deviceProxy.IsModelSupported && deviceProxy.IsTypeSupported;
        }

        /// <summary>
        /// Retrieves the dirty state.
        /// </summary>
        public bool IsModified
        {
            get
            {
                return mIsModified;
            }

            set
            {
                mIsModified = value;
                // Every assignment, false included, is pushed to the view so its modified marker
                // follows the flag.
                ViewInstance.MarkAsModified(mIsModified);
            }
        }

        /// <summary>
        /// Set by CancelCurrentWork(true) and consumed once by OnWorkComplete, which clears it
        /// before closing the view.
        /// </summary>
        private bool CloseDialog { get; set; }
        #endregion

        #region Constructors

        /// <summary>
        /// Inits new instance.
        /// </summary>
        /// <param name="view">Two-way communication interface.</param>
        internal DocumentReadoutPresenter(IDocumentReadoutView view)
            : base(view)
        {
            // One worker is reused for all jobs, so only one job runs at a time; the *Async
            // starters check IsWorking first, because RunWorkerAsync throws while the worker is
            // busy.
            Worker = new BackgroundWorker();
            Worker.DoWork += OnWork;
            Worker.RunWorkerCompleted += OnWorkComplete;
            Worker.ProgressChanged += OnProgressChanged;
            // CancelWork calls CancelAsync, which throws unless cancellation support is turned on.
            Worker.WorkerSupportsCancellation = true;

            // Enables ReportProgress; reported values arrive in OnProgressChanged as percentages.
            Worker.WorkerReportsProgress = true;

            Status = WorkStatus.None;
            LogFileConfiguration = new LogFileConfiguration();
            LogFile = new LogFile(this);
        }
        #endregion

        #region Methods

        /// <summary>
        /// Non-null while a connection test holds the communication lock; OpenConnectionIfRequired
        /// will not start a second test while it exists, and OnWorkComplete disposes it.
        /// </summary>
        protected TestConnectionWorker TestConnectionWorker { get; set; }

        /// <summary>
        /// Destruct and free the test connection worker.
        /// </summary>
        private void DisposeTestConnectionWorker()
        {
            if (TestConnectionWorker == null)
            {
                return;
            }

            // The lock is released only here, so a lock taken by a passed connection test stays
            // held for the whole job until completion.
            LockCommunication = false;
            TestConnectionWorker.Dispose();
            TestConnectionWorker = null;
        }

        #endregion

        #region Traveller

        /// <summary>
        /// Returns true without testing when the caller's flag is off. Otherwise it runs a
        /// TestConnectionWorker under a modal progress dialog and stores the dialog's result as the
        /// driver lock. A passed test therefore keeps other documents on the same protocol from
        /// loading with a connection until this job completes.
        /// </summary>
        private bool OpenConnectionIfRequired(bool required)
        {
            if (required == false)
            {
                return true;
            }

            // Only Load mode checks the lock. Example: another document holds it, so Status gains
            // OnlyOneConnAtTime here and DoWork then adds ConnectionCannotToBeEstablished.
            // OnWorkComplete reports the one-connection message because that flag is tested first,
            // and it does not close the view, since Status no longer equals the connection flag
            // alone.
            if (Mode == WorkMode.Load && LockCommunication)
            {
                Status |= WorkStatus.OnlyOneConnAtTime;
                return false;
            }

            // A test worker already exists, so no second test is started and the caller treats the
            // connection as unavailable.
            if (TestConnectionWorker != null)
            {
                return false;
            }

            TestConnectionWorker = new TestConnectionWorker(TemplateFileProxy.Data, DataFacade);

            ProgressDialog dialog = ProgressDialog.Create(ViewInstance as IWin32Window, LanguageResources.GetString("TestConnection"),
                 string.Format(CultureInfo.InvariantCulture, "{0}...", LanguageResources.GetString("ConnectionTest")),
                 TestConnectionWorker, true, true);

            // Start blocks until the dialog ends; its result both answers the caller and sets the
            // lock.
            bool toreturn = dialog.Start();
            LockCommunication = toreturn;

            dialog.Dispose();
            return toreturn;
        }
        #endregion

        #region Threading
        protected BackgroundWorker Worker { get; private set; }
        /// <summary>
        /// The values are powers of two so they can combine, but DoWork and OnWorkComplete switch
        /// on exact values; a combined mode such as Load | Write matches no DoWork case and returns
        /// -1.
        /// </summary>
        [Flags]
        public enum WorkMode
        {
            /// <summary>
            /// Zero, which is also the value Mode holds before any job has run.
            /// </summary>
            Stop = 0,
            Load = 1,
            Write = 2,
            CyclicRead = 4,
            AddSettings = 8,
        }

        /// <summary>
        /// DoWork ORs these flags together; OnWorkComplete compares FileNotExists and
        /// ConnectionCannotToBeEstablished with == and tests the others by mask.
        /// </summary>
        [Flags]
        public enum WorkStatus
        {
            /// <summary>
            /// Nohting to be worried about.
            /// </summary>
            None = 0,

            /// <summary>
            /// There is no matching data model for this file.
            /// </summary>
            UnableToFindMatchingDataModel = 1,

            /// <summary>
            /// There is a problem in the file.
            /// </summary>
            OperationFail = 16,

            /// <summary>
            /// Unsupported action.
            /// </summary>
            OperationNotSupported = 256,

            /// <summary>
            /// Unable to find file.
            /// </summary>
            FileNotExists = 4096,

            /// <summary>
            /// Unable to establish connection to device.
            /// </summary>
            ConnectionCannotToBeEstablished = 65536,

            /// <summary>
            /// Offline opp cannot performed for this type of connection.
            /// </summary>
            OnlyOneConnAtTime = 1048576,


            /// <summary>
            /// Set when ForceLoadData returns -503; its message is built with the title but without
            /// the trailing period the other messages get.
            /// </summary>
            OutOfMemory = 16777216


        };

        /// <summary>
        /// Determines whether work is in progress.
        /// </summary>
        public bool IsWorking
        {
            // Mirrors the BackgroundWorker's busy flag, which clears only when the completion
            // callback is delivered on the UI thread.
            get { return Worker.IsBusy; }

        }

        /// <summary>
        /// Get status of cancelation.
        /// </summary>
        internal bool CancelationPending
        {
            get { return Worker.CancellationPending; }
        }

        /// <summary>
        /// Process of cancelling current work.
        /// </summary>
        internal void CancelCurrentWork()
        {
            // Cancels without closing the view afterwards.
            CancelCurrentWork(false);
        }

        /// <summary>
        /// Process of cancelling current work.
        /// </summary>
        /// <param name="closeAfterCancelled">true to close form after operation is cancelled.</param>
        internal void CancelCurrentWork(bool closeAfterCancelled)
        {
            // Nothing happens when the presenter is idle. A second request while a cancellation is
            // already pending returns early, so CloseDialog is not overwritten.
            if (!IsWorking)
            {
                return;
            }

            if (CancelationPending)
            {
                return;
            }

            CloseDialog = closeAfterCancelled;

            // A cyclic read is stopped by clearing IsCyclicReadout so the loop ends normally. No
            // CancelAsync is issued, so completion arrives as not cancelled and goes through the
            // normal result path. Every other mode is cancelled through the worker.
            if (Mode == WorkMode.CyclicRead)
            {
                StopReadoutAsync();
            }
            else
            {
                CancelWork();
            }
        }

        private void CancelWork()
        {
            // The wrapper is told first so a running read or write can stop, then the worker is
            // flagged. DoWork polls that flag only in AddSettings, and OnWork copies it to
            // e.Cancel.
            ReadoutFileWrapper.ActionCanceled(this, EventArgs.Empty);
            Worker.CancelAsync();
        }

        /// <summary>
        /// Runs on the worker thread and returns 0 on success or a non-zero code. -1 is the default
        /// when a precondition fails and nothing else sets a code; most failures are reported
        /// through Status rather than through the return value.
        /// </summary>
        private int DoWork()
        {
            int toReturn = -1;

            switch (Mode)
            {
                case WorkMode.Load:
                    // The checks run in the order file, data model, connection. The first failure
                    // adds one flag and breaks with -1, so a missing file leaves Status exactly
                    // FileNotExists, which OnWorkComplete compares with ==.
                    if (!System.IO.File.Exists(TemplateFileProxy.Path))
                    {
                        Status |= WorkStatus.FileNotExists;
                        break;
                    }

                    if (!IsSupported())
                    {
                        Status |= WorkStatus.UnableToFindMatchingDataModel;
                        break;
                    }

                    if (OpenConnectionIfRequired(EstablishConnectionOnLoadData) == false)
                    {
                        Status |= WorkStatus.ConnectionCannotToBeEstablished;
                        break;
                    }

                    toReturn = ForceLoadData();

                    // Maps the load code: 0 shows the data, -503 becomes OutOfMemory, and any
                    // other value becomes OperationFail so that the driver error list is shown.
                    if (toReturn == 0)
                    {
                        ViewInstance.ShowData();
                    }
                    else if (toReturn == -503)
                    {
                        Status |= WorkStatus.OutOfMemory;
                    }
                    else
                    {
                        Status |= WorkStatus.OperationFail;
                    }

                    break;

                case WorkMode.Write:
                    // ForceSaveData folds secondary failures into its code, so any non-zero result
                    // here leaves IsModified true.
                    toReturn = ForceSaveData();

                    if (toReturn == 0)
                    {
                        IsModified = false;
                    }

                    break;

                case WorkMode.AddSettings:
                    // Status is cleared here as well as in OnWork; this mode reports nothing
                    // through Status.
                    Status = WorkStatus.None;
                    if (SettingsSelection == null)
                    {
                        break;
                    }

                    int read = 0;

                    // Add setting
                    foreach (ISetting item in SettingsSelection)
                    {
                        // Cancellation is checked before each item, so items that were already
                        // added stay in the collection and the view.
                        if (Worker.CancellationPending)
                        {
                            break;
                        }
                        
                        // Null entries are skipped and do not count toward progress.
                        if (item != null)
                        {
                            ReadoutFileWrapper.SelectedSettingsCollection.Add(item);

                            // The key is inserted at the view's current insertion index, so its
                            // position in the wrapper's ordered key sequence follows the view's
                            // insertion point.
                            int textWriterPos = ViewInstance.IndexToInsertAt();
                            string keytoinsert = ReadoutFileWrapper.SelectedSettingsCollection.SettingItemKey(item);
                            ReadoutFileWrapper.AllSelectedSettingsSequence.Insert(textWriterPos, keytoinsert);
                            ViewInstance.AddSetting(item);
                            read++;
                            // Progress is reported against SettingsSelectionNumber, which the
                            // caller sets; it is not derived from the selection here. Example: 3
                            // non-null items with a number of 5 end at 3 of 5.
                            ViewInstance.SetProgress(read, SettingsSelectionNumber);
                        }
                    }
                    // The document is marked dirty only when at least one setting was added.
                    if (read > 0)
                    {
                        IsModified = true;
                    }

                    break;

                case WorkMode.CyclicRead:
                    // The connection test runs only when EstablishConnectionOnCyclicRead is on; a
                    // failure breaks before the wrapper starts, leaving -1.
                    if (OpenConnectionIfRequired(EstablishConnectionOnCyclicRead) == false)
                    {
                        Status |= WorkStatus.ConnectionCannotToBeEstablished;
                        break;
                    }

                    // Any non-zero start code is returned as it is, and the loop never runs.
                    toReturn = ReadoutFileWrapper.CyclicReadoutStart();

                    if (toReturn != 0)
                    {
                        break;
                    }

                    if (LogMeasurementsToCSV)
                    {
                        try
                        {
                            // When logging to a chosen path rather than the measurement folder, a
                            // LogFileRecording form is shown first. If LogFile.Cancel is set
                            // afterwards, the readout that has already started is stopped and the
                            // job ends with the stop code.
                            if (LogFileConfiguration.IsLogToMeasFolder == false)
                            {
                                using (LogFileRecording form = LogFileRecording.Create(ViewInstance, this))
                                {
                                    if (form.IsDisposed == false)
                                    {
                                        form.Start();
                                    }
                                }

                                if (LogFile.Cancel)
                                {
                                    toReturn = ReadoutFileWrapper.CyclicReadoutStop();
                                    break;
                                }
                            }

                            // InitLog throws when no path can be determined. The catch then marks
                            // CannotReadFile, which OnWorkComplete turns into a failure message
                            // and -1, and stops the readout that has already started.
                            LogFile.InitLog();
                        }
                        catch (Exception)
                        {
                            LogFile.CannotReadFile = true;
                            toReturn = ReadoutFileWrapper.CyclicReadoutStop();
                            break;
                        }
                    }

                    // The port's default connection is opened for the loop itself, separately from
                    // the optional connection test.
                    IConnectionProxy connection = Toolbox.GetDefaultConnectionProxy(TemplateFileProxy.Data.GetFirstParentByType<DataDevicePort>(), DataFacade);
                    // Returning here stops the readout first, and the result is -1.
                    if (!connection.Open())
                    {
                        ReadoutFileWrapper.CyclicReadoutStop();
                        return -1;
                    }

                    // Perform cyclic readout.
                    do
                    {
                        // The do-while runs at least one iteration, so CyclicReadoutAsync(false)
                        // gives exactly one readout. The loop ends when IsCyclicReadout is
                        // cleared, either by StopReadoutAsync or by LogFile.SaveLog after the
                        // configured number of rows.
                        ReadoutFileWrapper.CyclicReadoutIteration();

                        if (LogMeasurementsToCSV)
                        {
                            LogFile.SaveLog();
                        }

                        // Pauses between iterations for the wrapper's interval; a stop request is
                        // seen only after this wait.
                        System.Threading.Thread.Sleep(ReadoutFileWrapper.IterationInterval);
                    }
                    while (IsCyclicReadout);

                    // The stop code becomes the result, but a failed Close still overrides it with
                    // -1.
                    toReturn = ReadoutFileWrapper.CyclicReadoutStop();

                    if (!connection.Close())
                    {
                        return -1;
                    }

                    break;
            }

            return toReturn;
        }

        /// <summary>
        /// BackgroundWorker DoWork handler. The CFGLib error list is initialised before each job,
        /// and OnWorkComplete fills it afterwards. A null argument keeps the previous Mode.
        /// </summary>
        private void OnWork(object sender, DoWorkEventArgs e)
        {
            int toReturn = -1;


            DataFacade.Drivers.GetManager(TemplateFileProxy.ProtocolType).GetErrorListWrapper(AErrorListWrapper.ErrorListSource.CFGLib).InitErrorList();
            Status = WorkStatus.None;

            if (e.Argument != null)
            {
                Mode = (WorkMode)e.Argument;
            }

            ViewInstance.UpdateView();
            // Any exception from DoWork becomes OperationFail plus a logged exception, and the
            // result stays -1.
            try
            {
                toReturn = DoWork();
            }
            catch (Exception ex)
            {
                Status |= WorkStatus.OperationFail;
                EventLogger.Instance.WriteException(ex);

            }
            finally
            {
                // Closing the log in finally releases the CSV stream even when the job threw or
                // was cancelled.
                LogFile.CloseLog();
                if (Worker.CancellationPending)
                {
                    // Setting e.Cancel makes the completed event report Cancelled. Reading its
                    // Result then throws, which is why OnWorkComplete reads the result only on its
                    // not-cancelled branch.
                    e.Cancel = true;
                }

                e.Result = toReturn;
            }
        }

        /// <summary>
        /// Runs on the UI thread after each job. It fills the driver error list, releases the test
        /// worker and the lock, and chooses a title and message from Mode and Status. It then
        /// resets the wrapper's cancel state and sets the view state, where success means a result
        /// of 0.
        /// </summary>
        private void OnWorkComplete(object sender, RunWorkerCompletedEventArgs e)
        {
            string message = string.Empty;
            int toReturn = -1;
            bool closeDialog = false;

            AErrorListWrapper errors = DataFacade.Drivers.GetManager(TemplateFileProxy.ProtocolType).GetErrorListWrapper(AErrorListWrapper.ErrorListSource.CFGLib);
           
            errors.FillErrorList();
            DisposeTestConnectionWorker();
            ViewInstance.UpdateView();

            if (!e.Cancelled)
            {
                toReturn = (int)e.Result;
                string title = string.Empty;

                switch (Mode)
                {
                    case WorkMode.Load:
                        title = string.Format("{0}.{1}", LanguageResources.GetString("ErrorInLoadingSettingsFile"), Environment.NewLine);
                        // Auto-close applies only when the connection failure is the sole flag;
                        // with OnlyOneConnAtTime also set, the view stays open.
                        if (Status == WorkStatus.ConnectionCannotToBeEstablished)
                        {
                            closeDialog = true;
                        }

                        // Used only when no flag explains a non-zero code; if any flag is set, the
                        // Status block below replaces this message.
                        if (Status == WorkStatus.None && toReturn != 0)
                        {
                            message = LanguageResources.GetString("CannotReadFile");
                        }

                        break;
                    case WorkMode.Write:
                        if (toReturn != 0)
                        {
                            message = LanguageResources.GetString("CannotWriteFile");
                        }
                        else
                        {
                            IsModified = false;
                        }

                        break;
                    case WorkMode.CyclicRead:
                        title = string.Format("{0}.{1}", LanguageResources.GetString("ErrorInReadingOnlineValues"), Environment.NewLine);

                        if (Status == WorkStatus.None && toReturn != 0)
                        {
                            message = LanguageResources.GetString("CannotReadOnlineValues");
                        }

                        IsCyclicReadout = false;
                        ViewInstance.CyclicReadoutStoped();
                        break;

                    case WorkMode.AddSettings:
                        // AddSettings is always reported as success on this branch.
                        toReturn = 0;
                        ViewInstance.AddingFinish();
                        break;

                    case (WorkMode.Load | WorkMode.Write):
                        {
                            break;
                        }
                }

                // Only one message is chosen, in this order: missing file, no data model, one
                // connection at a time, connection failure, out of memory, then the driver's error
                // list for OperationFail. Any message set above is replaced here.
                if (Status != 0)
                {
                    var messageBuilder = new StringBuilder();
                    if (Status == WorkStatus.FileNotExists)
                    {
                        messageBuilder.AppendFormat("{0}.\n", LanguageResources.GetString("FileDoesNotExist"));
                    }
                    else if ((Status & WorkStatus.UnableToFindMatchingDataModel) == WorkStatus.UnableToFindMatchingDataModel)
                    {
                        messageBuilder.AppendFormat("{0}{1}.\n", title, LanguageResources.GetString("UnableToFindMatchingDataModel"));
                    }
                    else if ((Status & WorkStatus.OnlyOneConnAtTime) == WorkStatus.OnlyOneConnAtTime)
                    {
                        messageBuilder.AppendFormat("{0}{1}.\n", title, LanguageResources.GetString("OnlyOneOnlineOppAtTime"));
                    }
                    else if ((Status & WorkStatus.ConnectionCannotToBeEstablished) == WorkStatus.ConnectionCannotToBeEstablished)
                    {
                        messageBuilder.AppendFormat("{0}{1}.\n", title, LanguageResources.GetString("UnableToEstablishConnection"));
                    }
                    else if ((Status & WorkStatus.OutOfMemory) == WorkStatus.OutOfMemory)
                    {
                        messageBuilder.AppendFormat("{0}{1}\n", title, LanguageResources.GetString("OutOfMemory"));
                    }
                    else if ((Status & WorkStatus.OperationFail) == WorkStatus.OperationFail)
                    {
                        // add error in dialog
                        var list = errors.Errors;
                        // Each CFGLib error becomes one line of the message; an empty list leaves
                        // the message empty.
                        for (int i = 0; i < list.Count; i++)
                        {
                            string str = list[i].ToString();
                            messageBuilder.AppendLine(str);
                        }
                    }

                    message = messageBuilder.ToString();
                }
            }
            else
            {
                // Get the aborted message
                message = LanguageResources.GetString("OperationAborted");

                switch (Mode)
                {
                    case WorkMode.Load:
                        closeDialog = true;
                        break;
                    case WorkMode.Write:
                        break;
                    case WorkMode.Load | WorkMode.Write:
                        break;
                    case WorkMode.CyclicRead:
                        break;
                    case WorkMode.AddSettings:
                        break;
                }

                toReturn = -1;
            }

            if (ReadoutFileWrapper != null)
            {
                // Reset after every job, cancelled or not, in addition to the reset
                // CyclicReadoutAsync performs before it starts.
                ReadoutFileWrapper.ResetCancel();
            }

            // A CSV log that could not be opened overrides both the result and the message,
            // whatever the job's outcome.
            if (LogFile.CannotReadFile)
            {
                toReturn = -1;
                message = LanguageResources.Manager.GetString("CannotReadFile");
            }

            ViewInstance.SetViewState(toReturn == 0, message, true);
            // The view closes after a cancelled load, after a load whose only failure was the
            // connection, or when CancelCurrentWork(true) asked for it.
            if (closeDialog || CloseDialog)
            {
                CloseDialog = false;
                ViewInstance.Close();
            }
        }

        private void OnProgressChanged(object sender, ProgressChangedEventArgs e)
        {
            // Progress is shown as a percentage against a fixed total of 100.
            ViewInstance.SetProgress(e.ProgressPercentage, 100);
        }
        #endregion

        #region Extender
        public MethodInvoker SaveExtender { get; set; }

        /// <summary>
        /// Runs the optional save hook. A null hook counts as success, and any exception from the
        /// hook is swallowed and reported as false.
        /// </summary>
        private bool ExecuteSaveExtender()
        {
            try
            {
                if (SaveExtender != null)
                {
                    SaveExtender();
                }

                return true;
            }
            catch (Exception)
            {
                return false;
            }
        }

        public MethodInvoker LoadExtender { get; set; }

        /// <summary>
        /// Same contract as the save hook; ForceLoadData ignores this result.
        /// </summary>
        private bool ExecuteLoadExtender()
        {
            try
            {
                if (LoadExtender != null)
                {
                    LoadExtender();
                }

                return true;
            }
            catch (Exception)
            {
                return false;
            }
        }
        #endregion

        #region Events

        private void OnSettingReadoutStarting(object sender, AReadoutEventArgs e)
        {
            // Marks the row as being read when the wrapper starts reading a setting.
            ViewInstance.UpdateRowStyle(e.Setting, RowStyle.Reading);
        }

        private void OnSettingReadoutEnded(object sender, AReadoutEventArgs e)
        {
            // A zero status marks the row as matching the instrument; any other value marks it as
            // not matching.
            ViewInstance.UpdateRowStyle(e.Setting, e.Status == 0 ? RowStyle.EquivalentToTheInstrument
                : RowStyle.NotEquivalentToTheInstrument);
        }

        #endregion

        #region Traveller

        internal void OnLoadData()
        {
            // Dialog-mode views are not registered as open files; OnViewClosing removes the entry
            // in either case.
            if (!ViewInstance.DialogMode)
            {
                FilesManager.OpenFiles.Add(TemplateFileProxy, ViewInstance as System.Windows.Forms.Form);
            }

            DataFacade.BroadcastSelection();
        }

        /// <summary>
        /// The order of teardown matters. The cyclic loop is stopped and the job drained before the
        /// wrapper is disposed, so the worker never uses a disposed wrapper. Setting the property
        /// to null also unhooks the row events.
        /// </summary>
        internal void OnViewClosing()
        {
            // Stop readout
            StopReadoutAsync();

            // Wait for readout to stop.
            WaitForWorkCompletion();

            if (ReadoutFileWrapper != null)
            {
                ReadoutFileWrapper.Dispose();
                ReadoutFileWrapper = null;
            }

            FilesManager.OpenFiles.Remove(TemplateFileProxy);
            DataFacade.BroadcastSelection();
        }

        public int ForceLoadData()
        {
            // The log settings are read from the same file, before the hook and the wrapper's own
            // read; only the wrapper's code is returned.
            LogFileConfiguration.Read(TemplateFileProxy.Path);
            ExecuteLoadExtender();
            return ReadoutFileWrapper.Read();
        }

        public int ForceSaveData()
        {
            // The log settings and the save hook run only after the wrapper writes successfully.
            // Each failure subtracts from 0: a failed settings write gives -10, a failed hook
            // gives -100, and both give -110.
            int result = ReadoutFileWrapper.ForceWrite();

            if (result == 0)
            {
                if (!LogFileConfiguration.Write(TemplateFileProxy.Path))
                {
                    result -= 10;
                }

                if (!ExecuteSaveExtender())
                {
                    result -= 100;
                }
            }
            return result;
        }

        /// <summary>
        /// Each starter ignores the call while a job is running, so requests are dropped rather
        /// than queued.
        /// </summary>
        public void LoadDataAsync()
        {
            if (!IsWorking)
            {
                ViewInstance.SetViewState(false, LanguageResources.GetString("Loading"), false);
                Worker.RunWorkerAsync(WorkMode.Load);
            }
        }

        public void AddSettingsAsync()
        {
            // Also does nothing when no selection has been set.
            if (!IsWorking && SettingsSelection != null)
            {
                ViewInstance.SetViewState(false, LanguageResources.GetString("UpdatingConfiguration"), true);
                Worker.RunWorkerAsync(WorkMode.AddSettings);
            }
        }

        public void SaveDataAsync()
        {
            if (!IsWorking)
            {
                ViewInstance.SetViewState(false, LanguageResources.GetString("Saving"), false);
                Worker.RunWorkerAsync(WorkMode.Write);
            }
        }

        /// <summary>
        /// Only asks for a stop: clearing IsCyclicReadout ends the loop after its current sleep,
        /// and the wrapper is told to cancel. It does not wait; WaitForWorkCompletion does that.
        /// </summary>
        public void StopReadoutAsync()
        {
            if (IsCyclicReadout)
            {
                IsCyclicReadout = false;
            }

            if (ReadoutFileWrapper != null)
            {
                ReadoutFileWrapper.ActionCanceled(this, EventArgs.Empty);
            }
        }

        /// <summary>
        /// Returns false without starting when no template is set or a job is running. The
        /// wrapper's cancel state is reset so that an earlier stop does not abort this run; cyclic
        /// false gives a single readout.
        /// </summary>
        public bool CyclicReadoutAsync(bool cyclic)
        {
            if (TemplateFileProxy == null || IsWorking)
            {
                return false;
            }

            ReadoutFileWrapper.ResetCancel();
            IsCyclicReadout = cyclic;
            Worker.RunWorkerAsync(WorkMode.CyclicRead);
            return true;
        }

        /// <summary>
        /// This property lock all accesses to internal device from another softwares.
        /// </summary>
        internal bool LockCommunication
        {
            // The lock lives on the driver manager for the file's protocol, so every presenter
            // using that protocol sees the same value. Without a facade or manager, reading gives
            // false and writing does nothing.
            get
            {
                bool toReturn = false;
                if (DataFacade == null)
                {
                    return toReturn;
                }

                IDriverManager driver = DataFacade.Drivers.GetManager(TemplateFileProxy.ProtocolType);
                if (driver != null)
                {
                    toReturn = driver.CommunicationLock;
                }

                return toReturn;
            }
            set
            {
                if (DataFacade == null)
                {
                    return;
                }

                IDriverManager driver = DataFacade.Drivers.GetManager(TemplateFileProxy.ProtocolType);
                if (driver != null)
                {
                    driver.CommunicationLock = value;
                }
            }
        }


        /// <summary>
        /// Spins on the UI thread while pumping messages. DoEvents lets the worker's completion
        /// callback run, and that callback is what clears IsBusy, so without it this loop would not
        /// end when called from the UI thread.
        /// </summary>
        public void WaitForWorkCompletion()
        {
            while (IsWorking)
            {
                System.Windows.Forms.Application.DoEvents();
            }
        }

        /// <summary>
        /// Walks from the file to its device, the device proxy, the default port and its default
        /// connection. Any missing link returns silently; otherwise the connection proxy is passed
        /// to ModemConn.HangUpButAsk.
        /// </summary>
        public void ShowToolboxToHangUpConnection()
        {
            DataDevice device = TemplateFileProxy.TypedData.GetFirstParentByType<DataDevice>();

            if (device == null)
            {
                return;
            }

            IDeviceProxy deviceProxy = DataFacade.Proxies[device] as IDeviceProxy;

            if (deviceProxy == null)
            {
                return;
            }

            DataDevicePort devicePort = deviceProxy.TypedData.DefaultPort;
            IConnectionProxy connectionProxy = null;

            if (devicePort != null && devicePort.DefaultConnection != null)
            {
                connectionProxy = DataFacade.Proxies[devicePort.DefaultConnection]
                    as IConnectionProxy;
            }

            if (connectionProxy != null)
            {
                RestrictedConnectionsManager.Instance.ModemConn.HangUpButAsk(connectionProxy);
            }
        }
        #endregion
    }
}
