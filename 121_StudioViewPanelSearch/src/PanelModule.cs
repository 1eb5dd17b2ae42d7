/*
 * Plugs the search-results panel into the host. The base receives a new PanelSearch, and
 * OnInitialize builds a toolbar item, a menu item and a hidden search box. OnInstall registers the
 * panel as an extension site and wires both items as invokers of the PanelSearchResultsShow
 * command. OnUninstall undoes each of those steps. That command's handler shows and then activates
 * the panel, and the ChangeLanguage handler re-reads the localized caption so both items follow
 * the current language.
 */
namespace Studio.View.Panel.Search
{
    using System;

    using Controls;
    using Infrastructure;
    using View.Library.Panel;
    using System.Drawing;
    using System.Windows.Forms;

    public class PanelModule : AbstractPanelModule<PanelSearch>
    {
        ToolStripMenuItem mShortcutTSMI;
        /// <summary>
        /// Shown as an image-only item on the panel's toolbar, though it is a ToolStripMenuItem
        /// like mShortcutTSMI.
        /// </summary>
        ToolStripMenuItem mShortcutTSB;

        CCSearchBox mSearchBox;

        #region Constructor

        public PanelModule(): base(new PanelSearch())
        {
            // nothing
        }

        #endregion  

        #region Properties

        // The name of the module
        public override string Name
        {
            get { return "SearchPanelModule"; }
        }

        #endregion

        protected override void OnInitialize()
        {

            // Initalize SearchPanel shortcuts
            mShortcutTSB = new ToolStripMenuItem();
            mShortcutTSB.DisplayStyle = ToolStripItemDisplayStyle.Image;
            mShortcutTSB.Image = Properties.Resources.ZoomHS;
            mShortcutTSB.Name = "mSearchResultsTSB";
            // Text stays empty so only the icon shows; the localized caption goes to the tooltip
            // instead.
            mShortcutTSB.Text = string.Empty;
            mShortcutTSB.ToolTipText = Melrovex.Globalization.LanguageResources.GetString("SearchResults");

            mShortcutTSMI = new ToolStripMenuItem();
            mShortcutTSMI.Image = Properties.Resources.ZoomHS;
            mShortcutTSMI.ImageTransparentColor = Color.Black;
            mShortcutTSMI.Name = "mSearchResultsTSMI";
            mShortcutTSMI.Text = Melrovex.Globalization.LanguageResources.GetString("SearchResults");
            // MergeIndex sets where this item lands when its strip is merged into the host's menu.
            mShortcutTSMI.MergeIndex = 55;

            mSearchBox = new CCSearchBox();
            mSearchBox.Anchor = AnchorStyles.Left | AnchorStyles.Right;
            mSearchBox.BackColor = SystemColors.ButtonFace;
            mSearchBox.Location = new Point(616, 8);
            mSearchBox.Name = "mSearchBox";
            mSearchBox.PromptTextColor = Color.Gray;
            mSearchBox.PromptTextFont = new Font("Tahoma", 8.25F, FontStyle.Italic,
                                                 GraphicsUnit.Point, ((byte) (238)));
            mSearchBox.Size = new Size(174, 23);
            mSearchBox.TabIndex = 3;
            mSearchBox.Visible = false;
        }

        protected override void OnInstall()
        {
            ExtenstionSites.RegisterSite(KnownExtensionSites.PanelSearchResults, Panel);
            // Clicking either shortcut invokes the PanelSearchResultsShow command, whose handler
            // in this class is OnPanelShow.
            CommandManager.GetCommand("PanelSearchResultsShow").InvokerAdd(mShortcutTSB);
            CommandManager.GetCommand("PanelSearchResultsShow").InvokerAdd(mShortcutTSMI);
            // The toolbar item is placed relative to the strip item named mPanelOptionsTSS.
            InstallPanelShortcut(mShortcutTSB, "mPanelOptionsTSS");
            InstallViewShortcut(mShortcutTSMI);
        }

        protected override void OnUninstall()
        {
            // Reverses OnInstall; the command invokers are removed last, after both shortcuts
            // leave their strips.
            ExtenstionSites.UnregisterSite(KnownExtensionSites.PanelSearchResults);
            UninstallPanelShortcut(mShortcutTSB);
            UninstallViewShortcut(mShortcutTSMI);
            CommandManager.GetCommand("PanelSearchResultsShow").InvokerRemove(mShortcutTSB);
            CommandManager.GetCommand("PanelSearchResultsShow").InvokerRemove(mShortcutTSMI);
        }

        protected override void OnLoad()
        {
            // nothing to do
        }

        #region Command Handlers

        void ShowPanel()
        {
            ShowPanel(Panel);
            ActivatePanel(Panel);
        }

        [CommandHandler("PanelSearchResultsShow")]
        public void OnPanelShow(object sender, EventArgs e)
        {
            ShowPanel();
        }

        [CommandHandler("ChangeLanguage")]
        public void ChangeLanguage(object sender, EventArgs args)
        {
            // Both shortcuts get the same localized SearchResults string as text and tooltip,
            // which also gives the toolbar item a text that OnInitialize left empty.
            mShortcutTSB.Text = Melrovex.Globalization.LanguageResources.GetString("SearchResults");
              mShortcutTSB.ToolTipText = Melrovex.Globalization.LanguageResources.GetString("SearchResults");
             mShortcutTSMI.Text = Melrovex.Globalization.LanguageResources.GetString("SearchResults");
            mShortcutTSMI.ToolTipText = Melrovex.Globalization.LanguageResources.GetString("SearchResults");
        }

        #endregion
    }
}
