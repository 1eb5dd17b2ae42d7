/*
 * Wraps a BackgroundWorker so that subclasses put their work in OnDoWork and report text, progress
 * and a final status through events. RunWorkerAsync starts the work on a pool thread, which raises
 * OnWorking and then OnDoWork. Completion then calls OnRunWorkerCompleted, raises OnWorked and
 * publishes a closing message chosen from Canceled and Status. Cancel and the ChoiceResult setter
 * come from another thread and meet the worker through the volatile flags and a ManualResetEvent,
 * which WaitForUserChoice blocks on. Dispose closes that event and the worker.
 */
using System;
using System.ComponentModel;
using System.Threading;
using System.Windows.Forms;
using CommonsLib.Properties;

namespace CommonsLib.BackgroundOperation
{
    public class BackgroundOperation : IBackgroundOperation, IDisposable
    {
        private bool disposed = false;
        private BackgroundWorker mInternalWorker = null;
        /// <summary>
        /// Returns false and keeps the current worker while it is busy; otherwise builds a fresh
        /// worker wired to the two internal handlers. No ProgressChanged handler is attached, so
        /// progress reaches listeners only through BroadcastEventOnProgressReport.
        /// </summary>
        private bool InitInternalWorker()
        {
            if (mInternalWorker != null)
                if (mInternalWorker.IsBusy)
                    return false;

            mInternalWorker = new BackgroundWorker();
            mInternalWorker.DoWork += new DoWorkEventHandler(OnInternalWorkerDoWork);
            mInternalWorker.RunWorkerCompleted += new RunWorkerCompletedEventHandler(OnInternalWorkerRunWorkerCompleted);
            mInternalWorker.WorkerReportsProgress = true;
            mInternalWorker.WorkerSupportsCancellation = true;
            return true;
        }

        /// <summary>
        /// Created unsignaled; WaitForUserChoice resets it and blocks on it until ChoiceResult is
        /// set or Cancel is called.
        /// </summary>
        private ManualResetEvent mChoiceEvent = null;
        private DialogResult mChoiceResult = DialogResult.None;
        public DialogResult ChoiceResult
        {
            get { return mChoiceResult; }
            // The value is stored before Set so the thread released in WaitForUserChoice reads the
            // new choice and not an earlier one.
            set
            {
                mChoiceResult = value;
                mChoiceEvent.Set();
            }
        }

        /// <summary>
        /// Volatile because Cancel writes it on the calling thread while worker code polls it.
        /// </summary>
        private volatile bool mCanceled = false;
        public bool Canceled
        {
            get { return mCanceled; }
            protected set { mCanceled = value; }
        }

        /// <summary>
        /// When true, a run that was not canceled ends without the closing status message.
        /// </summary>
        private volatile bool mSuppressOperationComplete = false;
        public bool SuppressOperationComplete
        {
            get { return mSuppressOperationComplete; }
            protected set { mSuppressOperationComplete = value; }
        }

        string mMessage;
        /// <summary>
        /// Holds the text of the latest ChangeMessage call, whichever overload was used.
        /// </summary>
        public string Message
        {
            get
            {
                return mMessage;
            }
        }

        #region | Constructors |
        public BackgroundOperation()
        {
            mSuppressOperationComplete = false;

            InitInternalWorker();

            mChoiceResult = DialogResult.None;
            mChoiceEvent = new ManualResetEvent(false);
        }
        #endregion

        #region | State manipulation methods |
        /// <summary>
        /// CancelAsync only raises CancellationPending, so OnDoWork must check it and return. The
        /// cancel hooks and OperationCanceled run at once on the caller's thread. Set comes last,
        /// so a worker blocked in WaitForUserChoice wakes, sees CancellationPending and returns
        /// Cancel.
        /// </summary>
        public void Cancel()
        {
            mChoiceResult = DialogResult.Cancel;
            mCanceled = true;
            mInternalWorker.CancelAsync();
            OnInternalRunWorkerCanceled();
            mChoiceEvent.Set();
        }
        #endregion

        #region | Events |
        public event EventHandler<BackgroundMessageEventArgs> MessageChanged;
        public event EventHandler<BackgroundChoiceEventArgs> WaitingForUserChoice;
        public event EventHandler OperationCanceled;
        public event DoWorkEventHandler OnWorking;
        public event RunWorkerCompletedEventHandler OnWorked;
        public event ProgressChangedEventHandler OnProgressChanged;
        #endregion

        #region | Internal event handling |
        private bool mIsCompleted = false;

        /// <summary>
        /// Runs on the worker thread. An exception from OnDoWork sets Status to Error and is not
        /// rethrown, so the completion args carry no Error for it.
        /// </summary>
        private void OnInternalWorkerDoWork(object sender, DoWorkEventArgs e)
        {
            mIsCompleted = false;

            try
            {
                BroadcastEventOnWorking(e);

                OnDoWork(e);
            }
            catch (Exception exc)
            {
                Status = BackgroundOperationStatus.Error;

            }
        }

        /// <summary>
        /// Runs where BackgroundWorker raises completion, which is the starting thread's
        /// synchronization context when one exists. Canceled takes precedence over Status when the
        /// closing message is picked.
        /// </summary>
        private void OnInternalWorkerRunWorkerCompleted(object sender, RunWorkerCompletedEventArgs e)
        {
            try
            {
                OnRunWorkerCompleted(e);

                BroadcaseEventOnWorked(e);

                if (Canceled)
                {
                    string message = string.Format("{0}.", Resources.OperationAborted);
                    ChangeMessage(message);
                }
                else if (!mSuppressOperationComplete)
                {
                    // Warning and error endings pass referDetails as true; a plain success passes
                    // only isStatusMessage.
                    if (Status == BackgroundOperationStatus.SuccessWithWarning || Status == BackgroundOperationStatus.Error)
                    {
                        ChangeMessage(StatusMessage, true, true);
                    }
                    else
                    {
                        ChangeMessage(StatusMessage, true);
                    }
                }
                return;
            }
            catch (Exception ex)
            {
                return;
            }
            finally
            {
                // Set in finally so IsCompleted can turn true even if a hook or handler throws.
                mIsCompleted = true;
            }
        }


        /// <summary>
        /// The pending message goes out before the hooks run, so listeners see it even if a hook
        /// throws; each hook has its own try so a failing override does not stop OperationCanceled.
        /// </summary>
        private void OnInternalRunWorkerCanceled()
        {
            ChangeMessage(string.Format("{0}...", Resources.AbortPending));
            try
            {
                OnRunWorkerCanceled();
            }
            catch (Exception ex) { }

            try
            {
                if (OperationCanceled != null)
                    OperationCanceled(this, EventArgs.Empty);
            }
            catch (Exception ex) { }
        }
        #endregion

        #region | Event Broadcasting |
        /// <summary>
        /// A throwing OnWorking subscriber marks the run as Error, but OnDoWork still runs
        /// afterwards.
        /// </summary>
        private void BroadcastEventOnWorking(DoWorkEventArgs e)
        { 
            try
            {
                if (OnWorking != null)
                    OnWorking(this, e);
            }
            catch (Exception ex)
            { 
                Status = BackgroundOperationStatus.Error;

            }
        }

        private void BroadcaseEventOnWorked(RunWorkerCompletedEventArgs e)
        {
            try
            {
                if (OnWorked != null)
                    OnWorked(this, e);
            }
            catch (Exception ex)
            {

            }
        }

        /// <summary>
        /// Raised directly on the calling thread, usually the worker thread, not marshalled through
        /// BackgroundWorker.
        /// </summary>
        private void BroadcastEventOnProgressReport(int percentProgress)
        {
            try
            {
                if (OnProgressChanged != null)
                    OnProgressChanged(this, new ProgressChangedEventArgs(percentProgress, null));
            }
            catch (Exception ex)
            {
            }
        }
        #endregion


        #region | Main Methods |
        protected virtual void OnRunWorkerCanceled()
        { 
        
        }
        protected virtual void OnDoWork(DoWorkEventArgs e)
        {

        }
        protected virtual void OnRunWorkerCompleted(RunWorkerCompletedEventArgs e)
        {

        }

        #endregion


        #region | Helper Methods |
        protected void ChangeMessage(string value, MessageBoxIcon icon)
        {
            mMessage = value;
            if (MessageChanged != null)
                MessageChanged(this, new BackgroundMessageEventArgs(value, icon));
        }
        protected void ChangeMessage(string value)
        {
            mMessage = value;
            if (MessageChanged != null)
                MessageChanged(this, new BackgroundMessageEventArgs(value));
        }
        protected void ChangeMessage(string value, bool isStatusMessage)
        {
            mMessage = value;

            if (MessageChanged != null)
                MessageChanged(this, new BackgroundMessageEventArgs(value, isStatusMessage));
        }
        protected void ChangeMessage(string value, bool isStatusMessage, bool referDetails)
        {
            mMessage = value;

            if (MessageChanged != null)
                MessageChanged(this, new BackgroundMessageEventArgs(value, isStatusMessage, referDetails));
        }
        /// <summary>
        /// Raises MessageChanged once per string, so Message ends up holding the last one; an empty
        /// array raises nothing and leaves Message as it was.
        /// </summary>
        protected void ChangeMessages(string[] values, MessageBoxIcon icon)
        {
            foreach (string s in values)
                ChangeMessage(s, icon);
        }

        protected void ChangeMessages(string[] values)
        {
            foreach (string s in values)
                ChangeMessage(s);
        }

        /// <summary>
        /// Blocks the calling thread, so it belongs in OnDoWork and not on the thread that answers.
        /// Reset comes first so an earlier Set does not end the wait at once. A handler that sets
        /// ChoiceResult during the event still works, because its Set follows the Reset. Something
        /// must set ChoiceResult or call Cancel, or WaitOne does not return.
        /// </summary>
        protected DialogResult WaitForUserChoice(string message, BackgroundChoiceButtons buttons)
        {
            mChoiceEvent.Reset();
            ChangeMessage(message);
            if (WaitingForUserChoice != null)
                WaitingForUserChoice(this, new BackgroundChoiceEventArgs(buttons));
            mChoiceEvent.WaitOne();

            // After Cancel the result is forced to Cancel, even if a choice was set between the
            // wake and this check.
            if (CancellationPending)
                mChoiceResult = DialogResult.Cancel;

            return ChoiceResult;
        }
        #endregion



        public bool IsBusy
        {
            get 
            {
                // Returns false instead of throwing once Dispose has cleared the worker.
                if (mInternalWorker == null)
                    return false;
                return mInternalWorker.IsBusy; 
            }
        }

        public bool CancellationPending
        {
            get 
            {
                if (mInternalWorker == null)
                    return false;

                return mInternalWorker.CancellationPending; 
            }
        }

        /// <summary>
        /// BackgroundWorker throws when started while busy; the catch turns a second start during a
        /// run into a no-op.
        /// </summary>
        public void RunWorkerAsync()
        {
            try
            {
                if (mInternalWorker != null)
                    mInternalWorker.RunWorkerAsync();
            }
            catch (Exception ex)
            {
            }
        }

        /// <summary>
        /// Clamps first, so 150 becomes 100 and -5 becomes 0. The worker is only told when busy,
        /// but the finally block broadcasts the clamped value in every case.
        /// </summary>
        public void ReportProgress(int percentProgress)
        {
            try
            {
                if (percentProgress < 0) percentProgress = 0;
                if (percentProgress > 100) percentProgress = 100;

                if (mInternalWorker != null)
                        if (mInternalWorker.IsBusy)
                        {
                            if (!mInternalWorker.WorkerReportsProgress)
                                mInternalWorker.WorkerReportsProgress = true;

                            mInternalWorker.ReportProgress(percentProgress);
                        }
                return;
            }
            catch (Exception ex)
            {
                return;
            }
            finally
            {
                BroadcastEventOnProgressReport(percentProgress);
            }
        }

        public bool IsCompleted
        {
            get
            {
                // Needs both the worker idle and the completion handler finished; before the first
                // run mIsCompleted is false, so this stays false.
                return (!mInternalWorker.IsBusy && mIsCompleted);
            }
        }

        /// <summary>
        /// Starts as Success, so a run that never sets Status reports success.
        /// </summary>
        private BackgroundOperationStatus mStatus = BackgroundOperationStatus.Success;

        public BackgroundOperationStatus Status
        {
            get { return mStatus; }
            protected set { mStatus = value; }
        }

        /// <summary>
        /// Warnings count as success here but as errors in HasErrors; any value outside the three
        /// listed cases reads as not succeeded.
        /// </summary>
        public bool Succeeded
        {
            get
            {
                switch (Status)
                {
                    case BackgroundOperationStatus.Success:
                    case BackgroundOperationStatus.SuccessWithWarning:
                        return true;
                    case BackgroundOperationStatus.Error:
                        return false;
                }
                return false;
            }
            // Setting true resets Status to Success and false sets Error, which drops a
            // SuccessWithWarning state.
            protected set { if (value) Status = BackgroundOperationStatus.Success; else Status = BackgroundOperationStatus.Error; }
        }

        public bool HasErrors
        {
            get
            {
                switch (Status)
                {
                    case BackgroundOperationStatus.Success:
                        return false;
                    case BackgroundOperationStatus.SuccessWithWarning:
                    case BackgroundOperationStatus.Error:
                        return true;
                }
                return true;

            }
        }

        /// <summary>
        /// Values other than the three known ones fall to the unknown-problem text.
        /// </summary>
        public string StatusMessage
        {
            get
            {
                string result = string.Empty;

                switch (Status)
                {
                    case BackgroundOperationStatus.Success:
                        result = string.Format("{0}.", Resources.OperationSuccessful);
                        break;
                    case BackgroundOperationStatus.SuccessWithWarning:
                        result = string.Format("{0}.", Resources.OperationEndedWithOneOrMoreWarnings);
                        break;
                    case BackgroundOperationStatus.Error:
                        result = string.Format("{0}.", Resources.OperationFailed);
                        break;
                    default:
                         result = string.Format("{0}.", Resources.UnknownProblemOccured);
                        break;
                }


                return result;
            }
        }

        public MessageBoxIcon StatusIcon
        {
            get
            {
                // A canceled run shows Exclamation whatever Status holds.
                if (Canceled)
                {
                    return MessageBoxIcon.Exclamation;
                }

                switch (Status)
                {
                    case BackgroundOperationStatus.Success:
                        return MessageBoxIcon.Information;
                    case BackgroundOperationStatus.SuccessWithWarning:
                        return MessageBoxIcon.Exclamation;
                    case BackgroundOperationStatus.Error:
                    default:
                        return MessageBoxIcon.Error;
                }
            }
        }

        private bool mSkipChoice = false;
        public bool SkipChoice
        {
            get { return mSkipChoice; }
            set { mSkipChoice = value; }
        }

        /// <summary>
        /// Meant for use before a rerun; it sets Status to Success through the Succeeded setter but
        /// leaves mIsCompleted, Message and ChoiceResult unchanged.
        /// </summary>
        public void InitCanceledAndSucceededFlags()
        {
            Canceled = false;
            Succeeded = true;
        }

        /// <summary>
        /// The disposed flag makes repeated calls harmless; the event and worker are cleared only
        /// on the disposing path.
        /// </summary>
        protected virtual void Dispose(bool disposing)
        {
            if (disposed)
                return;

            if (disposing) //If we are disposing equal to true 
            {
                if (mChoiceEvent!=null)
                {
                    mChoiceEvent.Close();
                    mChoiceEvent = null;
                }

                if (mInternalWorker!=null)
                {
                    mInternalWorker.Dispose();
                    mInternalWorker = null;
                }
            }

            disposed = true;
        }

        public void Dispose()
        {
            Dispose(true);

            GC.SuppressFinalize(this);
        }
    }
}
