using System.ComponentModel;
using System.Linq;
using System.Threading;
using System.Windows.Forms;
using Studio.Data.Facade;
using Studio.View.Controls.Dialog;
using Xunit;

namespace View.Tests
{
    public class ProgressDialogTests
    {
        /// <summary>An operation that reports five steps, or runs until it is cancelled.</summary>
        private class StepsOperation : BackgroundOperation
        {
            public bool UntilCancelled;
            public int LastProgress;

            protected override void OnDoWork(DoWorkEventArgs e)
            {
                for (int step = 1; step <= 5 || UntilCancelled; step++)
                {
                    if (CancellationPending)
                    {
                        e.Cancel = true;
                        return;
                    }
                    ChangeMessage("step " + step);
                    ReportProgress(step <= 5 ? step * 20 : 100);
                    LastProgress = step * 20;
                    Thread.Sleep(20);
                }
            }
        }

        [Fact]
        public void ProgressDialog_RunsTheOperationToItsEndShowingProgressAndMessages()
        {
            TestEnvironment.Init();
            StepsOperation operation = new StepsOperation();
            using (ProgressDialog dialog = ProgressDialog.Create("Test", "Working", operation, true))
            using (System.Windows.Forms.Timer guard = new System.Windows.Forms.Timer { Interval = 10000 })
            {
                // returns when the dialog closes by itself at the end; the guard closes it if it doesn't
                guard.Tick += (s, e) => { guard.Stop(); operation.Cancel(); dialog.Close(); };
                guard.Start();
                Assert.True(dialog.Start());
                Assert.True(operation.IsCompleted);
                Assert.Equal(100, operation.LastProgress);
                // each message of the operation is kept in the dialog's history
                DataGridView history = (DataGridView)dialog.Controls.Find("mHistoryDataGridView", true)[0];
                Assert.Equal(new[] { "step 1", "step 2", "step 3", "step 4", "step 5" },
                    history.Rows.Cast<DataGridViewRow>().Select(r => System.Convert.ToString(r.Cells[1].Value)).Where(m => m.StartsWith("step")).ToArray());
            }
        }

        /// <summary>An operation that asks one short yes/no question, as closing a system does.</summary>
        private class QuestionOperation : BackgroundOperation
        {
            public DialogResult Answer;

            protected override void OnDoWork(DoWorkEventArgs e)
            {
                Answer = WaitForUserChoice("Close?", BackgroundChoiceButtons.YesNo);
            }
        }

        [Fact]
        public void ProgressDialog_ShortQuestion_ShowsItsButtonsWithinTheDialog()
        {
            TestEnvironment.Init();
            QuestionOperation operation = new QuestionOperation();
            using (ProgressDialog dialog = ProgressDialog.Create("Warning", "Remove: S", BackgroundChoiceButtons.Nothing, operation, true))
            using (System.Windows.Forms.Timer answer = new System.Windows.Forms.Timer { Interval = 100 })
            {
                Button no = (Button)dialog.Controls.Find("mButtonNo", true)[0];
                int noRight = -1;
                answer.Tick += (s, e) =>
                {
                    if (!no.Visible)
                        return;
                    answer.Stop();
                    // the No button's right edge in the dialog's client area
                    noRight = no.Right;
                    for (Control c = no.Parent; c != dialog; c = c.Parent)
                        noRight += c.Left;
                    no.PerformClick();
                };
                answer.Start();
                dialog.Start();

                Assert.Equal(DialogResult.No, operation.Answer);
                Assert.InRange(noRight, no.Width, dialog.ClientSize.Width);
            }
        }

        [Fact]
        public void ProgressDialog_CancelStopsTheOperation()
        {
            TestEnvironment.Init();
            StepsOperation operation = new StepsOperation { UntilCancelled = true };
            using (ProgressDialog dialog = ProgressDialog.Create("Test", "Working", operation, true, true))
            {
                System.Windows.Forms.Timer cancel = new System.Windows.Forms.Timer { Interval = 300 };
                // clicks again on each tick until the dialog has closed
                cancel.Tick += (s, e) => ((Button)dialog.Controls.Find("mButtonCancel", true)[0]).PerformClick();
                cancel.Start();

                Assert.False(dialog.Start());
                cancel.Dispose();
                Assert.True(operation.Canceled);
                Assert.False(operation.IsBusy);
            }
        }
    }
}
