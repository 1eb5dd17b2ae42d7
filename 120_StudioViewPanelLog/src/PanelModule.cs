/*
 * Hosts the log panel in the studio shell and gives it two shortcuts, one placed in the panel
 * toolbar and one in the view menu. Both shortcuts are built in OnInitialize and bound to the
 * "PanelApplicationLoggerShow" command when the module is installed. That command's handler shows
 * and activates the panel. Uninstall undoes each install step, and ChangeLanguage refreshes the
 * shortcut captions.
 */
using System;
using System.Drawing;
using System.Windows.Forms;

using Melrovex.Globalization;
using Studio.Infrastructure;
using Studio.View.Controls;
using Studio.View.Library.Panel;

namespace Studio.View.Panel.Log {

    public class PanelModule : AbstractPanelModule<LogPanel> {

        private ToolStripMenuItem  mShortcutTSMI;
        private ToolStripMenuItem  mShortcutTSB;
 
        public PanelModule () : base (new LogPanel ()) {
        }

        /// <summary>
        /// Creates both shortcuts. They stay null until this runs, so install, uninstall and
        /// ChangeLanguage rely on it having run first.
        /// </summary>
        protected override void OnInitialize () {
            mShortcutTSB = new ToolStripMenuItem ();
            // With an image-only display and empty text this acts as an icon button, and only its
            // tooltip carries the localized caption.
            mShortcutTSB.DisplayStyle = ToolStripItemDisplayStyle.Image;
            mShortcutTSB.Image = global::Studio.View.Panel.Log.Properties.Resources.PanelEvents;
            mShortcutTSB.ImageTransparentColor = Color.Black;
            mShortcutTSB.Name = "mEventLogTSB";
            mShortcutTSB.Size = new Size (23, 27);
            mShortcutTSB.Text = string.Empty;
            mShortcutTSB.ToolTipText = LanguageResources.GetString ("StudioLog");

            mShortcutTSMI = new ToolStripMenuItem ();
            mShortcutTSMI.Image = global::Studio.View.Panel.Log.Properties.Resources.PanelEvents;
            mShortcutTSMI.ImageTransparentColor = Color.Black;
            mShortcutTSMI.Name = "mEventLogTSMI";
            mShortcutTSMI.Text = LanguageResources.GetString ("StudioLog");
            mShortcutTSMI.MergeIndex = 53;
        }

        /// <summary>
        /// Installs the panel and exposes it as the PanelLog extension site. It then binds both
        /// shortcuts to the show command and places them, the toolbar one relative to
        /// mPanelOptionsTSS.
        /// </summary>
        protected override void OnInstall () {
            TypedPanel.Install ();

            ExtenstionSites.RegisterSite (KnownExtensionSites.PanelLog, Panel);

            CommandManager.GetCommand ("PanelApplicationLoggerShow").InvokerAdd (mShortcutTSB);
            CommandManager.GetCommand ("PanelApplicationLoggerShow").InvokerAdd (mShortcutTSMI);

            InstallPanelShortcut (mShortcutTSB, "mPanelOptionsTSS");
            InstallViewShortcut (mShortcutTSMI);
        }

        /// <summary>
        /// Reverses install: the panel and site are released first, and the shortcuts are removed
        /// from their menus before being unbound from the command.
        /// </summary>
        protected override void OnUninstall () {
            TypedPanel.Uninstall ();

            ExtenstionSites.UnregisterSite (KnownExtensionSites.PanelLog);

            UninstallPanelShortcut (mShortcutTSB);
            UninstallViewShortcut (mShortcutTSMI);

            CommandManager.GetCommand ("PanelApplicationLoggerShow").InvokerRemove (mShortcutTSB);
            CommandManager.GetCommand ("PanelApplicationLoggerShow").InvokerRemove (mShortcutTSMI);
        }

        protected override void OnLoad () {
        }

        public override string Name {
            get {
                return "LogPanelModule";
            }
        }

        /// <summary>
        /// Shows the panel and then activates it, which is what both shortcuts trigger through the
        /// command.
        /// </summary>
        [ CommandHandler ("PanelApplicationLoggerShow") ]
        public void OnPanelShow (object sender, EventArgs e) {
            ShowPanel (Panel);
            ActivatePanel (Panel);
        }

        /// <summary>
        /// Refreshes captions after a language switch. Unlike OnInitialize, it also sets the menu
        /// item's tooltip and the button's text, although the button still displays only its image.
        /// </summary>
        [CommandHandler ("ChangeLanguage")]
        public void ChangeLanguage(object sender, EventArgs args)
        {
            mShortcutTSB.Text = LanguageResources.GetString("StudioLog");
            mShortcutTSB.ToolTipText = LanguageResources.GetString("StudioLog");

            mShortcutTSMI.Text = LanguageResources.GetString("StudioLog");
            mShortcutTSMI.ToolTipText = LanguageResources.GetString("StudioLog");
        }   
    }
}
