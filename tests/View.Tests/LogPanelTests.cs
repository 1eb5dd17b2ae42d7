using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;
using Studio.Logger;
using Studio.View.Panel.Log;
using Xunit;

namespace View.Tests
{
    public class LogPanelTests
    {
        private static List<string> Messages(DataGridView grid)
        {
            return grid.Rows.Cast<DataGridViewRow>().Select(r => Convert.ToString(r.Cells[3].Value)).ToList();
        }

        internal static void WaitFor(Func<bool> condition)
        {
            DateTime end = DateTime.Now.AddSeconds(20);
            while (!condition() && DateTime.Now < end)
            {
                Application.DoEvents();
                System.Threading.Thread.Sleep(20);
            }
            Assert.True(condition());
        }

        [Fact]
        public void LogPanel_ListsTheEventLogEntriesFiltersThemAndClearsThem()
        {
            TestEnvironment.Init();
            string marker = Guid.NewGuid().ToString("N");
            // opened at program start
            EventLogger.Instance.Open();
            EventLogger.Instance.WriteError("error " + marker);
            EventLogger.Instance.WriteWarning("warning " + marker);
            EventLogger.Instance.WriteInformation("info " + marker);

            using (LogPanel panel = new LogPanel())
            {
                panel.Show();
                DataGridView grid = (DataGridView)panel.Controls.Find("mDataGridView", true)[0];
                ToolStrip strip = (ToolStrip)panel.Controls.Find("mToolStrip", true)[0];

                WaitFor(() => Messages(grid).Count(m => m.Contains(marker)) == 3);

                // hiding errors reloads the list without them; the button keeps counting them
                strip.Items["mTSBError"].PerformClick();
                WaitFor(() => Messages(grid).Count(m => m.Contains(marker)) == 2);
                Assert.DoesNotContain("error " + marker, Messages(grid));
                Assert.StartsWith("1 ", strip.Items["mTSBError"].Text);

                // clearing asks first; answered Yes, the log and the list are emptied
                Timer answer = new Timer { Interval = 100 };
                answer.Tick += (s, e) =>
                {
                    Form question = Application.OpenForms.Cast<Form>().FirstOrDefault(f => f.Modal);
                    if (question != null)
                        question.DialogResult = DialogResult.Yes;
                };
                answer.Start();
                strip.Items["mTSBClear"].PerformClick();
                answer.Stop();
                WaitFor(() => !Messages(grid).Any(m => m.Contains(marker)));
                Assert.DoesNotContain(EventLogger.Instance.Entries.Cast<System.Diagnostics.EventLogEntry>(), entry => entry.Message.Contains(marker));
            }
        }

        /// <summary>
        /// With warnings hidden, a warning written while the panel is open stays out of the list and
        /// the entries written after it are still listed as they come.
        /// </summary>
        [Fact]
        public void LogPanel_AnEntryOfAHiddenLevel_LeavesTheFollowingEntriesListed()
        {
            TestEnvironment.Init();
            string marker = Guid.NewGuid().ToString("N");
            EventLogger.Instance.Open();
            EventLogger.Instance.WriteWarning("first warning " + marker);

            using (LogPanel panel = new LogPanel())
            {
                panel.Show();
                DataGridView grid = (DataGridView)panel.Controls.Find("mDataGridView", true)[0];
                ToolStrip strip = (ToolStrip)panel.Controls.Find("mToolStrip", true)[0];
                WaitFor(() => Messages(grid).Contains("first warning " + marker));
                strip.Items["mTSBWarning"].PerformClick();
                WaitFor(() => !Messages(grid).Contains("first warning " + marker));

                EventLogger.Instance.WriteWarning("second warning " + marker);
                EventLogger.Instance.WriteInformation("info " + marker);

                WaitFor(() => Messages(grid).Contains("info " + marker));
                Assert.DoesNotContain("second warning " + marker, Messages(grid));
            }
        }
    }
}
