/*
 * Runs the export wizard page where the user chooses the destination file and may add a comment
 * for it. The path box is read-only, so the path can only be set through the save dialog in the
 * Browse handler. That handler also enables the comment box and Next, then notifies the host.
 * EnterPage undoes this while no path is set. ConfigureErrorProvider runs on a path change, after
 * the dialog closes and on page focus, and puts a warning beside the path when that file already
 * exists. While the comment box has focus, the parent form's accept button is detached so that
 * Enter does not activate it.
 */
using System;
using System.IO;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using Melrovex.Globalization;

namespace TORVATRA.Wizard.Pages.ImportExport
{
    /// <summary>
    /// Class encapsulating the Wizard Export Select File Page
    /// </summary>
    public class ExportSelectFilePage : TORVATRAPageBase
    {
        #region Fields
        /// <summary>
        /// Holds the parent form's accept button, captured when the comment box gains focus and put
        /// back when it loses focus. It is never cleared, so a later Leave restores the last
        /// captured value.
        /// </summary>
        private IButtonControl savedAcceptButton;
        private System.ComponentModel.IContainer components;
        private System.Windows.Forms.Label mDMAFilePathLabel;
        private System.Windows.Forms.TextBox mDMAFilePathTextBox;
        private System.Windows.Forms.Button mBrowseButton;
        private System.Windows.Forms.Label mExportSelectFileDescriptionLabel;
        private System.Windows.Forms.Label mExportSelectFileLabel;
        private System.Windows.Forms.Label mUserCommentDescriptionLabel;
        private System.Windows.Forms.RichTextBox mUserCommentTextBox;
        private System.Windows.Forms.TableLayoutPanel tableLayoutPanel1;
        private System.Windows.Forms.ErrorProvider mErrorProvider;
        #endregion
        #region Properties

        /// <summary>
        /// Gets the DMA file path
        /// </summary>
        public string CDMFilePath
        {
            get
            {
                // The value is the text box content as it stands. Because the box is read-only, it
                // stays empty until a save dialog is confirmed.
                return mDMAFilePathTextBox.Text;
            }
        }

        /// <summary>
        /// Gets the user comment
        /// </summary>
        public string CDMFileUserComment
        {
            get
            {
                // Returns an empty string after EnterPage has reset the page.
                return mUserCommentTextBox.Text;
            }
        }

        #endregion
        #region Constructor
        /// <summary>
        /// Constructor
        /// </summary>
        public ExportSelectFilePage()
        {
            mName = "ExportSelectFile";

            // Initialize the control
            InitializeComponent();

            // Set the text properties in current language
            SetControlsTextInCurentLanguage();

            mNextPages.Add("ExportStartCreate", false);
        }
        #endregion

        #region Private Functions
        /// <summary>
        /// set the text properties of controls in current language
        /// </summary>
        private void SetControlsTextInCurentLanguage()
        {
            // Replaces the designer's default texts with resource strings. Both the constructor
            // and ChangeLanguage call this, so the labels follow a language switch.
            mDMAFilePathLabel.Text = LanguageResources.GetString("NewDMAFilePath");

            mBrowseButton.Text = LanguageResources.GetString("Browse");
            mExportSelectFileDescriptionLabel.Text = LanguageResources.GetString("ExportSelectFilePageMainDescription");
            mExportSelectFileLabel.Text = LanguageResources.GetString("ExportSelectFilePageMainText");
            mUserCommentDescriptionLabel.Text = LanguageResources.GetString("FileDescription");
        }

        #endregion

        #region Overrides
        /// <summary>
        /// Override to execute some action at time of Change language
        /// </summary>
        public override void ChangeLanguage()
        {
            // Set the text properties in current language
            SetControlsTextInCurentLanguage();

            // Labels are updated before the base handling runs.
            base.ChangeLanguage();
        }

        /// <summary>
        /// Override to provide the next page name
        /// </summary>
        public override string Next
        {
            get
            {
                // Returns the same fixed page name whatever the page state is.
                return @"ExportSelectLanguagePage";
            }
        }

        /// <summary>
        /// Override to implement page's EnterPage event handler
        /// </summary>
        /// <param name="previous">Page name</param>
        public override void EnterPage(string previous)
        {
            // We are re-entering this page, which can only occur if Back was pressed, so reset the page.
            if (ValidatePage() == false)
            {
                // This branch runs only when the path is empty. The comment is cleared, the
                // comment box and Next are disabled, and the host is notified so it refreshes its
                // buttons. With a path already chosen, the page keeps its input.
                mUserCommentTextBox.Text = string.Empty;
                mUserCommentTextBox.Enabled = false;
                mNextEnabled = false;
                SendPageChangedEvent();
            }

            base.EnterPage(previous);
        }

        /// <summary>
        /// Override to validate page contents
        /// </summary>
        /// <returns>Result (True/False)</returns>
        public override bool ValidatePage()
        {
            // Only checks that a path is present. An existing file at that path raises a warning
            // icon but still passes validation.
            return false == string.IsNullOrEmpty(mDMAFilePathTextBox.Text);
        }
        #endregion

        #region Events
        /// <summary>
        /// Browse button clicked event
        /// </summary>
        /// <param name="sender">Sender object</param>
        /// <param name="e">Event arguments</param>
        private void mBrowseButton_Click(object sender, System.EventArgs e)
        {            
            using (SaveFileDialog saveFileDialog = new SaveFileDialog())
            {
                saveFileDialog.DefaultExt = LanguageResources.GetString("DMAExtension");
                // The format string repeats the extension in both the label and the pattern. For
                // example, description "D" and extension "x" give "D (*.x)|*.x".
                saveFileDialog.Filter = string.Format("{0} (*.{1})|*.{1}",
                    LanguageResources.GetString("DataModelsArchive"),
                    LanguageResources.GetString("DMAExtension"));

                // If Ok dialog, set the path in the text box
                if (saveFileDialog.ShowDialog(this.ParentForm) == DialogResult.OK)
                {
                    // Set the DM path
                    mDMAFilePathTextBox.Text = saveFileDialog.FileName;

                    // Enable the User comment text box. It was disabled if user clicked 'Back'
                    mUserCommentTextBox.Enabled = true;
                    // Cancelling the dialog skips this block, so the previous path, enabled states
                    // and Next state stay as they were.
                    mNextEnabled = true;

                    // Notify the parent about the change
                    SendPageChangedEvent();
                }

                // Runs whatever the dialog returned. TextChanged does not fire when the same path
                // is picked again, so this call keeps the warning current in that case too.
                ConfigureErrorProvider();
            }
        }

        /// <summary>
        /// Comment text box entered event
        /// </summary>
        /// <param name="sender">Sender object</param>
        /// <param name="e">Event arguments</param>
        private void mUserCommentTextBox_Enter(object sender, System.EventArgs e)
        {
            // Remove the 'Next' buttons from being highlighted by default.
            // Only do this for the user comment.
            if (this.ParentForm != null)
            {
                // Captured on each entry, so the most recent accept button is the one restored on
                // Leave.
                savedAcceptButton = this.ParentForm.AcceptButton;
                this.ParentForm.AcceptButton = null;
            }
        }

        /// <summary>
        /// Comment text box left event
        /// </summary>
        /// <param name="sender">Sender object</param>
        /// <param name="e">Event arguments</param>
        private void mUserCommentTextBox_Leave(object sender, System.EventArgs e)
        {
            // Re-set the 'Next' button on the parent form.
            if (ParentForm != null && savedAcceptButton != null)
            {
                // Restored only when a button was captured and a parent form exists.
                this.ParentForm.AcceptButton = savedAcceptButton;
            }
        }

        /// <summary>
        /// Export file path text box text changed event
        /// </summary>
        /// <param name="sender">Sender object</param>
        /// <param name="e">Event arguments</param>
        private void mDMAFilePathTextBox_TextChanged(object sender, System.EventArgs e)
        {
            // Re-checks for an existing file each time the path text changes.
            ConfigureErrorProvider();
        }

        /// <summary>
        /// Sets a warning icon and message when the path names an existing file, otherwise clears
        /// the provider. Clear removes every error it holds, and this page only sets one on the
        /// path box.
        /// </summary>
        private void ConfigureErrorProvider()
        {
            string filePath = mDMAFilePathTextBox.Text;

            if (false == string.IsNullOrEmpty(filePath) &&
                System.IO.File.Exists(filePath))
            {
                // Places the icon on the left side of the path box.
                mErrorProvider.SetIconAlignment(this.mDMAFilePathTextBox, ErrorIconAlignment.MiddleLeft);
                mErrorProvider.SetError(this.mDMAFilePathTextBox, LanguageResources.GetString("FileAlreadyExists"));
            }
            else
            {
                mErrorProvider.Clear();
            }
        }

        /// <summary>
        /// Enter event for Export select file page
        /// </summary>
        /// <param name="sender">Sender object</param>
        /// <param name="e">Event arguments</param>
        private void ExportSelectFilePage_Enter(object sender, System.EventArgs e)
        {
            // Refreshes the warning when focus enters the page, because the file may have been
            // created or deleted while the page was not shown.
            ConfigureErrorProvider();
        }

        /// <summary>
        /// Clean up any resources being used.
        /// </summary>
        protected override void Dispose( bool disposing )
        {
            // The container owns the error provider created in InitializeComponent, so disposing
            // it releases that provider.
            if (disposing && (components != null) )
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #endregion

        #region Component Designer generated code
        /// <summary>
        /// Required method for Designer support - do not modify 
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            this.mDMAFilePathLabel = new System.Windows.Forms.Label();
            this.mDMAFilePathTextBox = new System.Windows.Forms.TextBox();
            this.mBrowseButton = new System.Windows.Forms.Button();
            this.mExportSelectFileDescriptionLabel = new System.Windows.Forms.Label();
            this.mExportSelectFileLabel = new System.Windows.Forms.Label();
            this.mUserCommentDescriptionLabel = new System.Windows.Forms.Label();
            this.mUserCommentTextBox = new System.Windows.Forms.RichTextBox();
            this.tableLayoutPanel1 = new System.Windows.Forms.TableLayoutPanel();
            this.mErrorProvider = new System.Windows.Forms.ErrorProvider(this.components);
            this.tableLayoutPanel1.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.mErrorProvider)).BeginInit();
            this.SuspendLayout();
            // 
            // mDMAFilePathLabel
            // 
            this.mDMAFilePathLabel.AutoSize = true;
            this.mDMAFilePathLabel.Dock = System.Windows.Forms.DockStyle.Fill;
            this.mDMAFilePathLabel.Font = new System.Drawing.Font("Tahoma", 9F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(238)));
            this.mDMAFilePathLabel.Location = new System.Drawing.Point(23, 62);
            this.mDMAFilePathLabel.Name = "mDMAFilePathLabel";
            this.mDMAFilePathLabel.Size = new System.Drawing.Size(513, 14);
            this.mDMAFilePathLabel.TabIndex = 21;
            this.mDMAFilePathLabel.Text = "DMA file path:";
            // 
            // mDMAFilePathTextBox
            // 
            this.mDMAFilePathTextBox.Dock = System.Windows.Forms.DockStyle.Fill;
            this.mDMAFilePathTextBox.Location = new System.Drawing.Point(23, 79);
            this.mDMAFilePathTextBox.Name = "mDMAFilePathTextBox";
            this.mDMAFilePathTextBox.ReadOnly = true;
            this.mDMAFilePathTextBox.Size = new System.Drawing.Size(513, 21);
            this.mDMAFilePathTextBox.TabIndex = 19;
            this.mDMAFilePathTextBox.TextChanged += new System.EventHandler(this.mDMAFilePathTextBox_TextChanged);
            // 
            // mBrowseButton
            // 
            this.mBrowseButton.Dock = System.Windows.Forms.DockStyle.Fill;
            this.mBrowseButton.Location = new System.Drawing.Point(542, 79);
            this.mBrowseButton.Name = "mBrowseButton";
            this.mBrowseButton.Size = new System.Drawing.Size(75, 23);
            this.mBrowseButton.TabIndex = 20;
            this.mBrowseButton.Text = "B&rowse...";
            this.mBrowseButton.UseVisualStyleBackColor = true;
            this.mBrowseButton.Click += new System.EventHandler(this.mBrowseButton_Click);
            // 
            // mExportSelectFileDescriptionLabel
            // 
            this.mExportSelectFileDescriptionLabel.AutoEllipsis = true;
            this.mExportSelectFileDescriptionLabel.AutoSize = true;
            this.tableLayoutPanel1.SetColumnSpan(this.mExportSelectFileDescriptionLabel, 2);
            this.mExportSelectFileDescriptionLabel.Dock = System.Windows.Forms.DockStyle.Fill;
            this.mExportSelectFileDescriptionLabel.Font = new System.Drawing.Font("Tahoma", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(238)));
            this.mExportSelectFileDescriptionLabel.Location = new System.Drawing.Point(23, 23);
            this.mExportSelectFileDescriptionLabel.Name = "mExportSelectFileDescriptionLabel";
            this.mExportSelectFileDescriptionLabel.Size = new System.Drawing.Size(594, 32);
            this.mExportSelectFileDescriptionLabel.TabIndex = 18;
            this.mExportSelectFileDescriptionLabel.Text = "Please provide name and path for the DMA file and click \'Next\'. You can also provi" +
    "de a comment for the file; it will be displayed when the file is imported.";
            // 
            // mExportSelectFileLabel
            // 
            this.mExportSelectFileLabel.AutoEllipsis = true;
            this.mExportSelectFileLabel.AutoSize = true;
            this.tableLayoutPanel1.SetColumnSpan(this.mExportSelectFileLabel, 2);
            this.mExportSelectFileLabel.Dock = System.Windows.Forms.DockStyle.Fill;
            this.mExportSelectFileLabel.Font = new System.Drawing.Font("Tahoma", 14.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(238)));
            this.mExportSelectFileLabel.Location = new System.Drawing.Point(23, 0);
            this.mExportSelectFileLabel.Name = "mExportSelectFileLabel";
            this.mExportSelectFileLabel.Size = new System.Drawing.Size(594, 23);
            this.mExportSelectFileLabel.TabIndex = 17;
            this.mExportSelectFileLabel.Text = "Export Data Models - Select File";
            this.mExportSelectFileLabel.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
            // 
            // mUserCommentDescriptionLabel
            // 
            this.mUserCommentDescriptionLabel.AutoSize = true;
            this.mUserCommentDescriptionLabel.Dock = System.Windows.Forms.DockStyle.Fill;
            this.mUserCommentDescriptionLabel.Font = new System.Drawing.Font("Tahoma", 9F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(238)));
            this.mUserCommentDescriptionLabel.Location = new System.Drawing.Point(23, 112);
            this.mUserCommentDescriptionLabel.Name = "mUserCommentDescriptionLabel";
            this.mUserCommentDescriptionLabel.Size = new System.Drawing.Size(513, 14);
            this.mUserCommentDescriptionLabel.TabIndex = 22;
            this.mUserCommentDescriptionLabel.Text = "File description:";
            // 
            // mUserCommentTextBox
            // 
            this.tableLayoutPanel1.SetColumnSpan(this.mUserCommentTextBox, 2);
            this.mUserCommentTextBox.Dock = System.Windows.Forms.DockStyle.Fill;
            this.mUserCommentTextBox.Location = new System.Drawing.Point(23, 129);
            this.mUserCommentTextBox.Name = "mUserCommentTextBox";
            this.mUserCommentTextBox.ScrollBars = System.Windows.Forms.RichTextBoxScrollBars.Vertical;
            this.mUserCommentTextBox.Size = new System.Drawing.Size(594, 168);
            this.mUserCommentTextBox.TabIndex = 23;
            this.mUserCommentTextBox.Text = "";
            this.mUserCommentTextBox.Enter += new System.EventHandler(this.mUserCommentTextBox_Enter);
            this.mUserCommentTextBox.Leave += new System.EventHandler(this.mUserCommentTextBox_Leave);
            // 
            // tableLayoutPanel1
            // 
            this.tableLayoutPanel1.ColumnCount = 4;
            this.tableLayoutPanel1.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20F));
            this.tableLayoutPanel1.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100F));
            this.tableLayoutPanel1.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle());
            this.tableLayoutPanel1.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20F));
            this.tableLayoutPanel1.Controls.Add(this.mExportSelectFileLabel, 1, 0);
            this.tableLayoutPanel1.Controls.Add(this.mUserCommentTextBox, 1, 7);
            this.tableLayoutPanel1.Controls.Add(this.mExportSelectFileDescriptionLabel, 1, 1);
            this.tableLayoutPanel1.Controls.Add(this.mUserCommentDescriptionLabel, 1, 6);
            this.tableLayoutPanel1.Controls.Add(this.mDMAFilePathTextBox, 1, 4);
            this.tableLayoutPanel1.Controls.Add(this.mBrowseButton, 2, 4);
            this.tableLayoutPanel1.Controls.Add(this.mDMAFilePathLabel, 1, 3);
            this.tableLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Fill;
            this.tableLayoutPanel1.Location = new System.Drawing.Point(0, 100);
            this.tableLayoutPanel1.Name = "tableLayoutPanel1";
            this.tableLayoutPanel1.RowCount = 9;
            this.tableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.tableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.tableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 7F));
            this.tableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.tableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.tableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 7F));
            this.tableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.tableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100F));
            this.tableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20F));
            this.tableLayoutPanel1.Size = new System.Drawing.Size(640, 320);
            this.tableLayoutPanel1.TabIndex = 24;
            // 
            // mErrorProvider
            // 
            this.mErrorProvider.ContainerControl = this;
            // 
            // ExportSelectFilePage
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.CancelEnabled = true;
            this.CancelVisible = true;
            this.Controls.Add(this.tableLayoutPanel1);
            this.Name = "ExportSelectFilePage";
            this.NextVisible = true;
            this.Size = new System.Drawing.Size(640, 420);
            this.Enter += new System.EventHandler(this.ExportSelectFilePage_Enter);
            this.Controls.SetChildIndex(this.tableLayoutPanel1, 0);
            this.tableLayoutPanel1.ResumeLayout(false);
            this.tableLayoutPanel1.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.mErrorProvider)).EndInit();
            this.ResumeLayout(false);
            this.PerformLayout();

        }
        #endregion
    }
}
