using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;
using Studio.View.Module.Document.Dialogs;
using Xunit;

namespace StudioModules.Tests
{
    /// <summary>
    /// The setting editors' dialogs: what they accept, and one dialog run as the editors run it.
    /// </summary>
    public class DocumentDialogTests
    {
        [Fact]
        public void NumericDialog_RefusesOutOfRange_ThenReturnsTheNewValue()
        {
            TestEnvironment.Init();
            int errors = 0;
            using (DialogNumeric dialog = new DialogNumeric("Threshold", "1.5", "0.5", "10", "0.5", "A"))
            {
                ModalDialogs.WithModalAnswer(form =>
                {
                    if (form == dialog)
                    {
                        TextBox input = TestEnvironment.FirstOf<TextBox>(dialog);
                        input.Text = errors == 0 ? "12" : "2.5";
                        dialog.AcceptButton.PerformClick();
                    }
                    else
                    {
                        errors++;
                        form.Close();
                    }
                }, () => dialog.ShowDialog());

                Assert.Equal(1, errors);
                Assert.Equal(DialogResult.OK, dialog.DialogResult);
                Assert.Equal("2.5", dialog.NewValue);
            }
        }

        [Fact]
        public void NumericDialog_StepIsAnErrorOnlyWhenValidated()
        {
            string error = null, warning = null;
            using (DialogNumeric dialog = new DialogNumeric("Delay", "1", "0", "10", "0.25", "s"))
            {
                string value = "1.3";
                Assert.True(dialog.Verify(ref value, ref error, ref warning));
                Assert.Equal(string.Empty, error);
                Assert.NotEqual(string.Empty, warning);

                dialog.ValidateStepSize = true;
                Assert.False(dialog.Verify(ref value, ref error, ref warning));
                value = "1,25";
                Assert.True(dialog.Verify(ref value, ref error, ref warning));
                value = "-1";
                Assert.False(dialog.Verify(ref value, ref error, ref warning));
                value = "abc";
                Assert.False(dialog.Verify(ref value, ref error, ref warning));
            }
        }

        [Fact]
        public void SettingAndStringDialogs_CheckIndexRangeAndCourierCharacters()
        {
            string error = null;
            List<string> entries = new List<string> { "Disabled", "Enabled", "Latched" };
            using (DialogSetting dialog = new DialogSetting("Mode", "1", entries, "0", "1", "1"))
            {
                string value = "Enabled";
                Assert.True(dialog.Verify(ref value, ref error));
                value = "2";
                Assert.False(dialog.Verify(ref value, ref error));
                value = "Unknown";
                Assert.False(dialog.Verify(ref value, ref error));
                // the current value was an index, so the choice comes back as an index
                Assert.Equal("1", dialog.NewSetting);
            }
            using (DialogSetting dialog = new DialogSetting("Mode", "Latched", entries))
            {
                Assert.Equal("Latched", dialog.NewSetting);
                Assert.Equal("2", dialog.NewSettingGlobal);
            }

            using (DialogString dialog = new DialogString("Plant", "Feeder 1", 8))
            {
                dialog.LimitCharsToCourierChars = true;
                dialog.MinChar = ' ';
                dialog.MaxChar = 'z';
                string value = "Feeder 2";
                Assert.True(dialog.Verify(ref value, ref error));
                value = "Feeder 12";
                Assert.False(dialog.Verify(ref value, ref error));
                value = "Feed~r";
                Assert.False(dialog.Verify(ref value, ref error));
            }
        }

        [Fact]
        public void IpAddressDialog_KeepsTheSubnetAndRefusesAnotherGroupsAddress()
        {
            string error = null;
            Dictionary<string, string> others = new Dictionary<string, string> { { "Group 1", "10.0.0.5" }, { "Group 2", "10.0.0.6" } };
            using (DialogIpAddress dialog = new DialogIpAddress("IP", "10.0.0.5", "10.0.0.0", "255.255.255.0", others, "Group 1"))
            {
                Assert.True(dialog.Verify("10.0.0.5", ref error));
                Assert.True(dialog.Verify("10.0.0.7", ref error));
                Assert.False(dialog.Verify("10.0.1.7", ref error));
                Assert.False(dialog.Verify("10.0.0.6", ref error));
                Assert.False(dialog.Verify("10.0.0", ref error));
            }
        }
    }
}
