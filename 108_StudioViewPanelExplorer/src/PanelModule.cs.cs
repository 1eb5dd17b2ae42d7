/*
 * Plugs an explorer panel into the studio. OnInitialize builds a toolbar item and a menu item with
 * the same image and must run before OnInstall, which uses them. Installing registers the panel as
 * an extension site, binds both items to the "PanelExplorerShow" command and places them as
 * shortcuts; uninstalling undoes these steps. The command handlers show and activate the panel on
 * the UI thread, re-localize the item labels, and open the selected element's location in Windows
 * Explorer.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using Melrovex.Globalization;
using Studio.Data.Library;
using Studio.View.Library;
using Studio.View.Library.Panel;
using Studio.View.Library.Classes;
using Studio.Infrastructure;
using Studio.MsgBox;
using Studio.View.Panel.Explorer.Properties;

namespace Studio.View.Panel.Explorer
{
    #region PanelModule Class
    public class PanelModule : AbstractPanelModule<PanelExplorer>
    {

        /// <summary>
        /// Started with the resolved path of the selected element as its argument.
        /// </summary>
        private const string WindowsExplorerExecutable = "explorer.exe";

        #region Constructor/Destructor

        /// <summary>
        /// The panel is created once here and handed to the base class, which exposes it as Panel
        /// for site registration and showing.
        /// </summary>
        public PanelModule() : base(new PanelExplorer())
        {
        }

        #endregion

        #region Public Properties
        //! Gets the name of the studio plug-in group.
        public override string Name
        {
            get { return "ExplorerModule"; }
        }
        #endregion

        #region AbstractViewStudioPlugin Implementation
        protected override void OnInitialize()
        {
            // Toolbar shortcut is image-only: its text is empty, so the localized label appears
            // only in the tooltip.
            mShortcutTSB = new ToolStripMenuItem();
            mShortcutTSB.DisplayStyle = ToolStripItemDisplayStyle.Image;
            mShortcutTSB.Image = Resources.PanelExplorer;
            mShortcutTSB.ImageTransparentColor = Color.Black;
            mShortcutTSB.Name = "mExplorerTSB";
            mShortcutTSB.Size = new System.Drawing.Size(27, 27);
            mShortcutTSB.ToolTipText = LanguageResources.GetString("StudioExplorer");
            mShortcutTSB.Text = String.Empty;

            // View-menu item shows both the image and the localized text.
            mShortcutTSMI = new ToolStripMenuItem();
            mShortcutTSMI.Image = Resources.PanelExplorer;
            mShortcutTSMI.ImageTransparentColor = Color.Black;
            mShortcutTSMI.Name = "mExplorerTSMI";
            mShortcutTSMI.Text = LanguageResources.GetString("StudioExplorer");
        }

        //! When overridden in a derived class, this method is called when this plugin is installed.
        protected override void OnInstall()
        {
            // Both items are attached as invokers of the same command, so either one triggers
            // OnPanelShow.
            ExtenstionSites.RegisterSite(KnownExtensionSites.PanelExplorer, Panel);
            
            CommandManager.GetCommand("PanelExplorerShow").InvokerAdd(mShortcutTSB);
            CommandManager.GetCommand("PanelExplorerShow").InvokerAdd(mShortcutTSMI);

            InstallPanelShortcut(mShortcutTSB, "mPanelOptionsTSS");
            InstallViewShortcut(mShortcutTSMI);
        }

        //! When overridden in a derived class, this method is called when this plugin is uninstalled.
        protected override void OnUninstall()
        {
            // Teardown releases everything OnInstall set up: the site registration, both shortcuts
            // and both command invokers.
            ExtenstionSites.UnregisterSite(KnownExtensionSites.PanelExplorer);

            UninstallPanelShortcut(mShortcutTSB);
            UninstallViewShortcut(mShortcutTSMI);

            CommandManager.GetCommand("PanelExplorerShow").InvokerRemove(mShortcutTSB);
            CommandManager.GetCommand("PanelExplorerShow").InvokerRemove(mShortcutTSMI);
        }

        protected override void OnLoad()
        {

        }

        #endregion

        #region Commands handlers
        //! This function makes the Explorer panel the active panel.
        [CommandHandler("PanelExplorerShow")]
        public void OnPanelShow(Object sender, EventArgs e)
        {
            // The command may be raised off the UI thread, so PanelShow is marshalled onto the
            // active form's thread; Invoke blocks until it has run.
            if (ServicesManager.Get<IApplicationController>().GetActiveForm().InvokeRequired == true)
            {
                ServicesManager.Get<IApplicationController>().GetActiveForm().Invoke(new MethodInvoker(PanelShow));
            }
            else
            {
                PanelShow();
            }
        }

        private void PanelShow()
        {
            // The panel is shown first and then activated.
            ShowPanel(Panel);
            ActivatePanel(Panel);
        }
          
        [CommandHandler("ChangeLanguage")]
        public void ChangeLanguage(Object sender, EventArgs args)
        {
            // Re-reads every localized string. The menu item also receives a tooltip here,
            // although OnInitialize set none.
            mShortcutTSB.Text = LanguageResources.GetString("StudioExplorer");
            mShortcutTSB.ToolTipText = LanguageResources.GetString("StudioExplorer");

            mShortcutTSMI.Text = LanguageResources.GetString("StudioExplorer");
            mShortcutTSMI.ToolTipText = LanguageResources.GetString("StudioExplorer");            
        }

        [CommandHandler("FolderExplore")]
        public void OnFolderExplore(Object sender, EventArgs e)
        {
            IElementProxy selectedElement = this.DataFacade.SelectedElement;
            // Without a selection nothing is opened and no warning is shown.
            if (selectedElement == null)
                return;

            // The checkbox starts unchecked because !true is false. If the user checks it and
            // presses OK, the flag becomes false and later calls skip the dialog. Any other dialog
            // result leaves the flag unchanged. Explorer is launched either way.
            if (mShowExplorerWarning)
            {
                bool saveDontShowFileLocked = mShowExplorerWarning;
                if (DialogResult.OK == StudioMessageBox.Show(LanguageResources.GetString("ModifyingFilesThatResideInAStudioExplorerSystem"),
                    LanguageResources.GetString("Warning"), MessageBoxButtons.OK, MessageBoxIcon.Warning, LanguageResources.GetString("DontShowThisMessageAgain"), !mShowExplorerWarning, out saveDontShowFileLocked))
                    mShowExplorerWarning = !saveDontShowFileLocked;
            }
            string explorerLocation = FileUtilities.GetFullPath(selectedElement.Data);
            ToolsManager.StartProcess(WindowsExplorerExecutable, explorerLocation);

        }
        #endregion

        #region Private Members
        private ToolStripMenuItem mShortcutTSMI;
        private ToolStripMenuItem mShortcutTSB;
    
        /// <summary>
        /// Held only in memory, so each new module instance starts by showing the warning again.
        /// </summary>
        private bool mShowExplorerWarning = true;
        #endregion

    }
    #endregion
}
