/*
 * Turns a DocumentStartup panel into a pluggable module that adds a "show start page" entry to the
 * panel shortcut strip and to the view menu. OnInitialize builds the two menu items; OnInstall
 * registers the panel at its extension site and attaches both items to the DocumentStartupShow
 * command before placing them as shortcuts, and OnUninstall undoes each step. The items built in
 * OnInitialize are what install and uninstall pass on, so they must exist first. Command handlers
 * swap the main form and refresh the item texts after a language change. HideStartupPanel marshals
 * to the panel's thread and closes the page only when a user setting asks for it.
 */
using System;

using System.Windows.Forms;

using Studio.Infrastructure;
using Studio.Data.Facade;
using Studio.Data.Model.Events;
using Studio.View.Library;
using Studio.View.Library.Panel;
using Melrovex.Globalization;
using Studio.View.Panel.Startup.Properties;


namespace Studio.View.Panel.Startup
{
    public class PanelModule : AbstractPanelModule<DocumentStartup>
    {
        #region Fields
        /// <summary>
        /// Item placed in the view menu.
        /// </summary>
        private ToolStripMenuItem mShortcutTSMI;
        /// <summary>
        /// Item placed on the panel shortcut strip.
        /// </summary>
        private ToolStripMenuItem mShortcutTSB;
        #endregion Fields
    
        #region Constructors

        /// <summary>
        /// The module owns a fresh DocumentStartup instance as its panel.
        /// </summary>
        public PanelModule()
            : base(new DocumentStartup())
        {
        }
        #endregion Constructors

        /// <summary>
        /// Fixed module identifier.
        /// </summary>
        public override string Name { 
            get { return @"StartupPanelModule"; } 
        }

        #region PanelModule Overrides
 
        protected override void OnInitialize() 
        {
            mShortcutTSB = new ToolStripMenuItem();
            mShortcutTSB.DisplayStyle = ToolStripItemDisplayStyle.ImageAndText;

            mShortcutTSB.Image = Resources.HomeHS;
            mShortcutTSB.Name = @"mStartupTSB";
            // Text and tooltip come from the same localization key, which ChangeLanguage reads
            // again when the language changes.
            mShortcutTSB.Text = LanguageResources.GetString(@"ShowStartPage");
            mShortcutTSB.ToolTipText = LanguageResources.GetString(@"ShowStartPage");

            mShortcutTSMI = new ToolStripMenuItem();
            mShortcutTSMI.Image = Resources.HomeHS;
            mShortcutTSMI.Name = @"mStartupTSMI";
            mShortcutTSMI.Text = LanguageResources.GetString(@"ShowStartPage");
            // Position used if this item is merged into another menu strip.
            mShortcutTSMI.MergeIndex = 56;
        }

        protected override void OnInstall() 
        {          
            // Exposes the panel under the PanelStartup site so other code can find it.
            this.ExtenstionSites.RegisterSite(KnownExtensionSites.PanelStartup, this.Panel);

            // Both items become invokers of one command, so clicking either one runs the same
            // handler, OnPanelShow.
            CommandManager.GetCommand(@"DocumentStartupShow").InvokerAdd(mShortcutTSB);
            CommandManager.GetCommand(@"DocumentStartupShow").InvokerAdd(mShortcutTSMI);

            // The panel item goes into the shortcut host keyed by mStartPageTSS; the other item
            // goes into the view menu.
            InstallPanelShortcut(mShortcutTSB, @"mStartPageTSS");
            InstallViewShortcut(mShortcutTSMI);
        }

        protected override void OnUninstall()
        {
            // Reverses OnInstall: the site is unregistered, the shortcuts are removed, and then
            // both invokers are detached from the command.
            ExtenstionSites.UnregisterSite(KnownExtensionSites.PanelStartup);

            UninstallPanelShortcut(mShortcutTSB);
            UninstallViewShortcut(mShortcutTSMI);

            CommandManager.GetCommand(@"DocumentStartupShow").InvokerRemove(mShortcutTSB);
            CommandManager.GetCommand(@"DocumentStartupShow").InvokerRemove(mShortcutTSMI);

        }

        protected override void OnLoad() 
        { 
        }
        #endregion

        [CommandHandler("DocumentStartupShow")]
        public void OnPanelShow(object sender, EventArgs e)
        {            
            // Showing the start page is done by asking the application controller to swap the main
            // form.
            ServicesManager.Get<IApplicationController>().SwapMainForm();
        }

        [CommandHandler(@"ChangeLanguage")]
        public void ChangeLanguage(object sender, EventArgs args)
        {
            // Both items get their text and tooltip again, so the menu item also gains a tooltip
            // that OnInitialize did not set.
            this.mShortcutTSB.Text = LanguageResources.GetString(@"ShowStartPage");
            this.mShortcutTSB.ToolTipText = LanguageResources.GetString(@"ShowStartPage");

            this.mShortcutTSMI.Text = LanguageResources.GetString(@"ShowStartPage");
            this.mShortcutTSMI.ToolTipText = LanguageResources.GetString(@"ShowStartPage");
        }

        /// <summary>
        /// Event handler shape for an operation event; it only hides the panel.
        /// </summary>
        private void OnStorageLoaded(object sender, OperationEventArgs e)
        {
            HideStartupPanel();
        }

        private void ShowStartupPanel()
        {
            // When called off the UI thread, the method re-runs itself through Invoke and returns,
            // so the body below runs only on the panel's thread.
            if (this.Panel.InvokeRequired)
            {
                this.Panel.Invoke(new MethodInvoker(ShowStartupPanel));
                return;
            }

            // Shows the panel first, then activates it.
            this.ShowPanel(this.Panel);
            this.ActivatePanel(this.Panel);
        }
        private void HideStartupPanel()
        {
            if (this.Panel.InvokeRequired)
            {
                this.Panel.Invoke(new MethodInvoker(HideStartupPanel));
                return;
            }

            // Hides only when the close-after-load setting is on and the panel is currently
            // visible, so a hidden panel is left alone.
            if (Settings.Properties.Settings.Default.DocumentCloseStartPageAfterSystemLoad && this.Panel.Visible)
            {
                this.Panel.Hide();
            }
        }
    }
}
