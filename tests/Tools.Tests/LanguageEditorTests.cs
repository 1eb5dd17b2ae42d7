using System.Collections;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Resources;
using System.Windows.Forms;
using Melrovex.Globalization.LanguageEditor;
using Xunit;

namespace Tools.Tests
{
    public class LanguageEditorTests
    {
        [Fact]
        public void EditorEditsAndSavesTwoLanguageFilesSideBySide()
        {
            string folder = Tool.NewFolder();
            string en = Path.Combine(folder, "Studio.en-GB.resx");
            string de = Path.Combine(folder, "Studio.de-DE.resx");
            Write(en, new Dictionary<string, string> { { "Hello", "Hello" }, { "Bye", "Bye" } });
            Write(de, new Dictionary<string, string> { { "Hello", "Hallo" } });

            using (LanguageEditorForm form = new LanguageEditorForm())
            {
                form.Show();
                form.Editor.OpenFiles(new[] { en, de });
                DataGridView grid = Gui.Find<DataGridView>(form);
                int deColumn = grid.Columns["Studio.de-DE.resx"].Index;
                DataGridViewRow bye = grid.Rows.Cast<DataGridViewRow>().Single(r => "Bye".Equals(r.Cells["Keys"].Value));

                grid.CurrentCell = bye.Cells[deColumn];
                grid.BeginEdit(true);
                grid.EditingControl.Text = "Tschüss";
                grid.EndEdit();
                Assert.True(form.Editor.FilesNeedSaving);
                Assert.Equal("*Studio.de-DE.resx", grid.Columns[deColumn].HeaderText);

                form.Editor.SaveAll();
                Assert.False(form.Editor.FilesNeedSaving);
            }

            Assert.Equal(new Dictionary<string, string> { { "Bye", "Tschüss" }, { "Hello", "Hallo" } }, Read(de));
            Assert.Equal(new Dictionary<string, string> { { "Bye", "Bye" }, { "Hello", "Hello" } }, Read(en));
        }

        [Fact]
        public void EachColumnKeepsItsFilesValuesWhenFilesAreSkippedClosedAndAdded()
        {
            string folder = Tool.NewFolder();
            string[] files = { "Studio.en-GB.resx", "Studio.de-DE.resx", "Studio.fr-FR.resx", "Studio.it-IT.resx", "other/Studio.de-DE.resx" };
            string[] hellos = { "Hello", "Hallo", "Bonjour", "Ciao", "Servus" };
            Directory.CreateDirectory(Path.Combine(folder, "other"));
            for (int i = 0; i < files.Length; i++)
                Write(files[i] = Path.Combine(folder, files[i]), new Dictionary<string, string> { { "Hello", hellos[i] }, { "Bye", "-" } });

            using (LanguageEditorForm form = new LanguageEditorForm())
            {
                form.Show();
                DataGridView grid = Gui.Find<DataGridView>(form);
                System.Func<string, object> hello = column => grid.Rows.Cast<DataGridViewRow>().Single(r => "Hello".Equals(r.Cells["Keys"].Value)).Cells[column].Value;
                form.Editor.OpenFiles(new[] { files[0], files[1] });
                // a file named as an open one is skipped
                form.Editor.AddFiles(new[] { files[4], files[2] });
                Assert.Equal("Bonjour", hello("Studio.fr-FR.resx"));

                // a hidden row, then the German file closed: all rows can be shown again
                grid.ClearSelection();
                grid[0, 0].Selected = true;
                form.Editor.HideCurrentRow();
                grid.ClearSelection();
                grid[grid.Columns["Studio.de-DE.resx"].Index, 0].Selected = true;
                form.Editor.CloseCurrent();
                form.Editor.ShowAllRows();

                form.Editor.AddFiles(new[] { files[3] });
                Assert.Equal("Ciao", hello("Studio.it-IT.resx"));
                Assert.Equal("Bonjour", hello("Studio.fr-FR.resx"));
                Assert.Equal(2, grid.Rows.Count);
            }
        }

        private static void Write(string path, Dictionary<string, string> entries)
        {
            using (ResXResourceWriter writer = new ResXResourceWriter(path))
                foreach (KeyValuePair<string, string> entry in entries)
                    writer.AddResource(entry.Key, entry.Value);
        }

        private static Dictionary<string, string> Read(string path)
        {
            using (ResXResourceReader reader = new ResXResourceReader(path))
                return reader.Cast<DictionaryEntry>().ToDictionary(e => (string)e.Key, e => (string)e.Value);
        }
    }
}
