/*
 * Shows the progress of a wizard operation. A log4net appender sends Info-level and higher events
 * as time-stamped rows into the grid. Progress reports drive the progress bar, and a 40 ms timer
 * copies the latest status object into the status label. Log calls from other threads are
 * marshalled onto the UI thread with Invoke. Messages that arrive before the control has a window
 * handle wait in a queue and are written to the grid when the page is entered. The status value
 * and the queue are shared under one static lock.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data;
using System.Text;
using System.Windows.Forms;
using Melrovex.Globalization;
using log4net.Appender;
using log4net.Core;
using System.Globalization;
using TORVATRA.Logger;
using System.Collections.Concurrent;

namespace TORVATRA.Wizard.Pages.Others
{
    public partial class ProgressPage : TORVATRAPageBase
    {
        #region Nested classes

        /// <summary>
        /// Forwards log events to the page that created it; one instance is registered for each
        /// page constructed.
        /// </summary>
        internal class ReportAppender : AppenderSkeleton
        {
            private ProgressPage mPage;

            public ReportAppender(ProgressPage mPage)
            {
                this.mPage = mPage;
            }

            protected override void Append(LoggingEvent loggingEvent)
            {
                // Levels at or above Info (Info, Warn, Error and so on) pass and Debug is dropped;
                // the time is formatted with the invariant culture, e.g. 14:05:09.123.
                if (mPage != null && loggingEvent.Level.CompareTo(log4net.Core.Level.Info) >= 0)
                {
                    mPage.LogMessage(new DataGridViewTORVATRAMessage(loggingEvent.TimeStamp.ToString("HH:mm:ss.fff", System.Globalization.CultureInfo.InvariantCulture), loggingEvent.MessageObject.ToString()));
                }
            }
        }

        /// <summary>
        /// Holds one grid row: time text that is already formatted, and the message text.
        /// </summary>
        internal class DataGridViewTORVATRAMessage
        {
            private string timespan;
            private string message;

            public string Timespan
            {
                get
                {
                    return timespan;
                }
            }
            public string Message
            {
                get
                {
                    return message;
                }
            }

            public DataGridViewTORVATRAMessage(string timespan, string message)
            {
                this.message = message;
                this.timespan = timespan;
            }
        }

        #endregion

        /// <summary>
        /// Static, so every ProgressPage instance shares this lock; it guards both messagesToShow
        /// and userState.
        /// </summary>
        private static object lockObj = new object();
        /// <summary>
        /// The latest status object, written by Status and ProgressAndStatusEventArgs and read by
        /// the timer tick; only a string value is shown as text.
        /// </summary>
        private object userState;

        private delegate void LogMessageDelegate(DataGridViewTORVATRAMessage DMMMMessage);

        /// <summary>
        /// Holds messages logged while the control has no handle, until EnterPage writes them to
        /// the grid.
        /// </summary>
        private readonly Queue<DataGridViewTORVATRAMessage> messagesToShow = new Queue<DataGridViewTORVATRAMessage>();

        public ProgressPage()
        {
            mName = "OperationProgress";
            InitializeComponent();
            SetControlsTextInCurentLanguage();
            // Log events start reaching this page as soon as it is constructed, even before it is
            // shown.
            TORVATRALog.AddAppender(new ReportAppender(this));
        }

        /// <summary>
        /// Disposed pages drop the message. If a handle exists, a call from another thread is
        /// re-run synchronously on the UI thread, and any exception from Invoke is swallowed. If
        /// there is no handle, the message is queued.
        /// </summary>
        internal void LogMessage(DataGridViewTORVATRAMessage DMMMMessage)
        {
            if (IsDisposed)
            {
                return;
            }
            if (IsHandleCreated)
            {
                if (InvokeRequired)
                {
                    try
                    {
                        // Invoke blocks the logging thread until the UI thread has added the row.
                        Invoke(new LogMessageDelegate(this.LogMessage), new object[] { DMMMMessage });
                    }
                    catch
                    {
                    }
                }
                else
                {
                    int rowIndex = mHistoryDataGridView.Rows.Add(new object[] { DMMMMessage.Timespan, DMMMMessage.Message });
                    // With autoscroll on, the new row is scrolled into view and becomes the only
                    // selected row.
                    if (mAutoScrollCheckBox.Checked)
                    {
                        mHistoryDataGridView.FirstDisplayedScrollingRowIndex = rowIndex;
                        mHistoryDataGridView.ClearSelection();
                        mHistoryDataGridView.Rows[rowIndex].Selected = true;
                    }
                }
            }
            else
            {
                // Without a handle there is no UI thread to invoke on, so the message waits for
                // EnterPage.
                lock (lockObj)
                {
                    messagesToShow.Enqueue(DMMMMessage);
                }
            }
        }

        /// <summary>
        /// Overrides the designer texts with localized strings; called from the constructor and on
        /// every language change.
        /// </summary>
        private void SetControlsTextInCurentLanguage()
        {
            mDetailsHeader.Text = LanguageResources.GetString("Details");
            mTimeHeader.Text = LanguageResources.GetString("Time");

            label1.Text = LanguageResources.GetString("OperationLog");
            mStatusInfoLabel.Text = LanguageResources.GetString("Status");
            mStatusValueLabel.Text = LanguageResources.GetString("PleaseWait");
            mOperationInfoLabel.Text = LanguageResources.GetString("ProgressPageMainText");
            mAutoScrollCheckBox.Text = LanguageResources.GetString("Autoscroll");
        }

        public override void ChangeLanguage()
        {
            SetControlsTextInCurentLanguage();
            base.ChangeLanguage();
        }

        /// <summary>
        /// ResetPage clears the labels first. Setting Status to empty stores "" as userState, so
        /// the next tick shows the PleaseWait text. The queued messages are then written to the
        /// grid in arrival order.
        /// </summary>
        public override void EnterPage(string previous)
        {
            ResetPage();
            base.EnterPage(previous);
            PreviousVisible = false;
            Status = string.Empty;
            timerProgressAndStatus.Start();
            lock (lockObj)
            {
                while (messagesToShow.Count > 0)
                {
                    DataGridViewTORVATRAMessage DMMMMessage = messagesToShow.Dequeue();
                    int rowIndex = mHistoryDataGridView.Rows.Add(new object[] { DMMMMessage.Timespan, DMMMMessage.Message });
                    if (mAutoScrollCheckBox.Checked)
                    {
                        mHistoryDataGridView.FirstDisplayedScrollingRowIndex = rowIndex;
                        mHistoryDataGridView.ClearSelection();
                        mHistoryDataGridView.Rows[rowIndex].Selected = true;
                    }
                }
                messagesToShow.Clear();
            }
        }

        /// <summary>
        /// Stopping the timer freezes the status label until the page is entered again.
        /// </summary>
        public override void LeavePage()
        {
            base.LeavePage();
            timerProgressAndStatus.Stop();
            Status = string.Empty;
        }

        /// <summary>
        /// Picks the next page from the previous one. For example, "ImportSelectFile" leads to
        /// "ImportSelectMode". With no previous page, any command-line argument ending in .cdm
        /// (case-insensitive) leads to "AddSelectLanguage", and otherwise to "Welcome". Any other
        /// previous page is returned as the next page.
        /// </summary>
        public override string Next
        {
            get
            {
                if (Previous.Equals("ImportSelectFile"))
                {
                    return "ImportSelectMode";
                }
                else if (Previous.Equals("AddSelectSource"))
                {
                    return "AddSelectLanguage";
                }
                else if (string.IsNullOrEmpty(Previous))
                {
                    string[] args = Environment.GetCommandLineArgs();
                    foreach (string arg in args)
                    {
                        if (arg.EndsWith(".cdm", StringComparison.InvariantCultureIgnoreCase))
                        {
                            return "AddSelectLanguage";
                        }

                    }
                    return "Welcome";
                }
                return Previous;
            }
        }

        public override void ResetPage()
        {
            mProgressBar.Value = 0;
            mStatusValueLabel.Text = string.Empty;
            mOperationInfoLabel.Text = string.Empty;
        }

        /// <summary>
        /// A negative percentage goes to ProgressMax and switches the bar to marquee. A
        /// non-negative one goes to ProgressPercentage, so 40 sets the value to 40, capped at
        /// Maximum. UserState is stored even when it is null, and a null value makes the tick leave
        /// the label unchanged.
        /// </summary>
        public System.ComponentModel.ProgressChangedEventArgs ProgressAndStatusEventArgs
        {
            set
            {
                lock (lockObj)
                {
                    if (value == null)
                    {
                        return;
                    }

                    if (value.ProgressPercentage < 0)
                    {
                        ProgressMax = value.ProgressPercentage;
                    }
                    else
                    {
                        ProgressPercentage = value.ProgressPercentage;
                    }
                    userState = value.UserState;
                }
            }
        }

        /// <summary>
        /// A negative value only switches the bar to marquee and keeps Maximum. A non-negative
        /// value switches back to blocks and sets Maximum to it.
        /// </summary>
        public int ProgressMax
        {
            get
            {
                return mProgressBar.Maximum;
            }

            set
            {
                if (value < 0)
                {
                    mProgressBar.Style = ProgressBarStyle.Marquee;
                }
                else
                {
                    mProgressBar.Style = ProgressBarStyle.Blocks;
                    mProgressBar.Maximum = value;
                }
            }
        }

        /// <summary>
        /// This is ignored in marquee style. A value of 1 means one step, not 1: with Step 1 from
        /// the designer, a value of 5 becomes 6. Other non-negative values are capped, so with
        /// Maximum 100, setting 150 gives 100. Negative values are ignored.
        /// </summary>
        public int ProgressPercentage
        {
            get
            {
                return mProgressBar.Value;
            }

            set
            {
                if (mProgressBar.Style == ProgressBarStyle.Blocks)
                {
                    if (value == 1)
                    {
                        mProgressBar.PerformStep();
                    }
                    else
                    {
                        if (value >= 0)
                        {
                            if (mProgressBar.Value != value)
                            {
                                mProgressBar.Value = (mProgressBar.Maximum < value ? mProgressBar.Maximum : value);
                            }
                        }
                    }
                }
            }
        }

        /// <summary>
        /// The getter reads the label, but the setter only records the value; the label catches up
        /// on the next tick, at most about 40 ms later.
        /// </summary>
        public string Status
        {
            get
            {
                return mStatusValueLabel.Text;
            }
            set
            {
                lock (lockObj)
                {
                    userState = value;
                }
            }
        }

        /// <summary>
        /// A status object that is not a string becomes null through the as cast and shows as
        /// PleaseWait.
        /// </summary>
        private void timerProgressAndStatus_Tick(object sender, EventArgs e)
        {
            lock (lockObj)
            {
                if (userState != null)
                {
                    string val = userState as string;
                    applyStatusText(val);
                }
            }
        }
        /// <summary>
        /// Update repaints the label at once instead of waiting for the next paint message.
        /// </summary>
        private void applyStatusText(string value)
        {
            if (string.IsNullOrEmpty(value))
            {
                mStatusValueLabel.Text = LanguageResources.GetString("PleaseWait");
            }
            else
            {
                mStatusValueLabel.Text = value;
            }
            mStatusValueLabel.Update();
        }
    }

    /// <summary>
    /// A ListView whose only change is the paint styles set in its constructor.
    /// </summary>
    class CustomListView : ListView
    {
        public CustomListView()
        {
            // use optimized double buffer method which prevent's list blinking
            SetStyle(ControlStyles.OptimizedDoubleBuffer | ControlStyles.AllPaintingInWmPaint, true);
        }
    }

}
