/*
 * Hooks the options panel into the studio. OnInitialize builds a menu item and sets its text.
 * OnInstall registers the panel as an extension site and attaches the item to the
 * "PanelOptionsShow" command and its shortcuts, and OnUninstall undoes those steps. Running that
 * command shows the panel as a modal dialog over the active form while the studio is locked. All
 * steps share the menu item field, so OnInitialize must run before install, uninstall or a
 * language change touches it.
 */
using System;
using System.Windows.Forms;
using Studio.Infrastructure;
using Studio.View.Library.Panel;

namespace Studio.View.Panel.Options
{    
    public class PanelModule : AbstractPanelModule<PanelOptions>
    {
        private ToolStripMenuItem mToolStripButtonOptions;

        /// <summary>
        /// Initializes a new instance of the PanelModule class.
        /// </summary>
        public PanelModule()
            : base(new PanelOptions())
        {
        }
       
        /// <summary>
        /// Gets the friendly name of this panel. A friendly name is a legible non-localized string that can be used for logging and debugging purposes.
        /// </summary>
        public override string Name 
        { 
            get { return "OptionsPanelModule"; } 
        }

        #region AbstractPanelModule Members

        /// <summary>
        /// See <see cref="AbstractPanelModule.OnInitialize"/> for more details.
        /// </summary>
        protected override void OnInitialize()
        {
            mToolStripButtonOptions = new ToolStripMenuItem();
            mToolStripButtonOptions.Name = "mToolStripButtonOptions";            
           
            // Calls the language handler directly so the item has text before install; later
            // "ChangeLanguage" commands rerun it.
            ChangeLanguage(this, EventArgs.Empty);            
        }

        /// <summary>
        /// See <see cref="AbstractPanelModule.OnInstall"/> for more details.
        /// </summary>
        protected override void OnInstall()
        {
            ExtenstionSites.RegisterSite(KnownExtensionSites.PanelOptions, Panel);

            CommandManager.GetCommand("PanelOptionsShow").InvokerAdd(mToolStripButtonOptions);
            
            InstallOptionShortcut(mToolStripButtonOptions);
            InstallOptionShortcutStartPage(mToolStripButtonOptions);
        }

        /// <summary>
        /// See <see cref="AbstractPanelModule.OnUninstall"/> for more details.
        /// </summary>
        protected override void OnUninstall()
        {
            // Panel may be null here, so it is checked before Visible is read; a shown panel is
            // hidden first.
            if (Panel != null)
            if (Panel.Visible)
            {
                Panel.Hide();    
            }
                
          
            // The extension site is unregistered only after the command invoker and both shortcuts
            // are detached.
            CommandManager.GetCommand("PanelOptionsShow").InvokerRemove(mToolStripButtonOptions);
            
            UninstallOptionShortcut(mToolStripButtonOptions);
            UninstallOptionShortcutStartPage(mToolStripButtonOptions);
            
            ExtenstionSites.UnregisterSite(KnownExtensionSites.PanelOptions);
        }

        protected override void OnLoad()
        {
            if (Panel != null)
            if (Panel.Visible)
            {
                Panel.Hide();    
            }
        }
        #endregion

        #region Command Handlers
        [CommandHandler("PanelOptionsShow")]
        public void OnPanelShow(object sender, EventArgs e)
        {
            // UnlockStudio runs in finally even if locking, the active-form lookup or the dialog
            // throws.
            try
            {
                CommandManager.GetCommand("LockStudioSimple").Execute();
                Panel.ShowDialog(ServicesManager.Get<IApplicationController>().GetActiveForm());
            }
            finally
            {
                CommandManager.GetCommand("UnlockStudio").Execute();
            }
        }

        [CommandHandler("ChangeLanguage")]
        public void ChangeLanguage(object sender, EventArgs args)
        {
            // If the resource lookup returns "&Preferences", the item reads "&Preferences...".
            mToolStripButtonOptions.Text = string.Format("{0}...", Melrovex.Globalization.LanguageResources.GetString("&Preferences"));
        }
        #endregion
    }
}
