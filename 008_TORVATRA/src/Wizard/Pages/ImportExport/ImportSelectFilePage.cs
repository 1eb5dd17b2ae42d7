using System;
using System.IO;
using System.Windows.Forms;
using Melrovex.Globalization;

namespace TORVATRA.Wizard.Pages.ImportExport
{
    /// <summary>
    /// Import, first step: the user picks the data-models archive to import.
    /// </summary>
    public class ImportSelectFilePage : TORVATRAPageBase
    {
        #region Fields

        private Label mImportSelectFileLabel;
        private Label mImportSelectFileDescriptionLabel;
        private Label mDMAFilePathLabel;
        private TextBox mDMAFilePathTextBox;
        private Button mBrowseButton;
        private TableLayoutPanel tableLayoutPanel1;

        #endregion

        #region Properties

        public string DMAFilePath
        {
            get { return mDMAFilePathTextBox.Text; }
            set { mDMAFilePathTextBox.Text = value; }
        }

        #endregion

        #region Constructor

        public ImportSelectFilePage()
        {
            // The wizard looks this page up by this name.
            mName = "ImportSelectFile";

            InitializeComponent();
            SetControlsTextInCurentLanguage();

            // The archive is read on the progress page, which then goes on to the import options.
            mNextPages.Add("OperationProgress", false);
        }

        #endregion

        #region Private Functions

        private void SetControlsTextInCurentLanguage()
        {
            mImportSelectFileLabel.Text = LanguageResources.GetString("ImportSelectFilePageMainText");
            mImportSelectFileDescriptionLabel.Text = LanguageResources.GetString("ImportSelectFilePageMainDescription");
            mDMAFilePathLabel.Text = LanguageResources.GetString("DMAFilePath");
            mBrowseButton.Text = LanguageResources.GetString("Browse");
        }

        private void InitializeComponent()
        {
            this.tableLayoutPanel1 = new TableLayoutPanel();
            this.mImportSelectFileLabel = new Label();
            this.mImportSelectFileDescriptionLabel = new Label();
            this.mDMAFilePathLabel = new Label();
            this.mDMAFilePathTextBox = new TextBox();
            this.mBrowseButton = new Button();
            this.tableLayoutPanel1.SuspendLayout();
            this.SuspendLayout();

            this.tableLayoutPanel1.ColumnCount = 2;
            this.tableLayoutPanel1.ColumnStyles.Add(new ColumnStyle(SizeType.Percent, 100F));
            this.tableLayoutPanel1.ColumnStyles.Add(new ColumnStyle(SizeType.AutoSize));
            this.tableLayoutPanel1.Dock = DockStyle.Fill;
            this.tableLayoutPanel1.Controls.Add(this.mImportSelectFileLabel, 0, 0);
            this.tableLayoutPanel1.SetColumnSpan(this.mImportSelectFileLabel, 2);
            this.tableLayoutPanel1.Controls.Add(this.mImportSelectFileDescriptionLabel, 0, 1);
            this.tableLayoutPanel1.SetColumnSpan(this.mImportSelectFileDescriptionLabel, 2);
            this.tableLayoutPanel1.Controls.Add(this.mDMAFilePathLabel, 0, 2);
            this.tableLayoutPanel1.SetColumnSpan(this.mDMAFilePathLabel, 2);
            this.tableLayoutPanel1.Controls.Add(this.mDMAFilePathTextBox, 0, 3);
            this.tableLayoutPanel1.Controls.Add(this.mBrowseButton, 1, 3);

            this.mImportSelectFileLabel.AutoSize = true;
            this.mImportSelectFileLabel.Font = new System.Drawing.Font(this.Font, System.Drawing.FontStyle.Bold);
            this.mImportSelectFileDescriptionLabel.AutoSize = true;
            this.mDMAFilePathLabel.AutoSize = true;
            this.mDMAFilePathTextBox.Dock = DockStyle.Fill;
            this.mDMAFilePathTextBox.TextChanged += new EventHandler(this.mDMAFilePathTextBox_TextChanged);
            this.mBrowseButton.AutoSize = true;
            this.mBrowseButton.Click += new EventHandler(this.mBrowseButton_Click);

            this.CancelEnabled = true;
            this.CancelVisible = true;
            this.NextVisible = true;
            this.PreviousVisible = true;
            this.PreviousEnabled = true;
            this.Controls.Add(this.tableLayoutPanel1);
            this.Name = "ImportSelectFilePage";
            this.Size = new System.Drawing.Size(640, 420);
            this.tableLayoutPanel1.ResumeLayout(false);
            this.tableLayoutPanel1.PerformLayout();
            this.ResumeLayout(false);
        }

        #endregion

        #region Overrides

        public override void ChangeLanguage()
        {
            SetControlsTextInCurentLanguage();
            base.ChangeLanguage();
        }

        public override string Next
        {
            get { return "OperationProgress"; }
        }

        public override void ResetPage()
        {
            mDMAFilePathTextBox.Text = string.Empty;
        }

        public override void EnterPage(string previous)
        {
            mNextEnabled = ValidatePage();
            base.EnterPage(previous);
        }

        /// <summary>
        /// Valid once the chosen archive exists.
        /// </summary>
        public override bool ValidatePage()
        {
            return File.Exists(mDMAFilePathTextBox.Text);
        }

        #endregion

        #region Events

        private void mDMAFilePathTextBox_TextChanged(object sender, EventArgs e)
        {
            mNextEnabled = ValidatePage();
            SendPageChangedEvent();
        }

        private void mBrowseButton_Click(object sender, EventArgs e)
        {
            using (OpenFileDialog openFileDialog = new OpenFileDialog())
            {
                // The extension comes from the language resources without a leading dot, as on the export page.
                openFileDialog.DefaultExt = LanguageResources.GetString("DMAExtension");
                openFileDialog.Filter = string.Format("{0} (*.{1})|*.{1}",
                    LanguageResources.GetString("DataModelsArchive"),
                    LanguageResources.GetString("DMAExtension"));

                if (openFileDialog.ShowDialog(this.ParentForm) == DialogResult.OK)
                {
                    mDMAFilePathTextBox.Text = openFileDialog.FileName;
                }
            }
        }

        #endregion
    }
}
