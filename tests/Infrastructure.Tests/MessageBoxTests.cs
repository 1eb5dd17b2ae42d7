using System;
using System.Linq;
using System.Windows.Forms;
using Studio.Infrastructure;
using Studio.MsgBox;
using Xunit;

[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace Infrastructure.Tests
{
    public class MessageBoxTests
    {
        private string mCaption, mText;
        private string[] mButtons;

        public MessageBoxTests()
        {
            // as the program does before any box is shown
            ServicesManager.RegisterService(typeof(IApplicationController), typeof(ApplicationController));
        }

        /// <summary>
        /// Answers the next message box: ticks within its modal loop, reads it and clicks a button.
        /// </summary>
        private void Answer(string button, bool check = false)
        {
            Timer timer = new Timer { Interval = 50 };
            timer.Tick += (s, e) =>
            {
                Form box = Application.OpenForms.Cast<Form>().FirstOrDefault(f => f.GetType().Name == "MessageBoxDialog" && f.Visible);
                if (box == null)
                {
                    return;
                }
                timer.Stop();
                mCaption = box.Text;
                mText = box.Controls.Find("mTextLabel", true)[0].Text;
                mButtons = box.Controls.Find("mButtonsTableLayoutPanel", true)[0].Controls.Cast<Control>().Where(c => c.Visible).Select(c => c.Name).ToArray();
                if (check)
                {
                    ((CheckBox)box.Controls.Find("mCBPrompt", true)[0]).Checked = !((CheckBox)box.Controls.Find("mCBPrompt", true)[0]).Checked;
                }
                ((Button)box.Controls.Find(button, true)[0]).PerformClick();
            };
            timer.Start();
        }

        [Fact]
        public void StudioMessageBox_ShowsTheQuestionAndReturnsTheAnswer()
        {
            Answer("mNoButton");
            DialogResult result = StudioMessageBox.Show("Save changes to a & b?", "Question", MessageBoxButtons.YesNoCancel, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2);

            Assert.Equal(DialogResult.No, result);
            Assert.Equal("Question", mCaption);
            Assert.Equal("Save changes to a && b?", mText);
            Assert.Equal(new[] { "mCancelButton", "mYesButton", "mNoButton" }.OrderBy(n => n), mButtons.OrderBy(n => n));
        }

        [Fact]
        public void StudioMessageBox_WithCheckBox_HandsBackTheCheckBoxState()
        {
            using (Form owner = new Form())
            {
                owner.Show();
                bool dontShowAgain;
                Answer("mOkButton", check: true);
                DialogResult result = StudioMessageBox.Show(owner, "Are you sure?", "Warning", MessageBoxButtons.OKCancel, MessageBoxIcon.Warning, "Don't ask again", false, out dontShowAgain);

                Assert.Equal(DialogResult.OK, result);
                Assert.True(dontShowAgain);

                Answer("mCancelButton");
                result = StudioMessageBox.Show(owner, "Are you sure?", "Warning", MessageBoxButtons.OKCancel, MessageBoxIcon.Warning, "Don't ask again", true, out dontShowAgain);
                Assert.Equal(DialogResult.Cancel, result);
                Assert.True(dontShowAgain);
            }
        }

        [Fact]
        public void FrameworkMessageBox_ShowsTheMessageAndReturnsTheAnswer()
        {
            using (Form owner = new Form())
            {
                owner.Show();
                Answer("mRetryButton");
                DialogResult result = Framework.MessageBox.Show(owner, "Server not reachable", "Error", MessageBoxButtons.AbortRetryIgnore, MessageBoxIcon.Error);

                Assert.Equal(DialogResult.Retry, result);
                Assert.Equal("Error", mCaption);
                Assert.Equal("Server not reachable", mText);
                Assert.Equal(new[] { "mAbortButton", "mIgnoreButton", "mRetryButton" }.OrderBy(n => n), mButtons.OrderBy(n => n));
            }

            Answer("mOkButton");
            Assert.Equal(DialogResult.OK, Framework.MessageBox.Show("Done", "Information", MessageBoxButtons.OK, MessageBoxIcon.Information));
        }

        /// <summary>
        /// Enter clicks the button that has the focus: the first one, OK, of an OK/Cancel question.
        /// </summary>
        [Fact]
        public void FrameworkMessageBox_EnterConfirmsAnOkCancelQuestion()
        {
            using (Form owner = new Form())
            {
                owner.Show();
                Timer timer = new Timer { Interval = 50 };
                timer.Tick += (s, e) =>
                {
                    Form box = Application.OpenForms.Cast<Form>().FirstOrDefault(f => f.GetType().Name == "MessageBoxDialog" && f.Visible);
                    if (box != null && box.ActiveControl is Button)
                    {
                        timer.Stop();
                        ((Button)box.ActiveControl).PerformClick();
                    }
                };
                timer.Start();
                Assert.Equal(DialogResult.OK, Framework.MessageBox.Show(owner, "Overwrite the file?", "Question", MessageBoxButtons.OKCancel, MessageBoxIcon.Question));
            }
        }
    }
}
