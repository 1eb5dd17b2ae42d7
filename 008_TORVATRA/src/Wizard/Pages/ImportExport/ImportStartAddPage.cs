using System.Drawing;
using System.Windows.Forms;
using Melrovex.Globalization;

namespace TORVATRA.Wizard.Pages.ImportExport
{
    /// <summary>
    /// Import, last step before installing: lists the models of the archive with their languages and suppliers, and the
    /// size to install.
    /// </summary>
    public class ImportStartAddPage : TORVATRAPageBase
    {
        #region Fields

        private Label mImportStartLabel;
        private Label mImportStartDescriptionLabel;
        private ListView mModelsListView;
        private ColumnHeader mModelColumn;
        private ColumnHeader mLanguageColumn;
        private ColumnHeader mSupplierColumn;
        private Label mInstallSizeLabel;
        private TableLayoutPanel tableLayoutPanel1;

        private long mInstallSize;

        #endregion

        #region Properties

        public ListView ModelsListView
        {
            get { return mModelsListView; }
        }

        public long InstallSize
        {
            get { return mInstallSize; }
            set
            {
                mInstallSize = value;
                SetControlsTextInCurentLanguage();
            }
        }

        #endregion

        #region Constructor

        public ImportStartAddPage()
        {
            // The wizard looks this page up by this name.
            mName = "ImportStartInfo";

            InitializeComponent();
            SetControlsTextInCurentLanguage();

            mNextPages.Add("OperationProgress", false);
        }

        #endregion

        #region Private Functions

        private void SetControlsTextInCurentLanguage()
        {
            mImportStartLabel.Text = LanguageResources.GetString("ImportStartAddPageMainText");
            mImportStartDescriptionLabel.Text = LanguageResources.GetString("ImportStartAddPageMainDescription");
            mModelColumn.Text = LanguageResources.GetString("Model");
            mLanguageColumn.Text = LanguageResources.GetString("Language");
            mSupplierColumn.Text = LanguageResources.GetString("Supplier");
            mInstallSizeLabel.Text = string.Format("{0} {1:N2} KB", LanguageResources.GetString("InstallSize"), mInstallSize / 1024.0);
        }

        private void InitializeComponent()
        {
            this.tableLayoutPanel1 = new TableLayoutPanel();
            this.mImportStartLabel = new Label();
            this.mImportStartDescriptionLabel = new Label();
            this.mModelsListView = new ListView();
            this.mModelColumn = new ColumnHeader();
            this.mLanguageColumn = new ColumnHeader();
            this.mSupplierColumn = new ColumnHeader();
            this.mInstallSizeLabel = new Label();
            this.tableLayoutPanel1.SuspendLayout();
            this.SuspendLayout();

            this.tableLayoutPanel1.ColumnCount = 1;
            this.tableLayoutPanel1.RowCount = 4;
            this.tableLayoutPanel1.RowStyles.Add(new RowStyle(SizeType.AutoSize));
            this.tableLayoutPanel1.RowStyles.Add(new RowStyle(SizeType.AutoSize));
            this.tableLayoutPanel1.RowStyles.Add(new RowStyle(SizeType.Percent, 100F));
            this.tableLayoutPanel1.RowStyles.Add(new RowStyle(SizeType.AutoSize));
            this.tableLayoutPanel1.Dock = DockStyle.Fill;
            this.tableLayoutPanel1.Controls.Add(this.mImportStartLabel, 0, 0);
            this.tableLayoutPanel1.Controls.Add(this.mImportStartDescriptionLabel, 0, 1);
            this.tableLayoutPanel1.Controls.Add(this.mModelsListView, 0, 2);
            this.tableLayoutPanel1.Controls.Add(this.mInstallSizeLabel, 0, 3);

            this.mImportStartLabel.AutoSize = true;
            this.mImportStartLabel.Font = new Font(this.Font, FontStyle.Bold);
            this.mImportStartDescriptionLabel.AutoSize = true;
            this.mModelsListView.Columns.AddRange(new ColumnHeader[] { this.mModelColumn, this.mLanguageColumn, this.mSupplierColumn });
            this.mModelsListView.Dock = DockStyle.Fill;
            this.mModelsListView.FullRowSelect = true;
            this.mModelsListView.ShowItemToolTips = true;
            this.mModelsListView.View = View.Details;
            this.mModelColumn.Width = 200;
            this.mLanguageColumn.Width = 200;
            this.mSupplierColumn.Width = 200;
            this.mInstallSizeLabel.AutoSize = true;

            this.CancelEnabled = true;
            this.CancelVisible = true;
            this.NextVisible = true;
            this.PreviousEnabled = true;
            this.PreviousVisible = true;
            this.Controls.Add(this.tableLayoutPanel1);
            this.Name = "ImportStartAddPage";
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

        public override string Next
        {
            get { return "OperationProgress"; }
        }

        public override void ResetPage()
        {
            mModelsListView.Items.Clear();
            InstallSize = 0;
        }

        public override bool ValidatePage()
        {
            return mModelsListView.Items.Count > 0;
        }

        #endregion
    }
}
