using System;
using System.Drawing;
using System.Windows.Forms;
using Melrovex.Globalization;

namespace TORVATRA.Wizard.Pages.ImportExport
{
    /// <summary>
    /// Import, second step: shows what the archive holds (its index and description versions, the user's comment) and
    /// lets the user install all its models or choose them.
    /// </summary>
    public class ImportOptionsPage : TORVATRAPageBase
    {
        #region Fields

        private Label mImportOptionsLabel;
        private Label mDMAFileNameLabel;
        private Label mIndexVersionLabel;
        private Label mDescriptionVersionLabel;
        private Label mUserCommentLabel;
        private TextBox mUserCommentTextBox;
        private RadioButton mInstallAllRadioButton;
        private RadioButton mSelectModelsRadioButton;
        private TableLayoutPanel tableLayoutPanel1;

        private string mIndexVersion = string.Empty;
        private string mDescriptionVersion = string.Empty;
        private string mDMAFileName = string.Empty;

        #endregion

        #region Properties

        public string IndexVersion
        {
            get { return mIndexVersion; }
            set
            {
                mIndexVersion = value ?? string.Empty;
                SetControlsTextInCurentLanguage();
            }
        }

        /// <summary>
        /// Red when the archive's index version is not compatible.
        /// </summary>
        public Color IndexColor
        {
            get { return mIndexVersionLabel.ForeColor; }
            set { mIndexVersionLabel.ForeColor = value; }
        }

        public string UserComment
        {
            get { return mUserCommentTextBox.Text; }
            set { mUserCommentTextBox.Text = value ?? string.Empty; }
        }

        public string DescriptionVersion
        {
            get { return mDescriptionVersion; }
            set
            {
                mDescriptionVersion = value ?? string.Empty;
                SetControlsTextInCurentLanguage();
            }
        }

        public string DMAFileName
        {
            get { return mDMAFileName; }
            set
            {
                mDMAFileName = value ?? string.Empty;
                SetControlsTextInCurentLanguage();
            }
        }

        #endregion

        #region Constructor

        public ImportOptionsPage()
        {
            // The wizard looks this page up by this name.
            mName = "ImportSelectMode";

            InitializeComponent();
            SetControlsTextInCurentLanguage();

            mNextPages.Add("ImportStartInfo", false);
            mNextPages.Add("AddSelectLanguage", false);
        }

        #endregion

        #region Private Functions

        private void SetControlsTextInCurentLanguage()
        {
            mImportOptionsLabel.Text = LanguageResources.GetString("ImportOptionsPageMainText");
            mDMAFileNameLabel.Text = string.Format("{0} {1}", LanguageResources.GetString("DMAFilePath"), mDMAFileName);
            mIndexVersionLabel.Text = string.Format("{0} {1}", LanguageResources.GetString("IndexVersion"), mIndexVersion);
            mDescriptionVersionLabel.Text = string.Format("{0} {1}", LanguageResources.GetString("DescriptionVersion"), mDescriptionVersion);
            mUserCommentLabel.Text = LanguageResources.GetString("FileDescription");
            mInstallAllRadioButton.Text = LanguageResources.GetString("InstallAllDataModels");
            mSelectModelsRadioButton.Text = LanguageResources.GetString("SelectDataModelsToInstall");
        }

        private void InitializeComponent()
        {
            this.tableLayoutPanel1 = new TableLayoutPanel();
            this.mImportOptionsLabel = new Label();
            this.mDMAFileNameLabel = new Label();
            this.mIndexVersionLabel = new Label();
            this.mDescriptionVersionLabel = new Label();
            this.mUserCommentLabel = new Label();
            this.mUserCommentTextBox = new TextBox();
            this.mInstallAllRadioButton = new RadioButton();
            this.mSelectModelsRadioButton = new RadioButton();
            this.tableLayoutPanel1.SuspendLayout();
            this.SuspendLayout();

            this.tableLayoutPanel1.ColumnCount = 1;
            this.tableLayoutPanel1.Dock = DockStyle.Fill;
            this.tableLayoutPanel1.Controls.Add(this.mImportOptionsLabel);
            this.tableLayoutPanel1.Controls.Add(this.mDMAFileNameLabel);
            this.tableLayoutPanel1.Controls.Add(this.mIndexVersionLabel);
            this.tableLayoutPanel1.Controls.Add(this.mDescriptionVersionLabel);
            this.tableLayoutPanel1.Controls.Add(this.mUserCommentLabel);
            this.tableLayoutPanel1.Controls.Add(this.mUserCommentTextBox);
            this.tableLayoutPanel1.Controls.Add(this.mInstallAllRadioButton);
            this.tableLayoutPanel1.Controls.Add(this.mSelectModelsRadioButton);

            this.mImportOptionsLabel.AutoSize = true;
            this.mImportOptionsLabel.Font = new Font(this.Font, FontStyle.Bold);
            this.mDMAFileNameLabel.AutoSize = true;
            this.mIndexVersionLabel.AutoSize = true;
            this.mDescriptionVersionLabel.AutoSize = true;
            this.mUserCommentLabel.AutoSize = true;
            this.mUserCommentTextBox.Dock = DockStyle.Fill;
            this.mUserCommentTextBox.Multiline = true;
            this.mUserCommentTextBox.ReadOnly = true;
            this.mUserCommentTextBox.Height = 80;
            this.mInstallAllRadioButton.AutoSize = true;
            this.mInstallAllRadioButton.Checked = true;
            this.mSelectModelsRadioButton.AutoSize = true;

            this.CancelEnabled = true;
            this.CancelVisible = true;
            this.NextEnabled = true;
            this.NextVisible = true;
            this.PreviousEnabled = true;
            this.PreviousVisible = true;
            this.Controls.Add(this.tableLayoutPanel1);
            this.Name = "ImportOptionsPage";
            this.Size = new Size(640, 420);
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

        /// <summary>
        /// Installing all models goes to the import summary; choosing them goes through the language and model pages.
        /// </summary>
        public override string Next
        {
            get { return mInstallAllRadioButton.Checked ? "ImportStartInfo" : "AddSelectLanguage"; }
        }

        public override void ResetPage()
        {
            mInstallAllRadioButton.Checked = true;
        }

        public override bool ValidatePage()
        {
            return true;
        }

        #endregion
    }
}
