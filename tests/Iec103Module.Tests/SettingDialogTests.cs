using Studio.View.Module.IEC103.Documents.Dialogs;
using Xunit;

namespace Iec103Module.Tests
{
    public class SettingDialogTests
    {
        [Fact]
        public void DateDialog_ReadsTheSettingInItsOwnFormatAndGivesItBackInThatFormat()
        {
            foreach (string value in new[] { "31.12.05 dd.mm.yy", "12.31.05 mm.dd.yy", "97.03.02 yy.mm.dd" })
            {
                using (var dialog = new DialogDateForIec103("Date", value))
                {
                    Assert.Equal(value, dialog.StringDate);
                }
            }
            using (var dialog = new DialogDateForIec103("Date", "31.02.05 dd.mm.yy"))
            {
                Assert.Equal("28.02.05 dd.mm.yy", dialog.StringDate);
            }
        }
    }
}
