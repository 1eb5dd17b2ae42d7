using System.Windows.Forms;
using Melrovex.Globalization;
using Studio.Data.Library;
using Studio.Data.Model;
using Studio.Infrastructure;
using Studio.View.Module.Systems.TLV;

namespace Studio.View.Module.Systems.Dialogs
{
    /// <summary>
    /// "Import System" dialog
    /// </summary>
    public partial class ImportSystemElementsDialog : SelectableSystemElementsDialog
    {
        #region Fields

        private SelectableTLVModel model;

        private string dstInternalElementPath;
        private string dstPresentedElementPath;

        #endregion Fields

        #region Constructors

        /// <summary>
        /// Initializes a new instance of the <see cref="ImportSystemElementsDialog"/> class.
        /// </summary>
        /// <param name="model">The model.</param>
        /// <param name="dstStoragePath">Destination for import.</param>
        /// <param name="dstInternalElementPath">Destination package for import.</param>
        public ImportSystemElementsDialog(SelectableTLVModel model, string dstStoragePath, string dstPresentedElementPath, string dstInternalElementPath)
            : base(model)
        {
            this.model = model;
            this.dstInternalElementPath = dstInternalElementPath;
            this.dstPresentedElementPath = dstPresentedElementPath;
            DstStoragePath = dstStoragePath;

            //Flat import
            flatImportCb.Visible = true;
                   
            // InitializeComponent runs after the base constructor, so flatImportCb, which this
            // partial does not create, already exists when it is shown above. The labels used by
            // ChangeLanguage only exist after this call.
            InitializeComponent();

            // This must come after InitializeComponent because it writes to mSubTitleLabel and
            // mDestinationPathLabel.
            ChangeLanguage();

            //Set tooltips 
            var tooltip = new ToolTip() { AutoPopDelay = 15000};
            tooltip.SetToolTip(flatImportCb, LanguageResources.GetString("WhenEnabledOnlyDevicesAreImported"));

            // When no presented path is given, ChangeLanguage leaves this label's text unset, so
            // it is hidden rather than shown empty.
            mDestinationPathLabel.Visible = !string.IsNullOrEmpty(dstPresentedElementPath);
        }

        #endregion Constructors

        #region Properties

        /// <summary>
        /// Gets the destination storage path.
        /// </summary>
        /// <value>The destination path.</value>
        public string DstStoragePath { get; protected set; }

        /// <summary>
        /// Ignore hierarchy 
        /// </summary>
        /// <value>
        /// <c>true</c> if ignored; otherwise, <c>false</c>.
        /// </value>
        public bool IgnoreHierarchy
        {
            // This is read by the caller after the dialog closes. When true, only devices are
            // imported.
            get { return flatImportCb.Checked; }
        }

        #endregion Properties

        #region Methods

        /// <summary>
        /// Action method
        /// </summary>
        protected override void ActionMethod()
        {
            // Closing with OK happens only inside this procedure, after a storage path is known.
            ImportSystemElementsProdecure();
        }

        /// <summary>
        /// Prodecure for importing system elements
        /// </summary>
        private void ImportSystemElementsProdecure()
        {
            // If there is no directory then retrieve it
            if (string.IsNullOrEmpty(DstStoragePath))
            {
                IElement element = null;               

                //get model
                if (this.model == null || this.model.Root == null || this.model.Root.Data == null || this.model.Root.Data.Data == null)
                    return;

                // This assumes the root data implements IHostStorage; any other type throws
                // InvalidCastException here.
                element = this.model.Root.Data.Data.Storage;

                //get default storage path
                string storagePath = FileUtilities.GetFileName(General.Utils.FileUtils.GetDefaultDirectory(), element.Name,
                    Settings.Properties.Settings.Default.FileExtenstionSystem);

                string defaultName = LanguageResources.GetString("NewSystem");

                //get storage maintain dialog
                using (StorageMaintainDialog storageMaintain = new StorageMaintainDialog(defaultName, defaultName, element.Name, element.Description, storagePath, false))
                {
                    // On cancel the method returns without setting DialogResult, so the dialog
                    // stays open, DstStoragePath stays empty and the user can run the action
                    // again.
                    if (storageMaintain.ShowDialog(ServicesManager.Get<IApplicationController>().GetActiveForm()) != DialogResult.OK)
                        return;
                    // The caller reads DstStoragePath after the dialog closes, so it must be
                    // filled before OK is set.
                    DstStoragePath = storageMaintain.StoragePath;
                }
            }

            // Clean up and return.            
            DialogResult = DialogResult.OK;
            // DialogResult is set before Close so that ShowDialog returns OK to the caller.
            Close();
        }

        /// <summary>
        /// Changes the language.
        /// </summary>
        private void ChangeLanguage()
        {
            SetActionButtonText(LanguageResources.GetString("Import"));
            SetWindowTitleText(LanguageResources.GetString("ImportSystemElements"));
            // The resource string takes the "Import" text as {0}, and a period is appended to the
            // result.
            mSubTitleLabel.Text = string.Format("{0}.",
                string.Format(LanguageResources.GetString("SelectElementsToImport"),
                    LanguageResources.GetString("Import")));

            //destination path
            if (!string.IsNullOrEmpty(dstPresentedElementPath))
            {
                // The label reads "<DestinationPath>: <path>".
                mDestinationPathLabel.Text = $"{LanguageResources.GetString("DestinationPath")}: {dstPresentedElementPath}";
            }

            //flat import
            flatImportCb.Text = LanguageResources.GetString("FlatImport");
        }
        #endregion Methods

        #region Win Forms Designer

        /// <summary>
        /// Clean up any resources being used.
        /// </summary>
        /// <param name="disposing">true if managed resources should be disposed; otherwise, false.</param>
        protected override void Dispose(bool disposing)
        {
            // components is only non-null after InitializeComponent has run.
            if (disposing && (this.components != null))
            {
                this.components.Dispose();
            }
            base.Dispose(disposing);
        }

        #endregion Win Forms Designer
    }
}
