/*
 * Shows application-wide preferences as check boxes plus a default systems folder, reading from
 * and writing to the shared Settings.Default store. UpdatePage copies each stored value into its
 * control and raises mStopPerform so that the CheckedChanged events fired by those assignments do
 * not write back. OnCheckedChanged does the reverse for all ten boxes at once and saves. Every
 * save raises SettingsSaving, which reruns UpdatePage, so the page refreshes after its own saves
 * too. Captions come from LanguageResources through UpdateStrings at construction and on
 * ChangeLanguage.
 */
using System;
using System.ComponentModel;
using System.Windows.Forms;
using Melrovex.Globalization;
using Studio.Settings.Properties;

namespace Studio.View.Panel.Options.Pages
{
    using Settings = Studio.Settings.Properties.Settings;

    /// <summary>
    /// Options page for the general settings and defaults of the application : start page, start system locations
    /// </summary>
    public partial class ApplicationOptionsPage : AbstractOptionsPage, Library.IView
    {
        #region Fields

        /// <summary>
        /// Category path reported for this page; GetOptionsCategory hands out this same array
        /// instance on every call.
        /// </summary>
        private static readonly string[] OPTIONS_CATEGOTY = { "Application", "General" };
        /// <summary>
        /// True only while UpdatePage is pushing stored values into the controls, so
        /// OnCheckedChanged ignores the change events those assignments raise.
        /// </summary>
        private bool mStopPerform;
        /// <summary>
        /// Presenter built in the constructor with this page as its view.
        /// </summary>
        private PanelOptionsPresenter mPresenter;

        #endregion

        #region Constructor
        /// <summary>
        /// Options page for the general settings and defaults of the application : start page, start system locations
        /// </summary>
        /// <param name="manager"></param>
        public ApplicationOptionsPage(IOptionsPagesManager manager)
            :base(manager)
        {
            this.InitializeComponent();
            // Must follow InitializeComponent, because UpdateStrings sets Text on controls that
            // InitializeComponent creates.
            this.UpdateStrings();
            this.mPresenter = new PanelOptionsPresenter(this);

            // init setting events
            Settings.Default.SettingsSaving += this.OnSettingsSaving;
        }
        #endregion

        #region Event handlers

        /// <summary>
        /// Raised by each Settings.Default.Save, including saves made elsewhere in the program, so
        /// the controls track what is being stored.
        /// </summary>
        private void OnSettingsSaving(object sender, CancelEventArgs e)
        {
            this.UpdatePage();
        }

        private void OnDataChanged(object sender, EventArgs e)
        {
            this.UpdatePage();
        }

        #endregion

        #region Methods

        /// <summary>
        /// recuperate information about Option
        /// </summary>
        /// <returns></returns>
        public override string[] GetOptionsCategory()
        {
            return OPTIONS_CATEGOTY;
        }

        public override void UpdatePage()
        {
            // SettingsSaving may be raised on a thread that does not own the controls, so the call
            // is rerun on the UI thread; Invoke blocks until that rerun finishes, and the return
            // stops a second pass here.
            if (this.mCBShowStartPageAtStartup.InvokeRequired)
            {
                this.mCBShowStartPageAtStartup.Invoke(new MethodInvoker(this.UpdatePage));
                return;
            }

            // Without this flag, the first Checked assignment that changes a value would run
            // OnCheckedChanged while later boxes still show old values, write those old values
            // into the settings, and save.
            this.mStopPerform = true;
            this.mCBValidateAgainstSclSchema.Checked = Settings.Default.ValidateAgainstSclSchema;
            this.mCBDisplaySuccessConfirm.Checked = Settings.Default.DisplayConfirmationOfSuccessfulFileOp;
            this.mCBShowStartPageAtStartup.Checked = Settings.Default.DocumentShowStartPageAtStartup;
            this.mCBCloseStartPageAfterSystemLoad.Checked = Settings.Default.DocumentCloseStartPageAfterSystemLoad;
            this.mCBSupportPredefinedConn.Checked = Settings.Default.SupportPredefinedConn;
            this.mCBRestoreProject.Checked = Settings.Default.RestoreProject;
            this.mCBPromptBeforeClosing.Checked = Settings.Default.PromptBeforeClosingApp;
            this.mCBPromptIfVerificationFail.Checked = Settings.Default.PromptIfDeviceIsNotSupported;
            this.mCBShowDisclaimer.Checked = Settings.Default.ShowDisclaimer;
            this.mCBActivateSafeRepository.Checked = Settings.Default.SafeRepositoryEnabled;
            // This may also store a fallback path in the settings, without saving it.
            this.mSystemsDefaultPathTextBox.Text = this.GetDefaultFolderForSystems();

            this.mStopPerform = false;
        }



        /// <summary>
        /// Returns the stored path; if it is null or empty, it combines the Personal folder with
        /// SystemsDefaultFolderName (for example "D:\Docs" and "Systems" give "D:\Docs\Systems").
        /// It keeps that result in memory so later calls return the same path.
        /// </summary>
        private string GetDefaultFolderForSystems()
        {
            string defaultFolder = Settings.Default.SystemsDefaultPath;

            if (string.IsNullOrEmpty(defaultFolder))
            {
                defaultFolder = System.IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.Personal), Settings.Default.SystemsDefaultFolderName);
                Settings.Default.SystemsDefaultPath = defaultFolder;
            }
            return defaultFolder;
        }

        /// <summary>
        /// Stores the state of all check boxes in the settings, unless the page itself is updating them
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void OnCheckedChanged(object sender, EventArgs e)
        {
            // Set only during UpdatePage, so changes made by the code itself are ignored.
            if (this.mStopPerform)
            {
                return;
            }

            // Every box is written, not just the sender, so one handler serves all of them,
            // including the two hidden start page boxes.
            Settings.Default.DocumentShowStartPageAtStartup = this.mCBShowStartPageAtStartup.Checked;
            Settings.Default.DocumentCloseStartPageAfterSystemLoad = this.mCBCloseStartPageAfterSystemLoad.Checked;
            Settings.Default.SupportPredefinedConn = this.mCBSupportPredefinedConn.Checked;
            Settings.Default.RestoreProject = this.mCBRestoreProject.Checked;
            Settings.Default.DisplayConfirmationOfSuccessfulFileOp = this.mCBDisplaySuccessConfirm.Checked;
            Settings.Default.ValidateAgainstSclSchema = this.mCBValidateAgainstSclSchema.Checked;
            Settings.Default.PromptBeforeClosingApp = this.mCBPromptBeforeClosing.Checked;
            Settings.Default.PromptIfDeviceIsNotSupported = this.mCBPromptIfVerificationFail.Checked;
            Settings.Default.ShowDisclaimer = this.mCBShowDisclaimer.Checked;
            Settings.Default.SafeRepositoryEnabled = this.mCBActivateSafeRepository.Checked;

            // Save raises SettingsSaving, which reruns UpdatePage; that pass assigns the values
            // just read, so no box changes and nothing is written twice.
            Settings.Default.Save();
        }

        #endregion

        #region IView Members

        /// <summary>
        /// Change language on the view
        /// </summary>
        /// <param name="rm"></param>
        public void ChangeLanguage(IResourceManager rm)
        {
            // rm is not used; the strings are read from LanguageResources.
            this.UpdateStrings();
        }

        /// <summary>
        /// Updatelang from resources
        /// </summary>
        private void UpdateStrings()
        {
            // Replaces the designer's default captions; the Browse button gets "..." appended to
            // its translated text.
            this.mCBShowStartPageAtStartup.Text = LanguageResources.GetString("ShowStartPage");
            this.mCBShowDisclaimer.Text = LanguageResources.GetString("ShowDisclaimerNoticeAtStartUp");
            this.mCBCloseStartPageAfterSystemLoad.Text = LanguageResources.GetString("CloseStartPageAfterSystemLoad");
            this.mInfoLabel.Text = LanguageResources.GetString("HereYouCanSetupApplicationBehaviour");
            this.mCBRestoreProject.Text = LanguageResources.GetString("RestoreProjectState");
            this.mCBSupportPredefinedConn.Text = LanguageResources.GetString("SupportPredefinedConnections");
            this.mCBPromptIfVerificationFail.Text = LanguageResources.GetString("PromptIfSystemVerificationFail");
            this.mCBValidateAgainstSclSchema.Text = LanguageResources.GetString("ValidateAgainstSchemaWhenOpeningSCLFiles");
            this.mCBPromptBeforeClosing.Text = LanguageResources.GetString("PromptBeforeClosingApp");
            this.mCBDisplaySuccessConfirm.Text = LanguageResources.GetString("DisplayConfirmationOfSuccessfulFileOperations");
            this.mSeparatorDefaultFolders.Text = LanguageResources.GetString("Advanced");
            this.mSeparatorGeneral.Text = LanguageResources.GetString("General");
            this.mNameLabel.Text = LanguageResources.GetString("DefaultFolderForSystems");
            this.mSystemsPathBrowseButton.Text = LanguageResources.GetString("Browse") + "...";
            this.mCBActivateSafeRepository.Text = LanguageResources.GetString("ActivateSafeRepositoryFunctions");
        }



        /// <summary>
        /// The dialog opens on the current default folder. OK stores and saves the choice, and the
        /// save's SettingsSaving event refreshes the read-only path box. Cancel leaves the settings
        /// unchanged.
        /// </summary>
        private void OnSystemsPathBrowse(object sender, EventArgs e)
        {
            using (var dialog = new FolderBrowserDialog())
            {
                dialog.Description = LanguageResources.GetString("DefaultFolderForSystems");
                dialog.SelectedPath = this.GetDefaultFolderForSystems();

                if (dialog.ShowDialog() == DialogResult.OK)
                {
                    Settings.Default.SystemsDefaultPath = dialog.SelectedPath;
                    Settings.Default.Save();
                }
            }
        }
        #endregion
    }
}
