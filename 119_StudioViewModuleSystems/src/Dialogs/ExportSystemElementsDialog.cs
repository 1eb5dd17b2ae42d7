/*
 * Adds an export step to the selectable system-elements dialog. ActionMethod opens a save prompt
 * filtered to the system-archive extension. A confirmed choice stores the path in DstStoragePath,
 * sets DialogResult to OK and closes the form. The constructor must run InitializeComponent before
 * ChangeLanguage, because ChangeLanguage writes to mSubTitleLabel, which InitializeComponent
 * creates.
 */
using System.Windows.Forms;
using Melrovex.Globalization;
using Studio.Infrastructure;
using Studio.View.Module.General.Utils;
using Studio.View.Module.Systems.TLV;

namespace Studio.View.Module.Systems.Dialogs
{
    public class ExportSystemElementsDialog : SelectableSystemElementsDialog
    {
        private System.ComponentModel.IContainer components;
        private System.Windows.Forms.Label mSubTitleLabel;
        private System.Windows.Forms.Label mLabelSeparator;
        /// <summary>
        /// Holds the chosen archive path only after the save prompt returns OK. If the prompt is
        /// cancelled, it keeps its previous value, null on a new dialog.
        /// </summary>
        public string DstStoragePath { get; protected set; }


        public ExportSystemElementsDialog(SelectableTLVModel model)
            : base(model)
        {
            // Initialize the form (important)
            InitializeComponent();

            // Change language for this form;
            ChangeLanguage();
        }

        protected override void ActionMethod()
        {
            // If the prompt is cancelled, nothing is stored and this dialog stays open.
            ExportSystemElementsProcedure();
        }

        private void ExportSystemElementsProcedure()
        {
            // Using SaveFileDialog so the file is freed when exiting this method;
            using (SaveFileDialog fileDialog = new SaveFileDialog())
            {
                fileDialog.Title = LanguageResources.GetString(@"PleaseProvideSystemArchiveName");
                fileDialog.Filter = string.Format(@"{0} (*.{1})|*.{1}",
                    LanguageResources.GetString(@"SystemArchive"), Studio.Settings.Properties.Settings.Default.FileExtenstionSystemArchive);
                fileDialog.DefaultExt = Studio.Settings.Properties.Settings.Default.FileExtenstionSystemArchive;
                fileDialog.AddExtension = true;
                fileDialog.CheckPathExists = true;
                fileDialog.InitialDirectory = FileUtils.GetDefaultDirectory();
                fileDialog.ValidateNames = true;

                // Owning the prompt by the active form keeps it modal over the application window.
                if (fileDialog.ShowDialog(ServicesManager.Get<IApplicationController>().GetActiveForm()) == DialogResult.OK)
                {
                    DstStoragePath = fileDialog.FileName;

                    // Setting DialogResult before Close lets the caller of ShowDialog see OK
                    // rather than Cancel.
                    DialogResult = DialogResult.OK;
                    Close();
                }
            }
        }

        private void ChangeLanguage()
        {
            SetActionButtonText(LanguageResources.GetString(@"Export"));
            SetWindowTitleText(LanguageResources.GetString(@"ExportSystem"));

            // The localized format gets the localized "Export" word as its argument, and a
            // trailing period is appended.
            mSubTitleLabel.Text = $@"{string.Format(LanguageResources.GetString(@"SelectElementsToExport"), LanguageResources.GetString(@"Export"))}.";
        }

        /// <summary>
        ///     Clean up any resources being used.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing)
            {
                if (components != null)
                {
                    components.Dispose();
                }
            }

            base.Dispose(disposing);
        }

        #region Windows Form Designer generated code
        /// <summary>
        ///     Required method for Designer support - do not modify
        ///     the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            this.mSubTitleLabel = new System.Windows.Forms.Label();
            this.mLabelSeparator = new System.Windows.Forms.Label();
            this.mSubTitlePanel.SuspendLayout();
            // 
            // mSubTitleLabel
            // 
            this.mSubTitleLabel.Font = new System.Drawing.Font("Tahoma", 9F);
            this.mSubTitleLabel.Dock = System.Windows.Forms.DockStyle.Fill;
            this.mSubTitleLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            this.mSubTitleLabel.Padding = new Padding(14, 0, 0, 0);

            // 
            // mLabelSeparator
            // 
            this.mLabelSeparator.BackColor = System.Drawing.Color.FromArgb(224, 224, 224);
            this.mLabelSeparator.Dock = System.Windows.Forms.DockStyle.Bottom;
            this.mLabelSeparator.Location = new System.Drawing.Point(0, 69);
            this.mLabelSeparator.Name = "mLabelSeparator";
            this.mLabelSeparator.Size = new System.Drawing.Size(500, 1);
            this.mLabelSeparator.TabIndex = 1;

            // 
            // components
            // 
            this.components = new System.ComponentModel.Container();
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Text = "Export System";

            this.mSubTitlePanel.Controls.Add(this.mSubTitleLabel);
            this.mSubTitlePanel.Controls.Add(this.mLabelSeparator);
            this.mSubTitlePanel.ResumeLayout();
        }
        #endregion
    }
}
