using System;
using System.ComponentModel;
using System.Threading;
using System.Windows.Forms;
using Melrovex.Globalization;
using Studio.Logger;

namespace Studio.Data.Facade
{
    /// <summary>
    /// Manage backround operations based on procedures.
    /// </summary>
    public class BackgroundOperation:
        IBackgroundOperation, IDisposable
    {
        private BackgroundWorker mInternalWorker;
        private ManualResetEvent mChoiceEvent;
        private DialogResult mChoiceResult;
        private volatile bool mCanceled;
        private volatile bool mSuppressOperationComplete;
        private string mMessage;
        private bool mIsCompleted = false;
        private BackgroundOperationStatus mStatus;

        private bool mSkipChoice = false;

        /// <summary>
        /// Returns false and keeps the current worker while it is busy, so a running job is never
        /// replaced mid-flight.
        /// </summary>
        private bool InitInternalWorker()
        {
            if (mInternalWorker != null && mInternalWorker.IsBusy)
            {
                return false;
            }

            // A fresh worker is created on each successful call; the handlers are wired to this
            // instance only.
            mInternalWorker = new BackgroundWorker();
            mInternalWorker.DoWork += OnInternalWorkerDoWork;
            mInternalWorker.RunWorkerCompleted += OnInternalWorkerRunWorkerCompleted;
            mInternalWorker.WorkerReportsProgress = true;
            mInternalWorker.WorkerSupportsCancellation = true;

            return true;
        }

        #region Custom Events


        #region MessageChanged
        /// <summary>
        /// Occurs when the message changes
        /// </summary>
        public event EventHandler<BackgroundMessageEventArgs> MessageChanged;
        #endregion

        /// <summary>
        /// Orrcurs when the process awaits for a user choice
        /// </summary>
        public event EventHandler<BackgroundChoiceEventArgs> WaitingForUserChoice;

        /// <summary>
        /// Occurs when an operation has terminated because of a user cancellation
        /// </summary>
        public event EventHandler OperationCanceled;

        /// <summary>
        /// Occurs when the work starts on the background thread.
        /// </summary>
        public event DoWorkEventHandler OnWorking;

        /// <summary>
        /// Occurs when the work has completed.
        /// </summary>
        public event RunWorkerCompletedEventHandler OnWorked;

        /// <summary>
        /// Occurs when progress is reported.
        /// </summary>
        public event ProgressChangedEventHandler OnProgressChanged;
        #endregion

        #region Event Subcribers
        /// <summary>
        /// Wrap the DoWork event and forward it
        /// </summary>
        /// <param name="sender">The sender of the event.</param>
        /// <param name="e">The <see cref="DoWorkEventArgs"/> instance containing the event data.</param>
        private void OnInternalWorkerDoWork(object sender, DoWorkEventArgs e)
        {
            // Cleared here so IsCompleted stays false from the start of work until the completion
            // handler runs.
            this.mIsCompleted = false;
            try
            {
                BroadcastEventOnWorking(e);
                OnDoWork(e);
            }
            catch (Exception exception)
            {
                // Exceptions from subscribers or overrides are logged and swallowed; the operation
                // ends as failed, and e.Error stays null.
                EventLogger.Instance.WriteException(exception);
                Status = BackgroundOperationStatus.Error;
            }
        }

        /// <summary>
        /// Order matters: the override runs first (it may change Status, e.g. to
        /// SuccessWithWarning), then OnWorked, then the final status message is built from the
        /// updated Status.
        /// </summary>
        private void OnInternalWorkerRunWorkerCompleted(object sender, RunWorkerCompletedEventArgs e)
        {
            try
            {
                OnRunWorkerCompleted(e);
                BroadcaseEventOnWorked(e);

                // A cancelled run always ends with the cancelled text, even when
                // SuppressOperationComplete is set.
                if (Canceled)
                {
                    var message = string.Format(LanguageResources.CultureInformation, "{0}.", LanguageResources.GetString(StatusCancelledId));
                    // Report that the operation has been cancelled.
                    ChangeMessage(message);
                }

                else if (!mSuppressOperationComplete)
                {
                    // Warning and error outcomes ask the listener to point the user to the
                    // details.
                    if (this.Status == BackgroundOperationStatus.SuccessWithWarning ||
                        this.Status == BackgroundOperationStatus.Error)
                    {
                        ChangeMessage(StatusMessage, true, true);
                    }
                    else
                    {
                        ChangeMessage(StatusMessage, true);
                    }
                }
            }
            catch (Exception)
            {
            }
            finally
            {
                // Set in finally so IsCompleted turns true even if a handler above throws.
                mIsCompleted = true;
            }

        }

        /// <summary>
        /// Runs on the thread that called Cancel, not on the worker thread; overrides must tolerate
        /// that.
        /// </summary>
        private void OnInternalRunWorkerCanceled()
        {
            // Shows the pending-abort text before any cancellation handling, so the user sees it
            // even if the handlers below are slow.
            ChangeMessage(string.Format("{0}...", LanguageResources.GetString("AbortPending")));

            try
            {
                this.OnRunWorkerCanceled();
            }
            catch (Exception)
            {

            }

            try
            {
                // Announce the cancellation if someone was waiting for it.
                if (this.OperationCanceled != null)
                {
                    // Broadcast the event.
                    this.OperationCanceled(this, EventArgs.Empty);
                }
            }
            catch (Exception)
            {
            }
        }
        #endregion

        #region Broadcast Events
        /// <summary>
        /// Broadcasts the event on working.
        /// </summary>
        /// <param name="e">The <see cref="DoWorkEventArgs"/> instance containing the event data.</param>
        private void BroadcastEventOnWorking(DoWorkEventArgs e)
        {
            try
            {
                if (OnWorking != null)
                {
                    OnWorking(this, e);
                }

            }
            catch (Exception)
            {
            }
        }

        /// <summary>
        /// Broadcas the event OnWorked
        /// </summary>
        /// <param name="e">The <see cref="RunWorkerCompletedEventArgs"/> instance containing the event data.</param>
        private void BroadcaseEventOnWorked(RunWorkerCompletedEventArgs e)
        {
            try
            {
                if (OnWorked != null)
                {
                    OnWorked(this, e);
                }

            }
            catch (Exception)
            {
            }
        }

        /// <summary>
        /// Broadcasts the event on progress change.
        /// </summary>
        /// <param name="percentProgress">The percent progress.</param>
        private void BroadcastEventOnProgressReport(int percentProgress)
        {
            try
            {
                #region Progress change

                if (OnProgressChanged != null)
                {
                    OnProgressChanged(this, new ProgressChangedEventArgs(percentProgress, null));
                }
                #endregion

            }
            catch (Exception)
            {
            }
        }
        #endregion

        #region Overridables
        /// <summary>
        /// When overriden, called when the worker is canceled.
        /// </summary>
        /// <remarks>
        /// Add here any code that can safely be called from another thread.
        /// This is the only place where OnRunWorkerCanceled is called.
        /// </remarks>
        protected virtual void OnRunWorkerCanceled()
        {
        }

        /// <summary>
        /// When overriden, called when the worker is started.
        /// </summary>
        /// <param name="e"></param>
        protected virtual void OnDoWork(DoWorkEventArgs e)
        {
        }

        /// <summary>
        /// When overriden, called when the worker has finished.
        /// </summary>
        /// <param name="e"></param>
        protected virtual void OnRunWorkerCompleted(RunWorkerCompletedEventArgs e)
        {
        }
        #endregion Overridables

        #region Configuration
        /// <summary>
        /// Setting a result releases the worker blocked in WaitForUserChoice; setting it before the
        /// wait starts is lost, because the wait resets the event first.
        /// </summary>
        public DialogResult ChoiceResult
        {
            get { return mChoiceResult; }
            set
            {
                mChoiceResult = value;
                // Throws once Dispose has closed and cleared the event.
                mChoiceEvent.Set();
            }
        }

        /// <summary>
        /// Tell if the operation has been cancelled
        /// </summary>
        public bool Canceled
        {
            get { return mCanceled; }
            protected set { mCanceled = value; }
        }

        /// <summary>
        /// Suppress the standard "Operation complete" message.
        /// </summary>
        /// <value>Ignored if no message has been shown.</value>
        public bool SuppressOperationComplete
        {
            get { return mSuppressOperationComplete; }
            protected set { mSuppressOperationComplete = value; }
        }

        /// <summary>
        /// The message corresponding to the current status of this operation.
        /// </summary>
        /// <value>User-readable message depicting the current status.</value>
        public string Message
        {
            get { return mMessage; }
        }
        #endregion

#region Constructor

        public BackgroundOperation()
            : base()
        {
            mSuppressOperationComplete = false;
            // Création de l'objet interne;
            InitInternalWorker();
            mChoiceResult = DialogResult.None;
            mChoiceEvent = new ManualResetEvent(false);
        }
        #endregion


        #region Methods
        /// <summary>
        /// Cancels the tasks.
        /// </summary>
        public void Cancel()
        {
            // Order: the result and flag are set before the wait handle is released, so a worker
            // paused on a choice wakes up already seeing Cancel.
            mChoiceResult = DialogResult.Cancel;
            this.mCanceled = true;
            mInternalWorker.CancelAsync();
            // Raises the abort message and OperationCanceled synchronously, before the worker has
            // actually stopped.
            OnInternalRunWorkerCanceled();
            mChoiceEvent.Set();
        }
        #endregion

        #region ProtectedMethods
        /// <summary>
        /// Modifies the message and broadcasts the event MessageChanged
        /// </summary>
        /// <param name="value">The value.</param>
        protected void ChangeMessage(string value, MessageBoxIcon icon)
        {
            mMessage = value;
            if (MessageChanged != null)
            {
                MessageChanged(this, new BackgroundMessageEventArgs(value, icon));
            }
        }

        /// <summary>
        /// Modifies the message and broadcasts the event MessageChanged
        /// </summary>
        /// <param name="value"></param>
        protected void ChangeMessage(string value)
        {
            mMessage = value;
            if (MessageChanged != null)
            {
                MessageChanged(this, new BackgroundMessageEventArgs(value));
            }
        }

        protected void ChangeMessage(string value, bool isStatusMessage)
        {
            mMessage = value;
            if (MessageChanged != null)
            {
                MessageChanged(this, new BackgroundMessageEventArgs(value, isStatusMessage));
            }
        }

        protected void ChangeMessage(string value, bool isStatusMessage, bool referDetails)
        {
            mMessage = value;
            if (MessageChanged != null)
            {
                MessageChanged(this, new BackgroundMessageEventArgs(value, isStatusMessage, referDetails));
            }
        }

        /// <summary>
        /// Modfies all the messages and broadcasts eah event MessageChanged
        /// </summary>
        /// <param name="values"></param>
        protected void ChangeMessages(string[] values, MessageBoxIcon icon)
        {
            foreach (string value in values)
            {
                ChangeMessage(value, icon);
            }
        }

        /// <summary>
        /// Modfies all the messages and broadcasts eah event MessageChanged
        /// </summary>
        /// <param name="values"></param>
        protected void ChangeMessages(string[] values)
        {
            foreach (string value in values)
            {
                ChangeMessage(value, MessageBoxIcon.Information);
            }
        }

        /// <summary>
        /// Displays a message and waits for a user action 
        /// </summary>
        /// <param name="message"></param>
        /// <param name="buttons">the options offered to the user</param>
        /// <returns>the result of the user choice</returns>
        protected DialogResult WaitForUserChoice(string message, BackgroundChoiceButtons buttons, bool suppressMessage = false)
        {
            // Reset first so a signal left over from an earlier choice or cancel cannot release
            // this wait at once.
            mChoiceEvent.Reset();

            if (!suppressMessage)
                ChangeMessage(message);

            if (WaitingForUserChoice != null)
            {
                WaitingForUserChoice(this, new BackgroundChoiceEventArgs(buttons));
            }

            // Blocks the calling worker thread with no timeout until ChoiceResult is set or Cancel
            // is called; calling this on the UI thread would hang it.
            if (!CancellationPending)
                mChoiceEvent.WaitOne();

            // A cancellation overrides whatever button was chosen.
            if (CancellationPending)
                mChoiceResult = DialogResult.Cancel;

            return mChoiceResult;
        }
        #endregion

        #region IBackgroundOperation Members
        /// <summary>
        /// Required by IBackgroundOperation
        /// </summary>
        public bool IsBusy
        {
            get
            {
                if (mInternalWorker == null) return false;
                return mInternalWorker.IsBusy;
            }
        }

        public bool CancellationPending
        {
            get
            {
                if (mInternalWorker == null) return false;
                return mInternalWorker.CancellationPending;
            }
        }

        /// <summary>
        /// Does nothing if the worker is missing; a call while it is already busy throws inside and
        /// is swallowed.
        /// </summary>
        public void RunWorkerAsync()
        {
            try
            {
                if (this.mInternalWorker != null)
                {
                    this.mInternalWorker.RunWorkerAsync();
                }
            }
            catch (Exception)
            {
            }
        }

        /// <summary>
        /// Reports the progress.
        /// </summary>
        /// <param name="percentProgress">
        /// The percent progress, clamped between 0 and 100.
        /// </param>
        public void ReportProgress(int percentProgress)
        {
            try
            {
                // Clamped, e.g. -5 becomes 0 and 150 becomes 100, before both the worker report
                // and the broadcast.
                if (percentProgress < 0) percentProgress = 0;
                if (percentProgress > 100) percentProgress = 100;

                if ((mInternalWorker != null) && (mInternalWorker.IsBusy))
                {
                    // Guards against a worker whose progress flag was turned off, since
                    // ReportProgress throws when it is false.
                    if (!mInternalWorker.WorkerReportsProgress)
                    {
                        mInternalWorker.WorkerReportsProgress = true;
                    }
                    mInternalWorker.ReportProgress(percentProgress);
                }


            }
            catch (Exception)
            {

            }
            finally
            {
                #region Progress change advised

                // In finally so OnProgressChanged fires even when the worker is idle or reporting
                // fails; it is raised on the calling thread.
                BroadcastEventOnProgressReport(percentProgress);
                #endregion
            }
        }


        /// <summary>
        /// Return wherever the process completed all its job
        /// </summary>
        public bool IsCompleted
        {
            // Throws once Dispose has cleared the worker.
            get { return ((this.mInternalWorker.IsBusy == false) && (mIsCompleted)); }
        }

        /// <summary>
        /// Gets the BackgroundOperationStatus describing the status of the background worker.
        /// </summary>
        /// <value>
        /// One of the values in BackgroundOperationStatus.
        /// </value>
        public BackgroundOperationStatus Status
        {
            get { return mStatus; }
            protected set
            {
                mStatus = value;
            }
        }

        /// <summary>
        /// Gets a value indicating whether the process succeeded.
        /// </summary>
        /// <value>
        /// True when Status is Success or SuccessWithWarning.
        /// Setting it to true sets Status to Success, otherwise to Error.
        /// </value>
        public bool Succeeded
        {
            get
            {
                // Any status outside the three known values counts as failure.
                switch (Status)
                {
                    case BackgroundOperationStatus.Success:
                    case BackgroundOperationStatus.SuccessWithWarning:
                        return true;

                    case BackgroundOperationStatus.Error:
                    default:
                        return false;
                }
            }
            protected set
            {
                if (value)
                {
                    Status = BackgroundOperationStatus.Success;
                }
                else
                {
                    Status = BackgroundOperationStatus.Error;
                }
            }
        }

        /// <summary>
        /// Gets a value indicating whether the operation completed
        /// but reported errors or warnings while doing so.
        /// </summary>
        /// <value>
        /// False when Status equals Success, otherwise true.
        /// </value>
        public bool HasErrors
        {
            get
            {
                // Any status other than Success, including unknown values, counts as having
                // errors.
                switch (Status)
                {
                    case BackgroundOperationStatus.Success:
                        return false;

                    case BackgroundOperationStatus.SuccessWithWarning:
                    case BackgroundOperationStatus.Error:
                    default:
                        return true;
                }
            }
        }

        #region Status Messages
        /// <summary>
        /// Resource keys passed to LanguageResources; callers may swap them for operation-specific
        /// texts.
        /// </summary>
        private string mStatusCancelledId = "OperationAborted";
        public string StatusCancelledId
        {
            get { return mStatusCancelledId; }
            set { mStatusCancelledId = value; }
        }

        private string mStatusSuccessId = "OperationSuccess";
        public string StatusSuccessId
        {
            get { return mStatusSuccessId; }
            set { mStatusSuccessId = value; }
        }

        private string mStatusSuccessWithWarningId = "OperationEndedWithWarnings";
        public string StatusSuccessWithWarningId
        {
            get { return mStatusSuccessWithWarningId; }
            set { mStatusSuccessWithWarningId = value; }
        }

        private string mStatusErrorId = "OperationFail";
        public string StatusErrorId
        {
            get { return mStatusErrorId; }
            set { mStatusErrorId = value; }
        }

        /// <summary>
        /// Gets a message describing the current state of this task.
        /// </summary>
        public string StatusMessage
        {
            get
            {
                // Known statuses get a trailing period, e.g. key text "Done" becomes "Done.";
                // unknown statuses get the generic problem text without one.
                string result = string.Empty;
                switch (Status)
                {
                    case BackgroundOperationStatus.Success:
                        result = string.Format(LanguageResources.CultureInformation, "{0}.", LanguageResources.GetString(StatusSuccessId));
                        break;

                    case BackgroundOperationStatus.SuccessWithWarning:
                        result = string.Format(LanguageResources.CultureInformation, "{0}.", LanguageResources.GetString(StatusSuccessWithWarningId));
                        break;

                    case BackgroundOperationStatus.Error:
                        result = string.Format(LanguageResources.CultureInformation, "{0}.", LanguageResources.GetString(StatusErrorId));
                        break;

                    default:
                        result = LanguageResources.GetString("UnknownProblemOccurred");
                        break;
                }
                return result;
            }
        }

        public MessageBoxIcon StatusIcon
        {
            get
            {
                // Cancellation takes priority over Status, which is left unchanged by Cancel.
                if (Canceled)
                {
                    return MessageBoxIcon.Warning;
                }
                else
                {
                    switch (Status)
                    {
                        case BackgroundOperationStatus.Success:
                            return MessageBoxIcon.Information;

                        case BackgroundOperationStatus.SuccessWithWarning:
                            return MessageBoxIcon.Warning;

                        case BackgroundOperationStatus.Error:
                        default:
                            return MessageBoxIcon.Error;
                    }
                }
            }
        }
        #endregion

        public bool SkipChoice
        {
            get { return mSkipChoice; }
            set { mSkipChoice = value; }
        }

        /// <summary>
        /// Description:
        /// Initialize for the next operation.
        /// </summary>
        public void InitCanceledAndSucceededFlags()
        {
            this.Canceled = false;
            this.Succeeded = true;
        }
        #endregion

        #region IDisposable Implementation
        /// <summary>
        /// Override hook; runs before the event and worker are released.
        /// </summary>
        protected virtual void Dispose(bool disposing)
        {
        }

        public void Dispose()
        {
            try
            {
                Dispose(true);

                // Closing the event while a worker waits on a choice leaves that wait unreleased.
                if (mChoiceEvent != null)
                {
                    mChoiceEvent.Close();
                    mChoiceEvent = null;
                }
                if (mInternalWorker != null)
                {
                    mInternalWorker.Dispose();
                    mInternalWorker = null;
                }
            }
            finally
            {
                GC.SuppressFinalize(this);
            }
        }
        #endregion
    }
}
