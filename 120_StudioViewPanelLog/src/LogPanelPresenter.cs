/*
 * Keeps the log panel view filled from the application's EventLogger. A BackgroundWorker reloads
 * every entry, and between loads a live EntryWritten subscription inserts new entries one at a
 * time. A load detaches the live handler, has the view prepare, feeds it each entry, and on
 * completion applies the collected data and reattaches, so the subscription exists only between
 * loads. Changing any filter property or clearing the log starts such a load. Failures are
 * reported through localized message boxes or as an error row in the view.
 */
using System;
using System.ComponentModel;
using System.Diagnostics;
using System.Windows.Forms;

using Melrovex.Globalization;
using Studio.Infrastructure;
using Studio.Logger;
using Studio.MsgBox;
using Studio.View.Library;

namespace Studio.View.Panel.Log
{
    internal class LogPanelPresenter : GenericPresenter<ILogPanelView>
    {
        /// <summary>
        /// Setting any of the three filters stores the flag and then requests a reload through
        /// StartLoadOperation.
        /// </summary>
        public bool InformationVisible
        {
            get { return mShowInformation; }

            set
            {
                mShowInformation = value;
                StartLoadOperation();
            }
        }

        public bool WarningsVisible
        {
            get { return mShowWarning; }

            set
            {
                mShowWarning = value;
                StartLoadOperation();
            }
        }

        public bool ErrorsVisible
        {
            get { return mShowError; }

            set
            {
                mShowError = value;
                StartLoadOperation();
            }
        }

        private readonly object    classLock = typeof(LogPanelPresenter);
        private readonly BackgroundWorker mBackWorker = new BackgroundWorker();
        
        private bool mShowInformation;
        private bool mShowWarning;
        private bool mShowError;

        /// <summary>
        /// The initial filter flags are stored without starting a load; the worker is wired to
        /// LoadEvents and LoadEventsComplete and runs without progress reports or cancellation.
        /// </summary>
        public LogPanelPresenter(ILogPanelView view, bool infoVisible, bool warnVisible, bool errVisible) : base(view)
        {
            mShowInformation = infoVisible;
            mShowWarning = warnVisible;
            mShowError = errVisible;

            mBackWorker.DoWork += LoadEvents;
            mBackWorker.RunWorkerCompleted += LoadEventsComplete;

            mBackWorker.WorkerReportsProgress = false;
            mBackWorker.WorkerSupportsCancellation = false;
        }

        /// <summary>
        /// Runs on the worker thread. Live notifications are detached first, so OnEntryWritten
        /// cannot insert entries while the view is collecting. If the logger is null or has
        /// ErrorAppeared set, the view is still prepared but receives no entries.
        /// </summary>
        private void LoadEvents(object sender, DoWorkEventArgs e)
        {
            try
            {
                EventLoggerDetach();

                ViewInstance.PrepareToCollectInformation();
                EventLogger eventLog = EventLogger.Instance;
                if (eventLog != null && !eventLog.ErrorAppeared)
                {
                    foreach (EventLogEntry entry in eventLog.Entries)
                    {
                        ViewInstance.CollectInformation(entry);
                    }
                }
            }
            catch
            {
                // A failure is turned into Result true instead of being allowed to propagate, so
                // e.Error stays null and the completion handler shows the error box.
                e.Result = true;
            }
        }

        /// <summary>
        /// Runs after the worker finishes. The collected information is applied whether or not
        /// loading failed, and reattaching then restores the subscription that LoadEvents removed.
        /// </summary>
        private void LoadEventsComplete(object sender, RunWorkerCompletedEventArgs e)
        {
            if (e.Error == null && e.Result is bool && (bool)e.Result)
            {
                StudioMessageBox.Show(ServicesManager.Get<IApplicationController>().GetActiveForm(),
                                      LanguageResources.GetString("CannotLoadEventsFormStudioEventLogs"),
                                      LanguageResources.GetString("Error"),
                                      MessageBoxButtons.OK, MessageBoxIcon.Error);
            }

            ViewInstance.ApplyCollectedInformation();

            try
            {
                EventLoggerAttach();
            }
            catch
            {
                // If reattaching fails, the error appears as a row in the log itself rather than
                // in a second message box.
                ViewInstance.InsertEvent(LanguageResources.GetString("CannotLoadEventsFormStudioEventLogs"),
                                         EventLogEntryType.Error);
            }
        }

        /// <summary>
        /// If the view throws, this handler unsubscribes itself, so later entries do not reach the
        /// view until EventLoggerAttach runs again, for example after the next load.
        /// </summary>
        private void OnEntryWritten(object source, EntryWrittenEventArgs e)
        {
            try
            {
                if (ViewInstance != null)
                {
                    ViewInstance.InsertEvent(e.Entry);
                }
            }
            catch
            {
                EventLogger.Instance.EntryWritten -= OnEntryWritten;
            }
        }

        /// <summary>
        /// A request made while a load is running is dropped, not queued.
        /// </summary>
        public void StartLoadOperation()
        {
            if (!mBackWorker.IsBusy)
            {
                mBackWorker.RunWorkerAsync();
            }
        }

        /// <summary>
        /// Clears the underlying log, then reloads so that the view empties. Only a SystemException
        /// is caught; it is written back to the same log and also reported in a message box.
        /// </summary>
        public void StartClearOperation()
        {
            try
            {
                EventLogger.Instance.Clear();
                StartLoadOperation();
            }
            catch (SystemException ex)
            {
                EventLogger.Instance.WriteException(ex);
                StudioMessageBox.Show(ServicesManager.Get<IApplicationController>().GetActiveForm(),
                                      LanguageResources.GetString("TheEventLogWasNotClearedSuccessfully"),
                                      LanguageResources.GetString("Error"),
                                      MessageBoxButtons.OK, MessageBoxIcon.Error);
            }
        }

        /// <summary>
        /// The live handler is detached before the worker is disposed, and base.Dispose runs even
        /// if either step throws.
        /// </summary>
        protected override void Dispose(bool dispose)
        {
            try
            {
                if (dispose)
                {
                    EventLoggerDetach();

                    if (mBackWorker != null)
                    {
                        mBackWorker.Dispose();
                    }
                }
            }
            finally
            {
                base.Dispose(dispose);
            }
        }

        /// <summary>
        /// Subscribes before enabling events, so the first raised event already has a handler. Each
        /// call adds another subscription, so calls must pair with EventLoggerDetach.
        /// </summary>
        public void EventLoggerAttach()
        {
            EventLogger.Instance.EntryWritten += OnEntryWritten;
            EventLogger.Instance.EnableRaisingEvents = true;
        }

        public void EventLoggerDetach()
        {
            // Events are disabled before unsubscribing, which reverses the order used in
            // EventLoggerAttach.
            EventLogger.Instance.EnableRaisingEvents = false;
            EventLogger.Instance.EntryWritten -= OnEntryWritten;
        }
    }
}
