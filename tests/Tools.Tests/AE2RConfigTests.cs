using System.IO;
using System.Linq;
using System.Windows.Forms;
using Melrovex.AE2RConfig;
using Melrovex.AE2RConfig.View;
using Xunit;

namespace Tools.Tests
{
    public class AE2RConfigTests
    {
        [Fact]
        public void EditorClearsAPasswordOfTheOpenIniFileAndKeepsItInTheRecentFiles()
        {
            string ini = Path.Combine(Tool.NewFolder(), "site.ini");
            File.WriteAllText(ini,
                "[AE2R_GENERAL]\r\nUseEthernet=1\r\n" +
                "[AE2R_ETHERNET]\r\nAE001=10.0.0.1,1,0\r\nAE002=10.0.0.2,2,0\r\nBAD=10.0.0.3,3,0\r\n" +
                "[AE2R_PASSWORDS]\r\nAE002=ABCD\r\n");

            using (AE2RConfigForm form = new AE2RConfigForm())
            {
                form.Show();
                form.LoadIniFile(ini);
                DataGridView grid = Gui.Find<DataGridView>(form);
                Assert.Equal(2, grid.Rows.Count);
                DataGridViewRow row = grid.Rows.Cast<DataGridViewRow>().Single(r => "AE002".Equals(r.Cells[3].Value));
                Assert.Equal("10.0.0.2", row.Cells[0].Value);
                Assert.Equal("Change", row.Cells[4].Value);

                Gui.Answer(Gui.When<UpdatePasswordDialog>(dialog =>
                {
                    Gui.Find<RadioButton>(dialog, r => r.Text == "C&lear password").Checked = true;
                    Gui.Find<Button>(dialog, b => b.Text == "&Apply").PerformClick();
                }));
                Gui.ClickCell(grid, 4, row.Index);

                Assert.Equal("Set", row.Cells[4].Value);
                Assert.Null(form.IniManager.GetSetting("AE2R_PASSWORDS", "AE002"));
            }

            IniFileManager saved = new IniFileManager(ini);
            Assert.Null(saved.GetSetting("AE2R_PASSWORDS", "AE002"));
            Assert.Equal("10.0.0.2,2,0", saved.GetSetting("AE2R_ETHERNET", "AE002"));

            using (AE2RConfigForm form = new AE2RConfigForm())
            {
                ToolStripMenuItem recent = form.MainMenuStrip.Items.OfType<ToolStripMenuItem>()
                    .SelectMany(m => m.DropDownItems.OfType<ToolStripMenuItem>()).Single(m => m.Text == "&Recent Files");
                Assert.Equal(ini, recent.DropDownItems[0].Tag);
                recent.DropDownItems[0].PerformClick();
                Assert.Equal(ini, form.IniManager.IniFilePath);
            }
        }
    }
}
