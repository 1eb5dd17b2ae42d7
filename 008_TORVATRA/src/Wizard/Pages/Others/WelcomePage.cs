/*
 * Runs the wizard's opening page, where the user picks one of five data-model operations with
 * radio buttons and Next turns the checked button into the name of the following page. The
 * constructor registers the five page names in mNextPages with false. Each time the page is
 * entered, UpdateLoadedPages shows only the options whose flag is true. It also hides remove and
 * export while Commons.DataModelsInstalled is false, and hides index unless an admin switch is on
 * the command line. The CheckedChanged handlers set mNextEnabled and call SendPageChangedEvent so
 * the surrounding wizard can refresh its buttons.
 */
using System;
using System.Windows.Forms;

using Framework;
using Melrovex.Globalization;
using TORVATRA.Driver.Common;

namespace TORVATRA.Wizard.Pages.Others
{
    /// <summary>
    /// Creates a <see cref="TORVATRAPageBase"/> and display a specific layout based on user
    /// selection.
    /// </summary>
    public class WelcomePage : TORVATRAPageBase
    {
        #region Constructor

        public WelcomePage()
        {
            mName = "Welcome";
            // InitializeComponent creates every control that the language update and the later
            // methods touch, so it has to run before them.
            InitializeComponent();

            if(!DesignMode)
            {
                // Set the controls text in current selected language.
                SetControlsTextInCurentLanguage();
            }

            // Add the default pages.
            mNextPages.Add("AddSelectSource", false);
            // Like the entry above, these start as false. The same page names are read in
            // UpdateLoadedPages and returned by Next, so a name changed here must be changed in
            // all three places.
            mNextPages.Add("ExportSelectFile", false);
            mNextPages.Add("ImportSelectFile", false);
            mNextPages.Add("IndexModels", false);
            mNextPages.Add("RemoveSelectModels", false);
        }
        #endregion

        #region NonPublic methods
        /// <summary>
        /// Sets the text contained by controls in current selected language.
        /// </summary>
        private void SetControlsTextInCurentLanguage()
        {
            // The resource keys keep the ampersand, so the localized caption keeps its access key.
            // The designer gives the index button the text In&dex, and this call replaces it at
            // runtime.
            this.mAddModelsRadioButton.Text = LanguageResources.GetString( "&Add" );
            this.mRemoveModelsRadioButton.Text = LanguageResources.GetString( "&Remove" );
            this.mImportModelsRadioButton.Text = LanguageResources.GetString( "&Import" );
            this.mExportModelsRadioButton.Text = LanguageResources.GetString( "&Export" );
            this.mIndexModelsRadioButton.Text = LanguageResources.GetString( "&Index" );

            // The keys are looked up exactly as written, so they must match the resource entries
            // character for character.
            this.mWelcomeLabel.Text = LanguageResources.GetString( "WelcomPageMainText" );
            this.mWelcomeDescriptionLabel.Text = LanguageResources.GetString( "WelcomPageMainDescription" );

            this.mAddDescription.Text = LanguageResources.GetString( "WelcomPageAddDescription" );
            this.mRemoveDescription.Text = LanguageResources.GetString( "WelcomePageRemoveDescription" );
            this.mExportDescription.Text = LanguageResources.GetString( "WelcomePageExportDescription" );
            this.mImportDescription.Text = LanguageResources.GetString( "WelcomePageImportDescription" );
            this.mIndexDescription.Text = LanguageResources.GetString( "WelcomePageIndexDescription" );
        }
        #endregion

        #region Properties
        /// <summary>
        /// Gets the next page that should be shown based on user selection.
        /// </summary>
        public override string Next
        {
            // The radio buttons share tableLayoutPanel1, so at most one is checked. The order of
            // the tests therefore only decides which name comes back, never which of two checked
            // buttons wins.
            get
            {
                // Go to the next page based on user selection.
                if (this.mAddModelsRadioButton.Checked)
                {
                    return "AddSelectSource";
                }
                else if (this.mRemoveModelsRadioButton.Checked)
                {
                    return "RemoveSelectModels";
                }
                else if(this.mExportModelsRadioButton.Checked)
                {
                    return "ExportSelectFile";
                }
                else if (this.mImportModelsRadioButton.Checked)
                {
                    return "ImportSelectFile";
                }
                else if (this.mIndexModelsRadioButton.Checked)
                {
                    return "IndexModels";
                }
                else
                {
                    // Reached when every button is unchecked, for example after ResetPage found no
                    // visible option to check.
                    throw new InvalidOperationException("No valid option selected.");
                }
            }
        }
        #endregion

        #region Public methods
        /// <summary>
        /// Changes the resources language to the current selected language.
        /// </summary>
        public override void ChangeLanguage()
        {
            // The finally block makes base.ChangeLanguage run even if a resource lookup throws;
            // the exception still reaches the caller afterwards.
            try
            {
                // Updates the controls.
                SetControlsTextInCurentLanguage();
            }
            finally
            {
                // Change language of the base control.
                base.ChangeLanguage();
            }
        }

        /// <summary>
        /// Displays WelcomePage content.
        /// </summary>
        /// <param name="previous">Name of the previous page.</param>
        public override void EnterPage(string previous)
        {
            // Shows the option panel.
            OptionVisible = true;

            // UpdateLoadedPages runs after the base call, so the shown options reflect the
            // mNextPages flags and the install state at the moment of entry.
            base.EnterPage(previous);

            // Enable pages based on pages that are loaded.
            UpdateLoadedPages();
        }

        /// <summary>
        /// Hides WelcomePage content.
        /// </summary>
        public override void LeavePage()
        {
            // Hides the option panel.
            OptionVisible = false;

            // The option panel is hidden before the base class handles leaving the page.
            base.LeavePage();
        }

        /// <summary>
        /// Restores the page layout.
        /// </summary>
        public override void ResetPage()
        {
            // Set the control state based on visibility. Radio button control cannot be
            // visible and unchecked at the same time.
            if(mAddModelsRadioButton.Visible)
            {
                // The first visible option is checked in the order add, remove, import, export,
                // index. If none is visible, nothing changes. Setting Checked raises that button's
                // CheckedChanged handler, which updates mNextEnabled.
                mAddModelsRadioButton.Checked = true;
            }
            else if(mRemoveModelsRadioButton.Visible)
            {
                mRemoveModelsRadioButton.Checked = true;
            }
            else if (mImportModelsRadioButton.Visible)
            {
                mImportModelsRadioButton.Checked = true;
            }
            else if (mExportModelsRadioButton.Visible)
            {
                mExportModelsRadioButton.Checked = true;
            }
            else if (mIndexModelsRadioButton.Visible)
            {
                mIndexModelsRadioButton.Checked = true;
            }
        }

        /// <summary>
        /// Validates the page information.
        /// </summary>
        /// <returns><c>True</c> always.</returns>
        public override bool ValidatePage()
        {
            // The choice is gated through mNextEnabled in the CheckedChanged handlers, so
            // validation has nothing left to reject.
            return true;
        }
        #endregion

        #region Private methods
        /// <summary>
        /// Update the options based on the loaded pages.
        /// </summary>
        private void UpdateLoadedPages()
        {
            // The button and its description share one flag, so an option is shown or hidden as a
            // pair.
            mAddModelsRadioButton.Visible = mNextPages["AddSelectSource"];
            mAddDescription.Visible = mNextPages["AddSelectSource"];

            // Remove models can be done only if data models are installed.
            mRemoveDescription.Visible = mRemoveModelsRadioButton.Visible
                                    = Commons.DataModelsInstalled &&
                                      mNextPages["RemoveSelectModels"];

            // The remove pair above uses a chained assignment: the && result goes to the radio
            // button first, then the same value to the label. With no models installed, both stay
            // hidden whatever the flag says.
            mImportModelsRadioButton.Visible = mNextPages["ImportSelectFile"];
            mImportDescription.Visible = mNextPages["ImportSelectFile"];

            // Export models can be done only if data models are installed.
            mExportDescription.Visible = mExportModelsRadioButton.Visible
                    = Commons.DataModelsInstalled &&
                      mNextPages["ExportSelectFile"];

            // Index option should only be available when the application is ran with /admin parameter.
            bool isUserAnAdmin = false;

            // The first element is the executable path, which is compared like any other. The
            // match ignores case, so /ADMIN or -A also count, and the loop stops at the first
            // match.
            foreach (string argument in Environment.GetCommandLineArgs())
            {
                if(argument.Equals("/admin",StringComparison.OrdinalIgnoreCase) ||
                   argument.Equals("-admin", StringComparison.OrdinalIgnoreCase) ||
                   argument.Equals("/a", StringComparison.OrdinalIgnoreCase) ||
                   argument.Equals("-a", StringComparison.OrdinalIgnoreCase))
                {
                    isUserAnAdmin = true;
                    break;
                }
            }
            // Index is shown only when its page flag is true and an admin switch was found.
            mIndexModelsRadioButton.Visible = mNextPages["IndexModels"] && isUserAnAdmin;
            mIndexDescription.Visible = mNextPages["IndexModels"] && isUserAnAdmin;

            // With no models installed, Add is forced on. This unchecks whichever button was
            // checked and, if Add was not already checked, runs Add's handler, which enables Next.
            if (!Commons.DataModelsInstalled)
            {
                mAddModelsRadioButton.Checked = true;
            }
        }
        #endregion

        #region Control events
        /// <summary>
        /// CheckedChanged fires on both check and uncheck, and the outer test ignores the uncheck.
        /// With no models installed, Next is disabled and a warning is shown, owned by the first
        /// form in Application.OpenForms.
        /// </summary>
        private void mExportModelsRadioButton_CheckedChanged(object sender, EventArgs e)
        {
            if (mExportModelsRadioButton.Checked)
            {
                if (Commons.DataModelsInstalled)
                {
                    mNextEnabled = true;
                    SendPageChangedEvent();
                }
                else
                {
                    mNextEnabled = false;
                    SendPageChangedEvent();

                    Framework.MessageBox.Show( Application.OpenForms[0], LanguageResources.GetString("NoDataModelsInstalling"),
                                    LanguageResources.GetString("Warning"), MessageBoxButtons.OK, MessageBoxIcon.Warning);
                }
                
            }
        }

        /// <summary>
        /// This handler runs on both check and uncheck and always enables Next. For example, moving
        /// from Export with no models to Add: Export's handler sees Checked false and does nothing,
        /// then this one sets mNextEnabled true again.
        /// </summary>
        private void mAddModelsRadioButton_CheckedChanged(object sender, EventArgs e)
        {
            {
                mNextEnabled = true;
                SendPageChangedEvent();
            }
        }

        private void mRemoveModelsRadioButton_CheckedChanged(object sender, EventArgs e)
        {
            {
                mNextEnabled = true;
                SendPageChangedEvent();
            }
        }

        private void mImportModelsRadioButton_CheckedChanged(object sender, EventArgs e)
        {
            {
                mNextEnabled = true;
                SendPageChangedEvent();
            }
        }

        /// <summary>
        /// Same as the add, remove and import handlers: Next is enabled on either transition, since
        /// indexing has no install-state check here.
        /// </summary>
        private void mIndexModelsRadioButton_CheckedChanged(object sender, EventArgs e)
        {
            mNextEnabled = true;
            SendPageChangedEvent();
        }
        #endregion

        #region Component Designer generated code
        /// <summary>
        /// Required designer variable.
        /// </summary>
        private System.ComponentModel.IContainer components = null;

        /// <summary>
        /// Clean up any resources being used.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            // The components container is disposed only on an explicit dispose; the controls
            // inside tableLayoutPanel1 are released through the base class.
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose( disposing );
        }

        #region Windows Form Designer generated code
        /// <summary>
        /// Required method for Designer support - do not modify
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            this.mIndexDescription = new System.Windows.Forms.Label();
            this.mImportDescription = new System.Windows.Forms.Label();
            this.mExportDescription = new System.Windows.Forms.Label();
            this.mRemoveDescription = new System.Windows.Forms.Label();
            this.mAddDescription = new System.Windows.Forms.Label();
            this.mIndexModelsRadioButton = new System.Windows.Forms.RadioButton();
            this.mExportModelsRadioButton = new System.Windows.Forms.RadioButton();
            this.mImportModelsRadioButton = new System.Windows.Forms.RadioButton();
            this.mRemoveModelsRadioButton = new System.Windows.Forms.RadioButton();
            this.mAddModelsRadioButton = new System.Windows.Forms.RadioButton();
            this.mWelcomeDescriptionLabel = new System.Windows.Forms.Label();
            this.mWelcomeLabel = new System.Windows.Forms.Label();
            this.tableLayoutPanel1 = new System.Windows.Forms.TableLayoutPanel();
            this.tableLayoutPanel1.SuspendLayout();
            this.SuspendLayout();
            // 
            // mIndexDescription
            // 
            this.mIndexDescription.AutoEllipsis = true;
            this.mIndexDescription.Dock = System.Windows.Forms.DockStyle.Fill;
            this.mIndexDescription.Font = new System.Drawing.Font( "Tahoma", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(238)) );
            this.mIndexDescription.Location = new System.Drawing.Point( 156, 271 );
            this.mIndexDescription.Name = "mIndexDescription";
            this.mIndexDescription.Size = new System.Drawing.Size( 451, 51 );
            this.mIndexDescription.TabIndex = 33;
            this.mIndexDescription.Text = "Index data models in a folder. For internal use only.";
            this.mIndexDescription.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            this.mIndexDescription.UseMnemonic = false;
            // 
            // mImportDescription
            // 
            this.mImportDescription.AutoEllipsis = true;
            this.mImportDescription.Dock = System.Windows.Forms.DockStyle.Fill;
            this.mImportDescription.Font = new System.Drawing.Font( "Tahoma", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(238)) );
            this.mImportDescription.Location = new System.Drawing.Point( 156, 220 );
            this.mImportDescription.Name = "mImportDescription";
            this.mImportDescription.Size = new System.Drawing.Size( 451, 51 );
            this.mImportDescription.TabIndex = 32;
            this.mImportDescription.Text = "Add data models from a SCDM file.";
            this.mImportDescription.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            this.mImportDescription.UseMnemonic = false;
            // 
            // mExportDescription
            // 
            this.mExportDescription.AutoEllipsis = true;
            this.mExportDescription.Dock = System.Windows.Forms.DockStyle.Fill;
            this.mExportDescription.Font = new System.Drawing.Font( "Tahoma", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(238)) );
            this.mExportDescription.Location = new System.Drawing.Point( 156, 169 );
            this.mExportDescription.Name = "mExportDescription";
            this.mExportDescription.Size = new System.Drawing.Size( 451, 51 );
            this.mExportDescription.TabIndex = 31;
            this.mExportDescription.Text = "Export installed data models to SCDM (Compressed Data Models) file.";
            this.mExportDescription.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            this.mExportDescription.UseMnemonic = false;
            // 
            // mRemoveDescription
            // 
            this.mRemoveDescription.AutoEllipsis = true;
            this.mRemoveDescription.Dock = System.Windows.Forms.DockStyle.Fill;
            this.mRemoveDescription.Font = new System.Drawing.Font( "Tahoma", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(238)) );
            this.mRemoveDescription.Location = new System.Drawing.Point( 156, 118 );
            this.mRemoveDescription.Name = "mRemoveDescription";
            this.mRemoveDescription.Size = new System.Drawing.Size( 451, 51 );
            this.mRemoveDescription.TabIndex = 30;
            this.mRemoveDescription.Text = "Select this options to remove already installed data models.";
            this.mRemoveDescription.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            this.mRemoveDescription.UseMnemonic = false;
            // 
            // mAddDescription
            // 
            this.mAddDescription.AutoEllipsis = true;
            this.mAddDescription.Dock = System.Windows.Forms.DockStyle.Fill;
            this.mAddDescription.Font = new System.Drawing.Font( "Tahoma", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(238)) );
            this.mAddDescription.Location = new System.Drawing.Point( 156, 67 );
            this.mAddDescription.Name = "mAddDescription";
            this.mAddDescription.Size = new System.Drawing.Size( 451, 51 );
            this.mAddDescription.TabIndex = 29;
            this.mAddDescription.Text = "Select this option to add new data models from a specific source.";
            this.mAddDescription.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            this.mAddDescription.UseMnemonic = false;
            // 
            // mIndexModelsRadioButton
            // 
            this.mIndexModelsRadioButton.AutoSize = true;
            this.mIndexModelsRadioButton.Dock = System.Windows.Forms.DockStyle.Fill;
            this.mIndexModelsRadioButton.Font = new System.Drawing.Font( "Tahoma", 9.75F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(238)) );
            this.mIndexModelsRadioButton.Image = global::TORVATRA.Properties.Resources.indexIcon;
            this.mIndexModelsRadioButton.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft;
            this.mIndexModelsRadioButton.Location = new System.Drawing.Point( 43, 274 );
            this.mIndexModelsRadioButton.MinimumSize = new System.Drawing.Size( 0, 45 );
            this.mIndexModelsRadioButton.Name = "mIndexModelsRadioButton";
            this.mIndexModelsRadioButton.Size = new System.Drawing.Size( 107, 45 );
            this.mIndexModelsRadioButton.TabIndex = 6;
            this.mIndexModelsRadioButton.Text = "In&dex";
            this.mIndexModelsRadioButton.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText;
            this.mIndexModelsRadioButton.UseVisualStyleBackColor = true;
            this.mIndexModelsRadioButton.CheckedChanged += new System.EventHandler(this.mIndexModelsRadioButton_CheckedChanged);
            // 
            // mExportModelsRadioButton
            // 
            this.mExportModelsRadioButton.AutoSize = true;
            this.mExportModelsRadioButton.Dock = System.Windows.Forms.DockStyle.Fill;
            this.mExportModelsRadioButton.Font = new System.Drawing.Font( "Tahoma", 9.75F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(238)) );
            this.mExportModelsRadioButton.Image = global::TORVATRA.Properties.Resources.export;
            this.mExportModelsRadioButton.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft;
            this.mExportModelsRadioButton.Location = new System.Drawing.Point( 43, 172 );
            this.mExportModelsRadioButton.MinimumSize = new System.Drawing.Size( 0, 45 );
            this.mExportModelsRadioButton.Name = "mExportModelsRadioButton";
            this.mExportModelsRadioButton.Size = new System.Drawing.Size( 107, 45 );
            this.mExportModelsRadioButton.TabIndex = 4;
            this.mExportModelsRadioButton.Text = "&Export";
            this.mExportModelsRadioButton.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText;
            this.mExportModelsRadioButton.UseVisualStyleBackColor = true;
            this.mExportModelsRadioButton.CheckedChanged += new System.EventHandler(this.mExportModelsRadioButton_CheckedChanged);
            // 
            // mImportModelsRadioButton
            // 
            this.mImportModelsRadioButton.AutoSize = true;
            this.mImportModelsRadioButton.Dock = System.Windows.Forms.DockStyle.Fill;
            this.mImportModelsRadioButton.Font = new System.Drawing.Font( "Tahoma", 9.75F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(238)) );
            this.mImportModelsRadioButton.Image = global::TORVATRA.Properties.Resources.import;
            this.mImportModelsRadioButton.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft;
            this.mImportModelsRadioButton.Location = new System.Drawing.Point( 43, 223 );
            this.mImportModelsRadioButton.MinimumSize = new System.Drawing.Size( 0, 45 );
            this.mImportModelsRadioButton.Name = "mImportModelsRadioButton";
            this.mImportModelsRadioButton.Size = new System.Drawing.Size( 107, 45 );
            this.mImportModelsRadioButton.TabIndex = 5;
            this.mImportModelsRadioButton.Text = "&Import";
            this.mImportModelsRadioButton.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText;
            this.mImportModelsRadioButton.UseVisualStyleBackColor = true;
            this.mImportModelsRadioButton.CheckedChanged += new System.EventHandler(this.mImportModelsRadioButton_CheckedChanged);
            // 
            // mRemoveModelsRadioButton
            // 
            this.mRemoveModelsRadioButton.AutoSize = true;
            this.mRemoveModelsRadioButton.Dock = System.Windows.Forms.DockStyle.Fill;
            this.mRemoveModelsRadioButton.Font = new System.Drawing.Font( "Tahoma", 9.75F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(238)) );
            this.mRemoveModelsRadioButton.Image = global::TORVATRA.Properties.Resources.removeIcon;
            this.mRemoveModelsRadioButton.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft;
            this.mRemoveModelsRadioButton.Location = new System.Drawing.Point( 43, 121 );
            this.mRemoveModelsRadioButton.MinimumSize = new System.Drawing.Size( 0, 45 );
            this.mRemoveModelsRadioButton.Name = "mRemoveModelsRadioButton";
            this.mRemoveModelsRadioButton.Size = new System.Drawing.Size( 107, 45 );
            this.mRemoveModelsRadioButton.TabIndex = 3;
            this.mRemoveModelsRadioButton.Text = "&Remove";
            this.mRemoveModelsRadioButton.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText;
            this.mRemoveModelsRadioButton.UseVisualStyleBackColor = true;
            this.mRemoveModelsRadioButton.CheckedChanged += new System.EventHandler(this.mRemoveModelsRadioButton_CheckedChanged);
            // 
            // mAddModelsRadioButton
            // 
            this.mAddModelsRadioButton.AutoSize = true;
            this.mAddModelsRadioButton.Checked = true;
            this.mAddModelsRadioButton.Dock = System.Windows.Forms.DockStyle.Fill;
            this.mAddModelsRadioButton.Font = new System.Drawing.Font( "Tahoma", 9.75F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(238)) );
            this.mAddModelsRadioButton.Image = global::TORVATRA.Properties.Resources.addIcon;
            this.mAddModelsRadioButton.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft;
            this.mAddModelsRadioButton.Location = new System.Drawing.Point( 43, 70 );
            this.mAddModelsRadioButton.MinimumSize = new System.Drawing.Size( 0, 45 );
            this.mAddModelsRadioButton.Name = "mAddModelsRadioButton";
            this.mAddModelsRadioButton.Size = new System.Drawing.Size( 107, 45 );
            this.mAddModelsRadioButton.TabIndex = 2;
            this.mAddModelsRadioButton.TabStop = true;
            this.mAddModelsRadioButton.Text = "&Add";
            this.mAddModelsRadioButton.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText;
            this.mAddModelsRadioButton.UseVisualStyleBackColor = true;
            this.mAddModelsRadioButton.CheckedChanged += new System.EventHandler(this.mAddModelsRadioButton_CheckedChanged);
            // 
            // mWelcomeDescriptionLabel
            // 
            this.mWelcomeDescriptionLabel.AutoEllipsis = true;
            this.mWelcomeDescriptionLabel.AutoSize = true;
            this.tableLayoutPanel1.SetColumnSpan(this.mWelcomeDescriptionLabel, 3);
            this.mWelcomeDescriptionLabel.Dock = System.Windows.Forms.DockStyle.Fill;
            this.mWelcomeDescriptionLabel.Font = new System.Drawing.Font( "Tahoma", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(238)) );
            this.mWelcomeDescriptionLabel.Location = new System.Drawing.Point( 23, 26 );
            this.mWelcomeDescriptionLabel.Name = "mWelcomeDescriptionLabel";
            this.mWelcomeDescriptionLabel.Size = new System.Drawing.Size( 584, 34 );
            this.mWelcomeDescriptionLabel.TabIndex = 1;
            this.mWelcomeDescriptionLabel.Text = "This application supports management of data models. Please select one of followi" +
    "ng options and click \'Next\' to continue or \'Finish\' to exit.";
            // 
            // mWelcomeLabel
            // 
            this.mWelcomeLabel.AutoEllipsis = true;
            this.mWelcomeLabel.AutoSize = true;
            this.tableLayoutPanel1.SetColumnSpan(this.mWelcomeLabel, 3);
            this.mWelcomeLabel.Dock = System.Windows.Forms.DockStyle.Fill;
            this.mWelcomeLabel.Font = new System.Drawing.Font( "Tahoma", 14.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(238)) );
            this.mWelcomeLabel.Location = new System.Drawing.Point( 23, 0 );
            this.mWelcomeLabel.Name = "mWelcomeLabel";
            this.mWelcomeLabel.Size = new System.Drawing.Size( 584, 26 );
            this.mWelcomeLabel.TabIndex = 0;
            this.mWelcomeLabel.Text = "Welcome to Data Model Manager";
            this.mWelcomeLabel.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
            // 
            // tableLayoutPanel1
            // 
            this.tableLayoutPanel1.ColumnCount = 5;
            this.tableLayoutPanel1.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20F));
            this.tableLayoutPanel1.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20F));
            this.tableLayoutPanel1.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle());
            this.tableLayoutPanel1.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100F));
            this.tableLayoutPanel1.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20F));
            this.tableLayoutPanel1.Controls.Add(this.mWelcomeLabel, 1, 0);
            this.tableLayoutPanel1.Controls.Add(this.mIndexDescription, 3, 8);
            this.tableLayoutPanel1.Controls.Add(this.mWelcomeDescriptionLabel, 1, 1);
            this.tableLayoutPanel1.Controls.Add(this.mAddModelsRadioButton, 2, 4);
            this.tableLayoutPanel1.Controls.Add(this.mIndexModelsRadioButton, 2, 8);
            this.tableLayoutPanel1.Controls.Add(this.mImportDescription, 3, 7);
            this.tableLayoutPanel1.Controls.Add(this.mAddDescription, 3, 4);
            this.tableLayoutPanel1.Controls.Add(this.mExportDescription, 3, 6);
            this.tableLayoutPanel1.Controls.Add(this.mImportModelsRadioButton, 2, 7);
            this.tableLayoutPanel1.Controls.Add(this.mRemoveModelsRadioButton, 2, 5);
            this.tableLayoutPanel1.Controls.Add(this.mRemoveDescription, 3, 5);
            this.tableLayoutPanel1.Controls.Add(this.mExportModelsRadioButton, 2, 6);
            this.tableLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Fill;
            this.tableLayoutPanel1.Location = new System.Drawing.Point( 0, 100 );
            this.tableLayoutPanel1.Name = "tableLayoutPanel1";
            this.tableLayoutPanel1.RowCount = 10;
            this.tableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.tableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.tableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 7F));
            this.tableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.tableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.tableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.tableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.tableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.tableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.tableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100F));
            this.tableLayoutPanel1.Size = new System.Drawing.Size( 630, 330 );
            this.tableLayoutPanel1.TabIndex = 0;
            // 
            // WelcomePage
            // 
            this.AboutVisible = true;
            this.AutoScaleDimensions = new System.Drawing.SizeF( 6F, 13F );
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.tableLayoutPanel1);
            this.FinishEnabled = true;
            this.FinishVisible = true;
            this.LanguageVisible = true;
            this.Name = "WelcomePage";
            this.NextEnabled = true;
            this.NextVisible = true;
            this.Size = new System.Drawing.Size( 630, 430 );
            this.tableLayoutPanel1.ResumeLayout(false);
            this.tableLayoutPanel1.PerformLayout();
            this.ResumeLayout(false);
        }

        #endregion
        /// <summary>
        /// The buttons sit in tableLayoutPanel1 column 2 and the labels in column 3, rows 4 to 8.
        /// Because all five buttons share that container, Windows Forms unchecks the others when
        /// one is checked.
        /// </summary>
        private System.Windows.Forms.Label mIndexDescription;
        private System.Windows.Forms.Label mImportDescription;
        private System.Windows.Forms.Label mExportDescription;
        private System.Windows.Forms.Label mRemoveDescription;
        private System.Windows.Forms.Label mAddDescription;
        private System.Windows.Forms.RadioButton mIndexModelsRadioButton;
        private System.Windows.Forms.RadioButton mExportModelsRadioButton;
        private System.Windows.Forms.RadioButton mImportModelsRadioButton;
        private System.Windows.Forms.RadioButton mRemoveModelsRadioButton;
        private System.Windows.Forms.RadioButton mAddModelsRadioButton;
        private System.Windows.Forms.Label mWelcomeDescriptionLabel;
        private System.Windows.Forms.Label mWelcomeLabel;
        private System.Windows.Forms.TableLayoutPanel tableLayoutPanel1;
        #endregion
    }
}
