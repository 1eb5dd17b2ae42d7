/*
 * Options page that mirrors seven boolean Explorer settings in check boxes and writes them back.
 * UpdatePage copies the settings into the boxes while mStopPerform is set, so those programmatic
 * changes are not written back. A user change to any box stores all seven values, saves, and asks
 * the presenter to refresh the Explorer panel. Saving the settings from anywhere reloads the
 * boxes, and the access-control box is shown only while a loaded module reports itself installed.
 */
using System;
using System.Windows.Forms;
using Studio.View.Library;
using Studio.View.Library.Panel;
using Melrovex.Globalization;


namespace Studio.View.Panel.Options.Pages
{
    using Settings = Studio.Settings.Properties.Settings;

    /// <summary>
    /// <para>ExplorerOptionsPage</para>
    /// Explorer options page.
    /// </summary>
    public partial class ExplorerOptionsPage : AbstractOptionsPage, IView
    {
        /// <summary>
        /// True only while UpdatePage assigns Checked values; OnCheckedChanged returns early during
        /// that window.
        /// </summary>
        private bool mStopPerform;
        private ExplorerOptionsPagePresenter mPresenter;

        public ExplorerOptionsPage(IOptionsPagesManager manager)
            : base(manager)
        {
            // Must run first: UpdateStrings and UpdateVisibility touch the controls it creates.
            this.InitializeComponent();
            mPresenter = new ExplorerOptionsPagePresenter(this);

            UpdateStrings();
            UpdateVisibility();

            // Any later Settings.Default.Save, including the one in OnCheckedChanged, reloads the
            // check boxes through OnDataChanged.
            Settings.Default.SettingsSaving += OnSettingsSaving;

            // Listen for PanelsManager.ModulesCollectionChanged so that we can update 
            // our view when modules are added or removed
            PanelsManager.Instance.ModulesCollectionChanged += OnPanelsCollectionChanged;
        }
        
        #region Event Handlers
        
        /// <summary>
        /// Lifecycle callback responsible for refreshing the view when one of the module
        /// manager changed its contents (adding/removing modules).  
        /// </summary>
        private void OnPanelsCollectionChanged(object sender, EventArgs e)
        {
            UpdateVisibility();
        }

        private void OnSettingsSaving(object sender, System.ComponentModel.CancelEventArgs e)
        {
            // When the save comes from OnCheckedChanged, the reload finds values equal to the
            // boxes, and the mStopPerform guard stops it from saving again.
            OnDataChanged(sender, e);
        }

        private void OnDataChanged(object sender, EventArgs e)
        {
            UpdatePage();
            UpdateVisibility();
        }

        private void UpdateVisibility()
        {
            IPanelViewModule mod = PanelsManager.Instance.GetModuleLoadedInstance("AccessControlPanelModule");
            // Hidden when the module is not loaded (null) or not installed; a hidden box keeps its
            // Checked value and OnCheckedChanged still writes that value back.
            this.mCBExplorerItemShowACLevel.Visible = mod != null && mod.Installed;
		}
        #endregion

        protected override void OnVisibleChanged(EventArgs e)
        {
            base.OnVisibleChanged(e);

            // Used to hide/show items that only make sense when the panel is visible
            if (this.Visible)
            {
                UpdateVisibility();
            }
        }

        public override string[] GetOptionsCategory()
        {
            return OPTIONS_CATEGOTY;
        }

        public override void UpdatePage()
        {
            // Settings can be saved from a non-UI thread; Invoke re-enters this method on the
            // control's thread and waits for it to finish.
            if (this.mCBExplorerItemShowACLevel.InvokeRequired)
            {
                this.mCBExplorerItemShowACLevel.Invoke(
                    new MethodInvoker(UpdatePage));
            }
            else
            {
                // Each assignment below may raise CheckedChanged; the flag makes OnCheckedChanged
                // ignore them.
                mStopPerform = true;

                mCBExplorerItemShowACLevel.Checked = Settings.Default.ExplorerItemShowACLevel;
                mCBExplorerItemShowPredecessor.Checked = Settings.Default.ExplorerItemShowPredecessor;
                mCBExplorerShowTreeViewLines.Checked = Settings.Default.ExplorerShowTreeViewLines;
                mCBDisplayLongFilesNames.Checked = Settings.Default.ExplorerDisplayLongFileNames;
                mCBExportShortFilesNames.Checked = Settings.Default.ExportShortFileNames;
                mCBShowExplore.Checked = Settings.Default.ExplorerItemShowExplorer;
                mCBDisplayFilesExtensions.Checked = Settings.Default.ExplorerDisplayFilesExtensions;

                mStopPerform = false;
            }
        }

        /// <summary>
        /// Shared by all seven check boxes, so the sender is ignored and every setting is rewritten
        /// from the current box states, not just the one that changed.
        /// </summary>
        private void OnCheckedChanged(object sender, EventArgs e)
        {
            if (mStopPerform)
                return;
            Settings.Default.ExportShortFileNames = mCBExportShortFilesNames.Checked;
            Settings.Default.ExplorerItemShowACLevel = mCBExplorerItemShowACLevel.Checked;
            Settings.Default.ExplorerItemShowPredecessor = mCBExplorerItemShowPredecessor.Checked;
            Settings.Default.ExplorerShowTreeViewLines = mCBExplorerShowTreeViewLines.Checked;
            Settings.Default.ExplorerItemShowExplorer = mCBShowExplore.Checked;
            Settings.Default.ExplorerDisplayLongFileNames = mCBDisplayLongFilesNames.Checked;
            Settings.Default.ExplorerDisplayFilesExtensions = mCBDisplayFilesExtensions.Checked;
            // Save raises SettingsSaving, which calls UpdatePage before the presenter refreshes
            // the panel.
            Settings.Default.Save();
            mPresenter.UpdateExplorerPanel();
        }

        #region IView Members

        public void ChangeLanguage(Melrovex.Globalization.IResourceManager rm)
        {
            UpdateStrings();
        }

        #endregion

        #region Private Methods

        /// <summary>
        /// Replaces the designer's fixed texts with localized ones; called at construction and
        /// whenever ChangeLanguage reports a new language.
        /// </summary>
        private void UpdateStrings()
        {
            mCBExplorerItemShowPredecessor.Text = LanguageResources.GetString("ShowItemPredecessor");
            mCBExplorerItemShowACLevel.Text = LanguageResources.GetString("ShowACLevelItemDescription");
            mCBExplorerShowTreeViewLines.Text = LanguageResources.GetString("ShowExplorerViewLines");
            mCBDisplayLongFilesNames.Text = LanguageResources.GetString("DisplayLongFilesNames");
            mCBExportShortFilesNames.Text = LanguageResources.GetString("ExportShortFilesNames");
            mCBShowExplore.Text = LanguageResources.GetString("ShowExploreMenuCommand");
            mCBDisplayFilesExtensions.Text = LanguageResources.GetString("DisplayFilesExtensions");

            nInfoLabel.Text = LanguageResources.GetString("HereYouCanSetupExplorerView");
            mSeparator2.Text = LanguageResources.GetString("Advanced");
            mSeparator1.Text = LanguageResources.GetString("General");
        }
        #endregion

    }
}
