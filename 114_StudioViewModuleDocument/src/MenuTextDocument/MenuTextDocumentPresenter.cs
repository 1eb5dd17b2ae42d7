using System;
using System.ComponentModel;
using Melrovex.Globalization;
using Studio.Data.Driver.File;
using Studio.Data.Library;
using Studio.Data.Library.File;
using Studio.Logger;
using Studio.View.Library;
using Studio.View.Module.Document.MenuTextDocument.Model;

namespace Studio.View.Module.Document.MenuTextDocument
{
    /// <summary>
    /// The presenter for menu text document
    /// </summary>
    public class MenuTextDocumentPresenter : GenericPresenter<IMenuTextDocumentView>
    {
        #region Private Enums
        /// <summary>
        /// The working mode of the background worker
        /// </summary>
        private enum WorkMode
        {
            /// <summary>
            /// Do nothing, time to idle...
            /// </summary>
            None,

            /// <summary>
            /// Load data from the menu text file
            /// </summary>
            LoadData,

            /// <summary>
            /// Save the data to the menu text file
            /// </summary>
            SaveData,

            /// <summary>
            /// Save the data to the menu text file with a new name 
            /// </summary>
            SaveDataAs
        }
        #endregion

        #region Private Fields
        /// <summary>
        /// The background worker
        /// </summary>
        private readonly BackgroundWorker worker;

        /// <summary>
        /// The current processing mode
        /// </summary>
        private WorkMode workMode;

        /// <summary>
        /// The menu text file
        /// </summary>
        private AFileTyped menuTextFile;

        /// <summary>
        /// A flag to indicate has already disposed or not
        /// </summary>
        private bool isDisposed;
        #endregion

        #region Constructors
        /// <summary>
        /// Initializes a new instance of the MenuTextDocumentPresenter class.
        /// </summary>
        /// <param name="view">The view.</param>
        public MenuTextDocumentPresenter(IMenuTextDocumentView view) : base(view)
        {
            // Events are wired once here; the worker is reused for every load and save, so only
            // one operation can run at a time.
            this.worker = new BackgroundWorker();
            this.worker.WorkerReportsProgress = true;
            this.worker.WorkerSupportsCancellation = true;
            this.worker.DoWork += this.OnDoWork;
            this.worker.ProgressChanged += this.OnReportProgress;
            this.worker.RunWorkerCompleted += this.OnWorkCompleted;
            this.workMode = WorkMode.None;
        }
        #endregion

        #region Public Properties
        /// <summary>
        /// Gets or sets the file proxy
        /// </summary>
        public IFileProxy FileProxy { get; set; }

        /// <summary>
        /// Gets the file description used when saving with a new name
        /// </summary>
        protected string UserFileDescription { get; private set; }

        /// <summary>
        /// Gets or sets the menu text file
        /// </summary>
        public AFileTyped MenuTextFile
        {
            get
            {
                return this.menuTextFile;
            }
            set
            {
                // The file is ignored while the worker runs, because the running operation and the
                // completion step both read this property; swapping it mid-run would reset or
                // dispose the wrong file.
                if (this.IsWorking)
                {
                    return;
                }

                this.menuTextFile = value;
            }
        }

        /// <summary>
        /// Gets a value indicating whether the background worker is running
        /// </summary>
        public bool IsWorking
        {
            get
            {
                return this.worker.IsBusy;
            }
        }

        /// <summary>
        /// Gets a value indicating whether a cancel signal is waiting for the background worker
        /// </summary>
        protected bool CancellationPending
        {
            get
            {
                // Checking IsWorking first means this is only true while an operation is actually
                // running, not for a cancel left over from an earlier run.
                return this.IsWorking && this.worker.CancellationPending;
            }
        }
        #endregion

        #region Private Methods for Worker
        /// <summary>
        /// A callback to notify when the worker is run
        /// </summary>
        /// <param name="sender">The event sender</param>
        /// <param name="e">The event parameters that might contain the input or output data</param>
        private void OnDoWork(object sender, DoWorkEventArgs e)
        {
            // The mode is set by the public start methods before RunWorkerAsync, so it always
            // matches the operation just started; None does no work.
            switch (this.workMode)
            {
                case WorkMode.LoadData:
                    this.ProcessLoadData(e);
                    break;

                case WorkMode.SaveData:
                    this.ProcessSaveData(e);
                    break;

                case WorkMode.SaveDataAs:
                    this.ProcessSaveDataAs(e);
                    break;

                default:
                    break;
            }
        }

        /// <summary>
        /// Process load the data from the menu text file
        /// </summary>
        /// <param name="e">The event parameters that contain the input and output data</param>
        protected virtual void ProcessLoadData(DoWorkEventArgs e)
        {
        }

        /// <summary>
        /// Process save the data to the menu text file
        /// </summary>
        /// <param name="e">The event parameters that contain the input and output data</param>
        protected virtual void ProcessSaveData(DoWorkEventArgs e)
        {
        }

        /// <summary>
        /// Process save the data to the menu text file with a new name
        /// </summary>
        /// <param name="e">The event parameters that contain the input and output data</param>
        protected virtual void ProcessSaveDataAs(DoWorkEventArgs e)
        {
        }

        /// <summary>
        /// A callback to notify when the worker progress changes
        /// </summary>
        /// <param name="sender">The event sender</param>
        /// <param name="e">The progress event parameters</param>
        private void OnReportProgress(object sender, ProgressChangedEventArgs e)
        {
            // test the user state first...
            string msg = e.UserState as string;
            // A string user state carries a message with percentage zero, sent by
            // SetProgressMessage; anything else is treated as a plain percentage out of 100, e.g.
            // 40 shows 40 of 100.
            if (msg == null)
            {
                this.ViewInstance.SetProgress(e.ProgressPercentage, 100);
            }
            else
            {
                this.ViewInstance.SetProgressMessage(msg);
            }
        }

        /// <summary>
        /// A callback to notify when the worker is completed
        /// </summary>
        /// <param name="sender">The event sender</param>
        /// <param name="e">The event parameters that might contain the output data</param>
        private void OnWorkCompleted(object sender, RunWorkerCompletedEventArgs e)
        {
            // The cancel flag on the file is cleared first so the next operation does not start
            // already cancelled, whatever the outcome of this one.
            this.ResetMenuFileCancel();
            // An error takes precedence over cancellation and over the mode-specific completion,
            // which then never runs; the editor stays hidden.
            if (e.Error != null)
            {
                // need to log exception detail...
                EventLogger.Instance.WriteException(e.Error);
                string errMessage = this.GetErrorMessage();
                this.EndProgress(errMessage, false);
                return;
            }

            if (e.Cancelled)
            {
                this.EndProgress(LanguageResources.GetString("OperationAborted"), false);
                return;
            }

            // workMode is not reset to None here, so GetErrorMessage and a later run still see the
            // last operation until a new one starts.
            switch (this.workMode)
            {
                case WorkMode.LoadData:
                    this.CompleteLoadData(e);
                    break;

                case WorkMode.SaveData:
                    this.CompleteSaveData(e);
                    break;

                case WorkMode.SaveDataAs:
                    this.CompleteSaveDataAs(e);
                    break;
                default:
                    break;
            }
        }

        /// <summary>
        /// Complete load the data from the menu text file
        /// </summary>
        /// <param name="e">The event parameters that contain the output data</param>
        protected virtual void CompleteLoadData(RunWorkerCompletedEventArgs e)
        {
        }

        /// <summary>
        /// Complete save the data to the menu text file
        /// </summary>
        /// <param name="e">The event parameters that contain the output data</param>
        protected virtual void CompleteSaveData(RunWorkerCompletedEventArgs e)
        {
        }

        /// <summary>
        /// Complete save the data to the menu text file with a new name
        /// </summary>
        /// <param name="e">The event parameters that contain the output data</param>
        protected virtual void CompleteSaveDataAs(RunWorkerCompletedEventArgs e)
        {
        }

        /// <summary>
        /// Gets the error message
        /// </summary>
        /// <returns>The error message for the current work operation</returns>
        private string GetErrorMessage()
        {
            // The message matches the failed operation: reading for load, writing for both save
            // modes.
            switch (this.workMode)
            {
                case WorkMode.LoadData:
                    return LanguageResources.GetString("CannotReadFile");
                case WorkMode.SaveData:
                case WorkMode.SaveDataAs:
                    return LanguageResources.GetString("CannotWriteFile");
                default:
                    return LanguageResources.GetString("OperationFail");
            }
        }
        #endregion Private Methods for Worker

        #region Public APIs
        /// <summary>
        /// Start loads the data from the menu text file
        /// </summary>
        public void LoadData()
        {
            // Starting while busy would make RunWorkerAsync throw, so a second request is silently
            // dropped.
            if (this.IsWorking)
            {
                // something is already running
                return;
            }

            // keep track the view in the file...
            this.FilesManager.OpenFiles.Add(this.FileProxy, this.ViewInstance as System.Windows.Forms.Form);

            // to be sure to enable all buttons...
            this.DataFacade.BroadcastSelection();
            // Progress is started and the mode set before RunWorkerAsync so OnDoWork reads the
            // right mode.
            this.StartProgress(string.Format("{0}...", LanguageResources.GetString("Loading")));
            this.workMode = WorkMode.LoadData;
            this.worker.RunWorkerAsync();
        }

        /// <summary>
        /// Starts save the data to the menu text file
        /// </summary>
        public void SaveData()
        {
            if (this.IsWorking)
            {
                // something is already running
                return;
            }

            this.StartProgress(string.Format("{0}...", LanguageResources.GetString("Saving")));
            this.workMode = WorkMode.SaveData;
            this.worker.RunWorkerAsync();
        }

        /// <summary>
        /// Start save the data to the menu text file with a new name
        /// </summary>
        /// <param name="fileName">The new file path name</param>
        /// <param name="fileDescription">The new file object description</param>
        public void SaveDataAs(string fileName, string fileDescription)
        {
            if (this.IsWorking)
            {
                // something is already running
                return;
            }

            this.StartProgress(string.Format("{0}...", LanguageResources.GetString("Saving")));
            // The description is stored before starting so ProcessSaveDataAs can read it on the
            // worker thread; the file name travels as the worker argument.
            this.workMode = WorkMode.SaveDataAs;
            this.UserFileDescription = fileDescription;
            this.worker.RunWorkerAsync(fileName);
        }

        /// <summary>
        /// Closes the presenter and releases its resources
        /// </summary>
        public void Close()
        {
            this.Dispose(true);
        }

        /// <summary>
        /// Marks the item so it is drawn in red, and flags the whole view as modified.
        /// </summary>
        public virtual void SetLabel(MenuTextDocumentItem item)
        {
            item.IsModified = true;
            this.ViewInstance.MarkAsModified(true);
        }
        #endregion Public APIs
        #region Code shareable by others

        #region Worker APIs
        /// <summary>
        /// Starts the progress
        /// </summary>
        /// <param name="message">The message associate to the progress started</param>
        protected void StartProgress(string message)
        {
            // The view is disabled with the editor hidden while work runs; EndProgress re-enables
            // it.
            this.ViewInstance.SetViewState(false, message, false);
            this.ViewInstance.SetProgress(0, 100);
        }

        /// <summary>
        /// Terminates the progress
        /// </summary>
        /// <param name="message">The message associate to the progress terminated</param>
        /// <param name="showEditor">A flag to indicate the show the editor or not</param>
        protected void EndProgress(string message, bool showEditor)
        {
            this.ViewInstance.SetViewState(showEditor, message, true);
        }

        /// <summary>
        /// Update worker progress
        /// </summary>
        /// <param name="progressPercentage">The progress percentage</param>
        protected void ReportProgress(int progressPercentage)
        {
            // ReportProgress is guarded because calling it on a worker that is not running throws.
            if (this.IsWorking)
            {
                this.worker.ReportProgress(progressPercentage);
            }
        }

        /// <summary>
        /// Update the progress message
        /// </summary>
        /// <param name="message">The progress message</param>
        protected void SetProgressMessage(string message)
        {
            if (this.IsWorking)
            {
                // Percentage zero is sent with the message; OnReportProgress shows only the
                // message for such reports.
                this.worker.ReportProgress(0, message);
            }
        }

        /// <summary>
        /// Cancel the work being done by the background worker
        /// </summary>
        public virtual void CancelWork()
        {
            // just trying to cancel the work being done by the background worker...
            // CancellationPending may be set to true...
            this.worker.CancelAsync();
        }

        /// <summary>
        /// Reset the cancel flag in the menu file
        /// </summary>
        protected void ResetMenuFileCancel()
        {
            if (this.MenuTextFile != null)
            {
                this.MenuTextFile.ResetCancel();
            }
        }

        /// <summary>
        /// Highlights the related element in the explorer
        /// </summary>
        internal void SelectRelatedElement()
        {
            // External files have no element in the explorer, so nothing is selected for them.
            if (this.FileProxy == null || this.FileProxy is IExternalFileProxy)
            {
                return;
            }

            this.DataFacade.SelectedElement = this.FileProxy;
        }
        #endregion Worker APIs

        #region IDisposable Implementation
        /// <summary>
        /// Releases all resources used by this instance
        /// </summary>
        /// <param name="dispose">A flag to indicate the dispose operation is called by death or by user</param>
        protected override void Dispose(bool dispose)
        {
            if (this.isDisposed == false)
            {
                // Managed cleanup only runs on an explicit dispose; isDisposed keeps a second call
                // from running it again.
                if (dispose)
                {
                    // cancel pending job in the background...
                    // releases all resources used by the class
                    this.CleanUpWorker();

                    // remove open file list...
                    if (this.FilesManager != null && this.FileProxy != null)
                    {
                        // The view was registered under this proxy in LoadData; broadcasting
                        // afterwards refreshes button states.
                        this.FilesManager.OpenFiles.Remove(this.FileProxy);
                        this.DataFacade.BroadcastSelection();
                    }

                    // menu text file
                    if (this.MenuTextFile != null)
                    {
                        // The worker has already finished above, so the file is not disposed while
                        // still in use.
                        this.MenuTextFile.Dispose();
                    }
                }

                this.isDisposed = true;
            }

            base.Dispose(dispose);
        }

        /// <summary>
        /// Cleans up the BackgroundWorker
        /// </summary>
        protected void CleanUpWorker()
        {
            // The worker is stopped and drained before disposal so completion handlers do not run
            // on a disposed presenter.
            if (this.worker != null)
            {
                // cancel pending job in the background...
                if (this.worker.IsBusy)
                {
                    // to cancel as soon as possible...
                    this.worker.CancelAsync();

                    // waits for Work Complete...
                    while (this.worker.IsBusy)
                    {
                        // Pumping messages lets RunWorkerCompleted be delivered on this UI thread;
                        // without it IsBusy would never turn false and the loop would hang.
                        System.Windows.Forms.Application.DoEvents();
                    }
                }

                // releases all resources used by the class
                this.worker.Dispose();
            }
        }
        #endregion IDisposable Implementation
        #endregion
    }
}
