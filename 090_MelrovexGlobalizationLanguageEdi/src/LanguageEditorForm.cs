namespace Melrovex.Globalization.LanguageEditor
{
    using System;
    using System.ComponentModel;
    using System.Drawing;
    using System.Windows.Forms;

    /// <summary>
    /// Main window: hosts the editor control, opens language files side by side and saves them.
    /// </summary>
    public class LanguageEditorForm : Form
    {
        private ResXEditorControl editor;
        private MenuStrip menuStrip;
        private ToolStripMenuItem fileMenuItem;
        private ToolStripMenuItem openMenuItem;
        private ToolStripMenuItem saveAllMenuItem;
        private ToolStripMenuItem exitMenuItem;

        public LanguageEditorForm()
        {
            this.InitializeComponent();
        }

        public ResXEditorControl Editor
        {
            get { return this.editor; }
        }

        private void OpenMenuItem_Click(object sender, EventArgs e)
        {
            using (OpenFileDialog dialog = new OpenFileDialog())
            {
                dialog.Filter = "Language files (*.resx)|*.resx|All files (*.*)|*.*";
                dialog.Multiselect = true;
                if (dialog.ShowDialog(this) == DialogResult.OK)
                    this.editor.OpenFiles(dialog.FileNames);
            }
        }

        private void SaveAllMenuItem_Click(object sender, EventArgs e)
        {
            this.editor.SaveAll();
        }

        private void ExitMenuItem_Click(object sender, EventArgs e)
        {
            this.Close();
        }

        /// <summary>
        /// Unsaved files are saved, dropped or the closing is cancelled, as the user chooses.
        /// </summary>
        protected override void OnClosing(CancelEventArgs e)
        {
            if (this.editor.FilesNeedSaving)
            {
                DialogResult result = MessageBox.Show(this, "Would you like to save changes before Exit?", "Changes not saved", MessageBoxButtons.YesNoCancel, MessageBoxIcon.Warning);
                if (result == DialogResult.Cancel)
                    e.Cancel = true;
                else if (result == DialogResult.Yes)
                    this.editor.SaveAll();
            }
            base.OnClosing(e);
        }

        private void InitializeComponent()
        {
            this.editor = new ResXEditorControl();
            this.menuStrip = new MenuStrip();
            this.fileMenuItem = new ToolStripMenuItem();
            this.openMenuItem = new ToolStripMenuItem();
            this.saveAllMenuItem = new ToolStripMenuItem();
            this.exitMenuItem = new ToolStripMenuItem();
            this.menuStrip.SuspendLayout();
            this.SuspendLayout();
            // 
            // editor
            // 
            this.editor.Dock = DockStyle.Fill;
            this.editor.Name = "editor";
            // 
            // menuStrip
            // 
            this.menuStrip.Items.Add(this.fileMenuItem);
            this.menuStrip.Name = "menuStrip";
            // 
            // fileMenuItem
            // 
            this.fileMenuItem.DropDownItems.AddRange(new ToolStripItem[] { this.openMenuItem, this.saveAllMenuItem, new ToolStripSeparator(), this.exitMenuItem });
            this.fileMenuItem.Text = "&File";
            // 
            // openMenuItem
            // 
            this.openMenuItem.ShortcutKeys = Keys.Control | Keys.O;
            this.openMenuItem.Text = "&Open...";
            this.openMenuItem.Click += new EventHandler(this.OpenMenuItem_Click);
            // 
            // saveAllMenuItem
            // 
            this.saveAllMenuItem.ShortcutKeys = Keys.Control | Keys.S;
            this.saveAllMenuItem.Text = "Save &All";
            this.saveAllMenuItem.Click += new EventHandler(this.SaveAllMenuItem_Click);
            // 
            // exitMenuItem
            // 
            this.exitMenuItem.Text = "E&xit";
            this.exitMenuItem.Click += new EventHandler(this.ExitMenuItem_Click);
            // 
            // LanguageEditorForm
            // 
            this.ClientSize = new Size(800, 500);
            this.Controls.Add(this.editor);
            this.Controls.Add(this.menuStrip);
            this.MainMenuStrip = this.menuStrip;
            this.Name = "LanguageEditorForm";
            this.StartPosition = FormStartPosition.CenterScreen;
            this.Text = "Language Editor";
            this.menuStrip.ResumeLayout(false);
            this.menuStrip.PerformLayout();
            this.ResumeLayout(false);
            this.PerformLayout();
        }
    }
}
