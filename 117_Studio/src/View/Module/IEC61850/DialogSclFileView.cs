/*
 * Shows an SCL file read-only in a dialog, with a toolbar search box that selects matches. The
 * caller passes the path to the constructor and must call LoadFile before showing the form.
 * LoadFile shows a temporary copy rather than the file itself. Closing the form deletes that copy.
 * The search starts just past the current selection and wraps to the start of the text.
 */
using System;
using System.IO;
using System.Windows.Forms;
using Melrovex.Globalization;
using Studio.MsgBox;
using LanguageResources = Melrovex.Globalization.LanguageResources;

namespace Studio.View.Module.IEC61850
{
    public class DialogSclFileView : Form, Studio.View.Library.IView
    {
        /// <summary>
        /// mTempFilePath stays null until LoadFile runs and is the only file the close handler
        /// deletes.
        /// </summary>
        private string mSclFilePath,mTempFilePath;

        private System.ComponentModel.IContainer components;
        private ToolStrip mToolStrip;
        private ToolStripLabel mFindLabel;
        private RichTextBox mSclViewRichTextBox;
        private ToolStripTextBox mFindTextBox;
        private ToolStripButton mFindButton;

        public DialogSclFileView()
        {
            InitializeComponent();
        }

        public DialogSclFileView(string sclFilePath)
        {
            this.mSclFilePath = sclFilePath;
            InitializeComponent();
        }

        /// <summary>
        /// Returns false when the file is missing or the path is null, and also when copying or
        /// loading throws.
        /// </summary>
        public bool LoadFile()
        {
            bool res = File.Exists(this.mSclFilePath);
            if (res)
            {
                try
                {
                    // GetTempFileName already creates an empty file, so even if the copy fails
                    // there is a file for the close handler to remove.
                    this.mTempFilePath = Path.GetTempFileName();
                    File.Copy(this.mSclFilePath, this.mTempFilePath, true);
                    this.mSclViewRichTextBox.LoadFile(this.mTempFilePath,RichTextBoxStreamType.PlainText);
                }
                catch
                {
                    res = false;
                }
            }
            return res;
        }

        /// <summary>
        /// Does nothing if LoadFile never ran, because File.Exists(null) is false.
        /// </summary>
        private void DialogSclFileView_FormClosed(object sender, FormClosedEventArgs e)
        {
            if (File.Exists(this.mTempFilePath))
            {
                try
                {
                    // File.Copy keeps the source's attributes, so a read-only attribute is cleared
                    // first or Delete would fail; errors are ignored.
                    File.SetAttributes(this.mTempFilePath, FileAttributes.Normal);
                    File.Delete(this.mTempFilePath);
                }
                catch (Exception)
                {
                }
            }
        }

        private void OnSearch()
        {
            if (string.IsNullOrEmpty(this.mFindTextBox.Text))
            {
                return;
            }
            // Example: after a match at 10, the next search starts at 11, so the same match is not
            // found again; at or past TextLength it starts from 0.
            int index = this.mSclViewRichTextBox.SelectionStart;
            if (index > 0)
            {
                index++;
            }
            if (index >= this.mSclViewRichTextBox.TextLength)
            {
                index = 0;
            }
            int position = this.mSclViewRichTextBox.Find(this.mFindTextBox.Text, index, RichTextBoxFinds.None);
            // A miss from a later start is retried once from 0, which wraps the search; a miss
            // from 0 already covered the whole text.
            if (position == -1 && index != 0)
            {
                index = 0;
                position = this.mSclViewRichTextBox.Find(this.mFindTextBox.Text, index, RichTextBoxFinds.None);
            }
            if (position != -1)
            {
                this.mSclViewRichTextBox.SelectionStart = position;
                this.mSclViewRichTextBox.SelectionLength = this.mFindTextBox.Text.Length;
            }
            else
            {
                StudioMessageBox.Show(this, LanguageResources.GetString("NoMatchesFound"), LanguageResources.GetString("Warning"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
            }
        }

        private void mFindButton_Click(object sender, EventArgs e)
        {
            this.OnSearch();
        }

        /// <summary>
        /// Skipped in the designer, where the resource manager is not needed.
        /// </summary>
        protected override void OnLoad(EventArgs e)
        {
            base.OnLoad(e);
            if (!DesignMode)
            {
                this.ChangeLanguage(LanguageResources.Manager);
            }
        }

        /// <summary>
        /// The rm argument is not read; strings come from LanguageResources directly.
        /// </summary>
        public void ChangeLanguage(IResourceManager rm)
        {
            this.Text = Path.GetFileName(this.mSclFilePath);
            this.mFindLabel.Text = LanguageResources.GetString("Find") + ":";
            this.mFindButton.Text = LanguageResources.GetString("Search");
        }

        private void mFindTextBox_KeyDown(object sender, KeyEventArgs e)
        {
            if (e.KeyCode == Keys.Return)
            {
                this.OnSearch();
            }
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        private void InitializeComponent()
        {
            this.mToolStrip = new ToolStrip();
            this.mFindLabel = new ToolStripLabel();
            this.mFindTextBox = new ToolStripTextBox();
            this.mFindButton = new ToolStripButton();
            this.mSclViewRichTextBox = new RichTextBox();
            this.mToolStrip.SuspendLayout();
            this.SuspendLayout();
            // 
            // mToolStrip
            // 
            this.mToolStrip.Items.AddRange(new ToolStripItem[] {
                this.mFindLabel,
                this.mFindTextBox,
                this.mFindButton});
            this.mToolStrip.Location = new System.Drawing.Point(0, 0);
            this.mToolStrip.Margin = new Padding(3);
            this.mToolStrip.Name = "mToolStrip";
            this.mToolStrip.RightToLeft = RightToLeft.No;
            this.mToolStrip.Size = new System.Drawing.Size(792, 25);
            this.mToolStrip.TabIndex = 0;
            this.mToolStrip.Text = "toolStrip1";
            // 
            // mFindLabel
            // 
            this.mFindLabel.Name = "mFindLabel";
            this.mFindLabel.Size = new System.Drawing.Size(27, 22);
            this.mFindLabel.Text = "Find";
            // 
            // mFindTextBox
            // 
            this.mFindTextBox.BorderStyle = BorderStyle.FixedSingle;
            this.mFindTextBox.Name = "mFindTextBox";
            this.mFindTextBox.Size = new System.Drawing.Size(100, 25);
            this.mFindTextBox.KeyDown += new KeyEventHandler(this.mFindTextBox_KeyDown);
            // 
            // mFindButton
            // 
            this.mFindButton.DisplayStyle = ToolStripItemDisplayStyle.Image;
            this.mFindButton.Image = Properties.Resources.PanelSearch;
            this.mFindButton.ImageTransparentColor = System.Drawing.Color.Black;
            this.mFindButton.Name = "mFindButton";
            this.mFindButton.Size = new System.Drawing.Size(23, 22);
            this.mFindButton.Text = "toolStripButton1";
            this.mFindButton.Click += new EventHandler(this.mFindButton_Click);
            // 
            // mSclViewRichTextBox
            // 
            this.mSclViewRichTextBox.BackColor = System.Drawing.SystemColors.Window;
            this.mSclViewRichTextBox.Dock = DockStyle.Fill;
            this.mSclViewRichTextBox.HideSelection = false;
            this.mSclViewRichTextBox.Location = new System.Drawing.Point(0, 25);
            this.mSclViewRichTextBox.Name = "mSclViewRichTextBox";
            this.mSclViewRichTextBox.ReadOnly = true;
            this.mSclViewRichTextBox.Size = new System.Drawing.Size(792, 428);
            this.mSclViewRichTextBox.TabIndex = 1;
            this.mSclViewRichTextBox.Text = "";
            // 
            // DialogSclFileView
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(792, 453);
            this.Controls.Add(this.mSclViewRichTextBox);
            this.Controls.Add(this.mToolStrip);
            this.Name = "DialogSclFileView";
            this.ShowIcon = false;
            this.ShowInTaskbar = false;
            this.StartPosition = FormStartPosition.CenterParent;
            this.Text = "DialogSclFileView";
            this.FormClosed += new FormClosedEventHandler(this.DialogSclFileView_FormClosed);
            this.mToolStrip.ResumeLayout(false);
            this.mToolStrip.PerformLayout();
            this.ResumeLayout(false);
            this.PerformLayout();
        }
    }
}
