/*
 * Runs a cancellable background job that reports progress and can pause partway to ask the user a
 * yes-or-no question. The worker thread calls WaitForUserChoice, which publishes a message, raises
 * WaitingForUserChoice and blocks on a ManualResetEvent. The UI side answers by setting
 * ChoiceResult, or ends the wait with Cancel. Cancel raises Cancelling, requests cancellation and
 * wakes a blocked worker. After cancellation the answer is always false. Every message change is
 * logged and raised as MessageChanged.
 */
using System;
using System.ComponentModel;
using System.Threading;
using TORVATRA.Logger;
using TORVATRA.Driver.Workers.Interface;

namespace TORVATRA.Driver.Workers.Interface
{
    public class BackgroundOperation : BackgroundWorker, IBackgroundOperation
    {
        #region Protected Members

        /// <summary>
        /// Only read in this class; protected so derived workers can set the value that Result
        /// exposes.
        /// </summary>
        protected bool mResult;

        protected bool mCanceled;

        /// <summary>
        /// WaitForUserChoice overwrites this with false whenever cancellation is pending after the
        /// wait.
        /// </summary>
        protected bool mChoiceResult = false;

        protected string mMessage;

        /// <summary>
        /// Starts unsignaled. It is signaled by the ChoiceResult setter and by cancellation, and
        /// reset at the start of each WaitForUserChoice.
        /// </summary>
        private ManualResetEvent mChoiceEvent;

        #endregion // Protected Members

        #region Constructor

        public BackgroundOperation()
            : base()
        {
            mChoiceEvent = new ManualResetEvent(false);

            // BackgroundWorker throws InvalidOperationException from ReportProgress and
            // CancelAsync unless these two flags are on, so both are enabled for every operation.
            this.WorkerReportsProgress = true;
            this.WorkerSupportsCancellation = true;
        }

        #endregion // Constructor

        #region Public Properties

        public bool Result
        {
            get { return mResult; }
        }

        public bool ChoiceResult
        {
            get { return mChoiceResult; }
            set 
            { 
                mChoiceResult = value;
                // Setting a choice wakes a worker blocked in WaitForUserChoice; each wait resets
                // the event first, so it blocks for the new choice.
                mChoiceEvent.Set();
            }
        }

        public string Message
        {
            get { return mMessage; }
            // Going through ChangeMessage means each assignment is also logged and raised as
            // MessageChanged.
            protected set { ChangeMessage(value); }
        }

        #endregion // Public Properties

        #region Public Methods

        public void Cancel()
        {
            this.OnRunWorkerCanceled();
        }

        #endregion // Public Methods
        
        #region Public Events

        public event EventHandler Cancelling;

        public event EventHandler<MessageChangedEventArgs> MessageChanged;

        public event EventHandler WaitingForUserChoice;

        #endregion // Public Events

        #region Protected Methods

        /// <summary>
        /// Exceptions from Cancelling handlers are only logged at debug level. The finally block
        /// still requests cancellation and releases the choice wait, whether or not a handler
        /// failed.
        /// </summary>
        protected virtual void OnRunWorkerCanceled()
        {
            try
            {
                if(this.Cancelling != null)
                    this.Cancelling(this, EventArgs.Empty);
            }
            catch(Exception ex)
            {
                TORVATRALog.Debug(ex.ToString());
            }
            finally
            {
                CancelAsync();

                // A worker blocked in WaitForUserChoice wakes up, sees CancellationPending and
                // returns false.
                mChoiceEvent.Set();
            }
        }

        #endregion // Protected Methods

        #region Private Methods

        protected void ChangeMessage(string value)
        {
            mMessage = value;
            TORVATRALog.Info(mMessage);

            if (this.MessageChanged != null)
                this.MessageChanged(this, new MessageChangedEventArgs(mMessage));
        }

        protected bool WaitForUserChoice(string message)
        {
            // The cancellation check comes right after the reset. A cancel requested before the
            // wait began then leaves the event signaled, so WaitOne returns at once instead of
            // blocking.
            mChoiceEvent.Reset();
            if (this.CancellationPending)
                mChoiceEvent.Set();

            ChangeMessage(message);

            // Handlers get no payload; they read Message and answer by setting ChoiceResult.
            if (WaitingForUserChoice != null)
                WaitingForUserChoice.Invoke(this, EventArgs.Empty);

            // Blocks the worker thread with no timeout until ChoiceResult is set or the operation
            // is cancelled.
            mChoiceEvent.WaitOne();

            if (this.CancellationPending)
                mChoiceResult = false;

            return ChoiceResult;
        }

        #endregion // Private Methods

        #region IBackgroundOperation Members

        /// <summary>
        /// Explicit implementation that forwards the BackgroundWorker flag to callers holding only
        /// the interface.
        /// </summary>
        bool IBackgroundOperation.CancellationPending
        {
            get { return this.CancellationPending; }
        }

        #endregion
    }

    /// <summary>
    /// Immutable carrier for the text passed to MessageChanged handlers.
    /// </summary>
    public class MessageChangedEventArgs : EventArgs
    {
        #region Private Members

        private string mMessage;

        #endregion // Private Members        

        #region Public Properties

        public string Message
        {
            get { return mMessage; }
        }

        #endregion // Public Properties

        #region Constructor

        public MessageChangedEventArgs(string message)
        {
            mMessage = message;
        }

        #endregion // Constructor
    }
}
