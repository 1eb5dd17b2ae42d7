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
        public void EditorClearsAPasswordSavesTheFileAsACopyAndKeepsBothInTheRecentFiles()
        {
            string folder = Tool.NewFolder();
            string ini = Path.Combine(folder, "site.ini");
            string copy = Path.Combine(folder, "copy.ini");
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

                Gui.Answer(Gui.SaveDialog(copy)[0]);
                Menu(form, "Save &As...").PerformClick();
                Assert.Equal(copy, form.IniManager.IniFilePath);
            }

            foreach (string path in new[] { ini, copy })
            {
                IniFileManager saved = new IniFileManager(path);
                Assert.Null(saved.GetSetting("AE2R_PASSWORDS", "AE002"));
                Assert.Equal("10.0.0.2,2,0", saved.GetSetting("AE2R_ETHERNET", "AE002"));
                Assert.Equal(2, saved.ConnectionsCount);
            }

            using (AE2RConfigForm form = new AE2RConfigForm())
            {
                ToolStripMenuItem recent = Menu(form, "&Recent Files");
                Assert.Equal(copy, recent.DropDownItems[0].Tag);
                Assert.Equal(ini, recent.DropDownItems[1].Tag);
                recent.DropDownItems[1].PerformClick();
                Assert.Equal(ini, form.IniManager.IniFilePath);
            }
        }

        [Fact]
        public void SectionNamesInAnyCaseGiveTheirConnectionsAndASavedSettingReplacesTheOldOne()
        {
            string ini = Path.Combine(Tool.NewFolder(), "site.ini");
            File.WriteAllText(ini,
                "[ae2r_general]\r\nUseModem=1\r\n" +
                "[Ae2r_Modem]\r\nAE001=3,0\r\nAE002=4,0\r\n" +
                "[ae2r_passwords]\r\nAE001=ABCD\r\n");

            IniFileManager manager = new IniFileManager(ini);
            Assert.Equal(2, manager.ConnectionsCount);
            manager.AddSetting("AE2R_PASSWORDS", "AE001", "EFGH");
            manager.SaveSettings();

            Assert.Equal("EFGH", new IniFileManager(ini).GetSetting("AE2R_PASSWORDS", "AE001"));
        }

        private static ToolStripMenuItem Menu(Form form, string text)
        {
            return form.MainMenuStrip.Items.OfType<ToolStripMenuItem>()
                .SelectMany(m => m.DropDownItems.OfType<ToolStripMenuItem>()).Single(m => m.Text == text);
        }
    }
}
