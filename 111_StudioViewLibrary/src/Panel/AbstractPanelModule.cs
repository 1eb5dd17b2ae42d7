/*
 * Wraps a docked panel, supplied to the constructor and never null until disposal, in a module
 * lifecycle, and gives subclasses helpers to place shortcut items in menus and to show, activate
 * or close panels. Initialize passes the module to ServicesManager.InjectService and then runs
 * OnInitialize. Install runs OnInstall, registers command handlers and subscribes to
 * PanelsManager's ModulesCollectionChanged event; Uninstall undoes these and closes the panel.
 * Each abstract hook is wrapped so its exceptions are logged and the lifecycle step still
 * completes. The menu helpers look up a MenuStrip through ExtenstionSites and anchor new items on
 * named entries. Dispose closes and releases the panel.
 */
#region

using System;
using System.Windows.Forms;
using Studio.Data.Facade;
using Studio.Data.Facade.FilesManagement;
using Studio.Infrastructure;
using Studio.Logger;
using WinFormsUI.Docking;

#endregion

namespace Studio.View.Library.Panel
{
    /// <summary>
    ///   Defines the base <see cref = "IModule" /> class for Studio's panels.
    /// </summary>
    /// <typeparam name = "T">Type of the panel. Eg. PropertiesPanel</typeparam>
    public abstract class AbstractPanelModule<T> : IGenericPanelViewModule<T> where T : DockContent
    {
        #region Static / Constant

        /// <summary>
        /// Every install helper applies this font name and size to the shortcut before inserting
        /// it, so added items look like the rest of the menu.
        /// </summary>
        protected const string mFontName = "Tahoma";
        protected const float mDefaultFontSize = 8.25f;

        #endregion

        #region Fields

        /// <summary>
        /// Set even when OnInitialize throws, so a failed initialization is not retried by a second
        /// Initialize call.
        /// </summary>
        private bool mInitialized;

        #endregion

        #region Abstract methods / properties

        public abstract string Name { get; }

        /// <summary>
        /// Called once from Initialize, after InjectService, so overrides may use the injected
        /// properties.
        /// </summary>
        protected abstract void OnInitialize();

        /// <summary>
        /// Called from Install before command handlers are registered. If it throws, Install still
        /// registers handlers and marks the module installed.
        /// </summary>
        protected abstract void OnInstall();

        /// <summary>
        /// Called before handlers are unregistered and the panel is closed, so overrides still see
        /// the installed state.
        /// </summary>
        protected abstract void OnUninstall();

        /// <summary>
        /// Called on every Load call; unlike Initialize there is no guard against repeats.
        /// </summary>
        protected abstract void OnLoad();

        #endregion

        #region Service injection

        /// <summary>
        /// The shortcut helpers use ApplicationController and ExtenstionSites without null checks.
        /// Calling them before these properties are assigned throws NullReferenceException.
        /// </summary>
        [ServiceInjectionAttribute(typeof (IApplicationController))]
        public IApplicationController ApplicationController { get; set; }

        [ServiceInjectionAttribute(typeof (IDataFacade))]
        public IDataFacade DataFacade { get; set; }

        [ServiceInjectionAttribute(typeof (IExtensionSiteManager))]
        public IExtensionSiteManager ExtenstionSites { get; set; }

        [ServiceInjectionAttribute(typeof (IFilesManager))]
        public IFilesManager FilesManager { get; set; }

        #endregion

        #region Constructor

        /// <summary>
        ///   Initializes a new instance of the <see cref = "AbstractPanelModule{T}" /> class.
        /// </summary>
        /// <param name = "panel">Panel.</param>
        /// <exception cref = "ArgumentNullException">If the passed argument is null.</exception>
        protected AbstractPanelModule(T panel)
        {
            // This check keeps TypedPanel non-null for the module's whole life until Dispose
            // clears it.
            if (panel == null)
            {
                throw new ArgumentNullException("panel");
            }

            TypedPanel = panel;
        }

        #endregion

        #region IModule

        /// <summary>
        /// The setter is public, so outside code that changes this flag decides whether Install and
        /// Uninstall act.
        /// </summary>
        public bool Installed { get; set; }

        public void Initialize()
        {
            if (mInitialized)
            {
                return;
            }

            // Injection comes before the hook so OnInitialize can use the injected services.
            ServicesManager.InjectService(this);

            try
            {
                // Any exception is logged and swallowed; callers of Initialize never see it.
                OnInitialize();
            }
            catch (Exception e)
            {
                EventLogger.Instance.WriteException(e);
            }

            mInitialized = true;
        }

        public bool Install()
        {
            // Repeat calls return true without running the hook or subscribing again. Install
            // never returns false.
            if (Installed)
            {
                return true;
            }

            try
            {
                OnInstall();
            }
            catch (Exception e)
            {
                EventLogger.Instance.WriteException(e);
            }

            // Runs even when OnInstall threw.
            CommandManager.RegisterHandlers(this);

            Installed = true;

            // The Installed guard means this subscription is added only once per install.
            // Uninstall removes it, so the handler is never attached twice.
            PanelsManager.Instance.ModulesCollectionChanged += OnModulesCollectionChanged;

            return true;
        }

        public bool Uninstall()
        {
            if (!Installed)
            {
                // Returns false only here, when the module is not installed; a successful
                // uninstall returns true.
                return false;
            }

            try
            {
                OnUninstall();
            }
            catch (Exception e)
            {
                EventLogger.Instance.WriteException(e);
            }

            CommandManager.UnregisterHandlers(this);
            // Hides or closes the panel depending on its HideOnClose. After Dispose, Panel is null
            // and ClosePanel returns at once.
            ClosePanel(Panel);

            Installed = false;

            PanelsManager.Instance.ModulesCollectionChanged -= OnModulesCollectionChanged;

            return true;
        }

        /// <summary>
        /// Load has no guard, so each call runs OnLoad again.
        /// </summary>
        public void Load()
        {
            try
            {
                OnLoad();
            }
            catch (Exception e)
            {
                EventLogger.Instance.WriteException(e);
            }
        }

        /// <summary>
        /// Returns the same object as TypedPanel, typed as the base DockContent for callers that do
        /// not know T.
        /// </summary>
        public DockContent Panel
        {
            get { return TypedPanel; }
        }

        /// <summary>
        /// Dispose sets this to null, so later reads of Panel or TypedPanel return null.
        /// </summary>
        public T TypedPanel { get; protected set; }

        #endregion

        /// <summary>
        /// Does nothing by default. Overrides receive the event only while the module is installed,
        /// because Install subscribes and Uninstall unsubscribes.
        /// </summary>
        protected virtual void OnModulesCollectionChanged(object sender, EventArgs e)
        {
        }

        #region Actions

        //Installs the shortcuts in the Start Page main menu to the panel
        protected void InstallPanelShortcutStartPage(ToolStripItem shortcut, int position)
        {
            ApplicationController.SetFontNameAndFontSizeForControls(mFontName, mDefaultFontSize, shortcut);

            // The cast yields null if the site is missing or is not a MenuStrip, and the method
            // then does nothing.
            var mainMenuStrip = ExtenstionSites[KnownExtensionSites.StartPageMainMenuStrip] as MenuStrip;

            if (mainMenuStrip != null)
            {
                // Searches only the strip's top-level items by Name, not submenus, and uses the
                // first match as the anchor.
                var shortcutItem = mainMenuStrip.Items.Find("mShortcutsTSMI", false);
                if ((shortcutItem != null) && (shortcutItem.Length != 0))
                {
                    // Text or text-and-image items get no automatic tooltip; image-only items keep
                    // theirs.
                    if (shortcut.DisplayStyle != ToolStripItemDisplayStyle.Image)
                    {
                        shortcut.AutoToolTip = false;
                    }

                    // The shortcut goes position places after the anchor. If mShortcutsTSMI is at
                    // index 3 and position is 1, it is inserted at 4, directly after it. With
                    // position 0 it lands at 3 and pushes the anchor right. An index past Count
                    // makes Insert throw ArgumentOutOfRangeException.
                    var position1 = mainMenuStrip.Items.IndexOf(shortcutItem[0]);
                    mainMenuStrip.Items.Insert(position1 + position, shortcut);
                }
            }
        }

        //Uninstalls the shortcuts in the Start Page main menu to the Panel
        protected void UninstallPanelShortcutStartPage(ToolStripItem shortcut)
        {
            var mainMenuStrip = ExtenstionSites[KnownExtensionSites.StartPageMainMenuStrip] as MenuStrip;

            // The Contains check makes removal a no-op for a shortcut that was never added or was
            // already removed.
            if ((mainMenuStrip != null) && mainMenuStrip.Items.Contains(shortcut))
            {
                mainMenuStrip.Items.Remove(shortcut);
            }
        }

        //Installs a child shortcut in the specified node of the Start Page main menu
        protected void InstallSubShortcutStartPage(ToolStripItem shortcut, string parentTsiName)
        {
            ApplicationController.SetFontNameAndFontSizeForControls(mFontName, mDefaultFontSize, shortcut);

            var mainMenuStrip = ExtenstionSites[KnownExtensionSites.StartPageMainMenuStrip] as MenuStrip;

            if (mainMenuStrip != null)
            {
                // The parent is looked up among top-level items only; a nested parent name is not
                // found, and nothing is added.
                var parentItem = mainMenuStrip.Items.Find(parentTsiName, false);
                if ((parentItem != null) && (parentItem.Length != 0))
                {
                    // A parent that is not a ToolStripMenuItem has no drop-down to add to, so the
                    // shortcut is silently skipped.
                    var toolStripMenuItem = parentItem[0] as ToolStripMenuItem;
                    if (toolStripMenuItem != null)
                    {
                        // Appended after all existing children.
                        toolStripMenuItem.DropDownItems.Add(shortcut);
                    }
                }
            }
        }

        //Installs a child shortcut in the specified node of the Start Page main menu indicating the position within its child items
        protected void InstallSubShortcutStartPage(ToolStripItem shortcut, string parentTsiName, string positionTsiName,
                                                   int position)
        {
            ApplicationController.SetFontNameAndFontSizeForControls(mFontName, mDefaultFontSize, shortcut);

            var mainMenuStrip = ExtenstionSites[KnownExtensionSites.StartPageMainMenuStrip] as MenuStrip;

            if (mainMenuStrip != null)
            {
                var parentItem = mainMenuStrip.Items.Find(parentTsiName, false);
                if ((parentItem != null) && (parentItem.Length != 0))
                {
                    var toolStripMenuItem = parentItem[0] as ToolStripMenuItem;
                    if (toolStripMenuItem != null)
                    {
                        // With no anchor name, the shortcut goes to the end of the parent's
                        // drop-down.
                        if (string.IsNullOrEmpty(positionTsiName))
                        {
                            toolStripMenuItem.DropDownItems.Add(shortcut);
                            return;
                        }

                        // The anchor is searched only among the parent's direct drop-down items.
                        var positionItem = toolStripMenuItem.DropDownItems.Find(positionTsiName, false);
                        if ((positionItem != null) && (positionItem.Length != 0))
                        {
                            // If the anchor sits at index 2 and position is 1, the shortcut is
                            // inserted at 3, directly after it.
                            var position1 = toolStripMenuItem.DropDownItems.IndexOf(positionItem[0]);
                            toolStripMenuItem.DropDownItems.Insert(position1 + position, shortcut);
                            return;
                        }

                        // When the anchor is not found, the shortcut is appended rather than
                        // dropped.
                        toolStripMenuItem.DropDownItems.Add(shortcut);
                    }
                }
            }
        }

        //Uninstalls a child shortcut of the Start Page main menu
        protected void UninstallSubShortcutStartPage(ToolStripItem shortcut, string parentTsiName)
        {
            var mainMenuStrip = ExtenstionSites[KnownExtensionSites.StartPageMainMenuStrip] as MenuStrip;

            if (mainMenuStrip != null)
            {
                var parentItem = mainMenuStrip.Items.Find(parentTsiName, false);
                if ((parentItem != null) && (parentItem.Length != 0))
                {
                    var toolStripMenuItem = parentItem[0] as ToolStripMenuItem;
                    // Removes the shortcut only when it is a direct child of the named parent;
                    // otherwise nothing changes.
                    if ((toolStripMenuItem != null) && toolStripMenuItem.DropDownItems.Contains(shortcut))
                    {
                        toolStripMenuItem.DropDownItems.Remove(shortcut);
                    }
                }
            }
        }

        //Installs the shortcuts of the panel into the StartPage <menu></menu>
        protected void InstallPanelShortcutStartPage(ToolStripItem shortcut)
        {
            ApplicationController.SetFontNameAndFontSizeForControls(mFontName, mDefaultFontSize, shortcut);

            // Position 1 puts the shortcut directly after the mShortcutsTSMI item of the Start
            // Page menu.
            InstallPanelShortcutStartPage(shortcut, 1);
        }

        //Installs the shortcuts of windows tab view (StartPage)
        protected void InstallViewShortcutStartPage(ToolStripMenuItem shortcut)
        {
            ApplicationController.SetFontNameAndFontSizeForControls(mFontName, mDefaultFontSize, shortcut);

            // Places the item directly after mShowTSS2 inside mViewTSMI. If mShowTSS2 is absent,
            // it goes to the end of that drop-down.
            InstallSubShortcutStartPage(shortcut, "mViewTSMI", "mShowTSS2", 1);
        }

        //Uninstalls the shortcuts of the windows tab view (StartPage)
        protected void UninstallViewShortcutStartPage(ToolStripMenuItem shortcut)
        {
            // Looks only under mViewTSMI; the shortcut must have been added there to be removed.
            UninstallSubShortcutStartPage(shortcut, "mViewTSMI");
        }

        //Installs the shortcuts of the options tab view (StartPage).
        protected void InstallOptionShortcutStartPage(ToolStripMenuItem shortcut)
        {
            ApplicationController.SetFontNameAndFontSizeForControls(mFontName, mDefaultFontSize, shortcut);

            // Options shortcuts have no anchor and are always appended to the end of mOptionsTSMI.
            InstallSubShortcutStartPage(shortcut, "mOptionsTSMI");
        }

        //Uninstalls the shortcuts of the options tab view (StartPage).
        protected void UninstallOptionShortcutStartPage(ToolStripMenuItem shortcut)
        {
            UninstallSubShortcutStartPage(shortcut, "mOptionsTSMI");
        }

        //Installs the shortcuts in the <menu> to the panel
        protected void InstallPanelShortcut(ToolStripItem shortcut)
        {
            ApplicationController.SetFontNameAndFontSizeForControls(mFontName, mDefaultFontSize, shortcut);

            // Same placement as the Start Page version, but in the application's main menu strip.
            InstallPanelShortcut(shortcut, 1);
        }

        //Installs the shortcuts in the <menu> to the panel in an specific position
        protected void InstallPanelShortcut(ToolStripItem shortcut, int position)
        {
            ApplicationController.SetFontNameAndFontSizeForControls(mFontName, mDefaultFontSize, shortcut);

            // Uses the MainMenuStrip site rather than the Start Page strip; otherwise it matches
            // InstallPanelShortcutStartPage.
            var mainMenuStrip = ExtenstionSites[KnownExtensionSites.MainMenuStrip] as MenuStrip;

            if (mainMenuStrip != null)
            {
                var shortcutItem = mainMenuStrip.Items.Find("mShortcutsTSMI", false);
                if ((shortcutItem != null) && (shortcutItem.Length != 0))
                {
                    if (shortcut.DisplayStyle != ToolStripItemDisplayStyle.Image)
                    {
                        shortcut.AutoToolTip = false;
                    }

                    var shortcutIndex = mainMenuStrip.Items.IndexOf(shortcutItem[0]);
                    mainMenuStrip.Items.Insert(shortcutIndex + position, shortcut);
                }
            }
        }

        //Installs the shortcuts in the <menu> to the panel right after the indicated separator
        protected void InstallPanelShortcut(ToolStripItem shortcut, string toolstripSeparatorName)
        {
            ApplicationController.SetFontNameAndFontSizeForControls(mFontName, mDefaultFontSize, shortcut);

            var mainMenuStrip = ExtenstionSites[KnownExtensionSites.MainMenuStrip] as MenuStrip;

            if (mainMenuStrip != null)
            {
                // The name is matched against top-level items, separator or not. If it is at index
                // 5, the shortcut is inserted at 6, directly after it.
                var shortcutItem = mainMenuStrip.Items.Find(toolstripSeparatorName, false);
                if ((shortcutItem != null) && (shortcutItem.Length != 0))
                {
                    if (shortcut.DisplayStyle != ToolStripItemDisplayStyle.Image)
                    {
                        shortcut.AutoToolTip = false;
                    }

                    var shortcutIndex = mainMenuStrip.Items.IndexOf(shortcutItem[0]);
                    mainMenuStrip.Items.Insert(shortcutIndex + 1, shortcut);
                }
            }
        }

        //Uninstalls the shortcuts in the <menu> to the Panel
        protected void UninstallPanelShortcut(ToolStripItem shortcut)
        {
            var mainMenuStrip = ExtenstionSites[KnownExtensionSites.MainMenuStrip] as MenuStrip;

            // Removes only from the top level of the main menu strip.
            if ((mainMenuStrip != null) && mainMenuStrip.Items.Contains(shortcut))
            {
                mainMenuStrip.Items.Remove(shortcut);
            }
        }

        //Installs the shortcuts of windows tab view.
        protected void InstallViewShortcut(ToolStripMenuItem shortcut)
        {
            ApplicationController.SetFontNameAndFontSizeForControls(mFontName, mDefaultFontSize, shortcut);

            // Same anchoring as InstallViewShortcutStartPage, applied to the main menu strip.
            InstallSubShortcut(shortcut, "mViewTSMI", "mShowTSS2", 1);
        }

        //Uninstalls the shortcuts of the windows tab view
        protected void UninstallViewShortcut(ToolStripMenuItem shortcut)
        {
            // Removal from mViewTSMI does not depend on the anchor used when installing.
            UninstallSubShortcut(shortcut, "mViewTSMI");
        }

        //Installs the shortcuts of the options tab view.
        protected void InstallOptionShortcut(ToolStripMenuItem shortcut)
        {
            ApplicationController.SetFontNameAndFontSizeForControls(mFontName, mDefaultFontSize, shortcut);

            InstallSubShortcut(shortcut, "mOptionsTSMI");
        }

        //Uninstalls the shortcuts of the options tab view
        protected void UninstallOptionShortcut(ToolStripMenuItem shortcut)
        {
            UninstallSubShortcut(shortcut, "mOptionsTSMI");
        }

        //Installs a child shortcut in the specified node of the main menu
        protected void InstallSubShortcut(ToolStripItem shortcut, string parentTsiName)
        {
            ApplicationController.SetFontNameAndFontSizeForControls(mFontName, mDefaultFontSize, shortcut);

            var mainMenuStrip = ExtenstionSites[KnownExtensionSites.MainMenuStrip] as MenuStrip;

            if (mainMenuStrip != null)
            {
                var parentItem = mainMenuStrip.Items.Find(parentTsiName, false);
                if ((parentItem != null) && (parentItem.Length != 0))
                {
                    var toolStripMenuItem = parentItem[0] as ToolStripMenuItem;
                    if (toolStripMenuItem != null)
                    {
                        // If parentTsiName is missing, or is not a ToolStripMenuItem, the shortcut
                        // is not added and no error is raised.
                        toolStripMenuItem.DropDownItems.Add(shortcut);
                    }
                }
            }
        }

        //Installs a child shortcut in the specified node of the main menu indicating the position within its child items
        protected void InstallSubShortcut(ToolStripItem shortcut, string parentTsiName, string positionTsiName,
                                          int position)
        {
            ApplicationController.SetFontNameAndFontSizeForControls(mFontName, mDefaultFontSize, shortcut);

            var mainMenuStrip = ExtenstionSites[KnownExtensionSites.MainMenuStrip] as MenuStrip;

            if (mainMenuStrip != null)
            {
                var parentItem = mainMenuStrip.Items.Find(parentTsiName, false);
                if ((parentItem != null) && (parentItem.Length != 0))
                {
                    var toolStripMenuItem = parentItem[0] as ToolStripMenuItem;
                    if (toolStripMenuItem != null)
                    {
                        if (string.IsNullOrEmpty(positionTsiName))
                        {
                            toolStripMenuItem.DropDownItems.Add(shortcut);
                            return;
                        }

                        var positionItem = toolStripMenuItem.DropDownItems.Find(positionTsiName, false);
                        if ((positionItem != null) && (positionItem.Length != 0))
                        {
                            var position1 = toolStripMenuItem.DropDownItems.IndexOf(positionItem[0]);
                            toolStripMenuItem.DropDownItems.Insert(position1 + position, shortcut);
                            return;
                        }
                        // Fallback when positionTsiName is not found: append instead of failing.
                        toolStripMenuItem.DropDownItems.Add(shortcut);
                    }
                }
            }
        }

        //Uninstalls a child shortcut of the main menu
        protected void UninstallSubShortcut(ToolStripItem shortcut, string parentTsiName)
        {
            var mainMenuStrip = ExtenstionSites[KnownExtensionSites.MainMenuStrip] as MenuStrip;

            if (mainMenuStrip != null)
            {
                var parentItem = mainMenuStrip.Items.Find(parentTsiName, false);
                if ((parentItem != null) && (parentItem.Length != 0))
                {
                    var toolStripMenuItem = parentItem[0] as ToolStripMenuItem;
                    // A shortcut that is not a direct child of the named parent is left alone.
                    if ((toolStripMenuItem != null) && toolStripMenuItem.DropDownItems.Contains(shortcut))
                    {
                        toolStripMenuItem.DropDownItems.Remove(shortcut);
                    }
                }
            }
        }

        /// <summary>
        /// Null is ignored. The content is activated first; then its Pane if set, else its
        /// PanelPane, is activated so focus moves to the pane that holds it.
        /// </summary>
        protected void ActivatePanel(DockContent panel)
        {
            if (panel != null)
            {
                panel.Activate();

                if (panel.Pane != null)
                {
                    panel.Pane.Activate();
                }
                else if (panel.PanelPane != null)
                {
                    panel.PanelPane.Activate();
                }
            }
        }

        protected void ShowPanel(DockContent panel)
        {
            try
            {
                // If the DockPanel site is missing or of another type, dockPanel is null and is
                // passed to Show as is.
                var dockPanel = ExtenstionSites[KnownExtensionSites.DockPanel] as WinFormsUI.Docking.DockPanel;

                if (panel != null)
                {
                    panel.Show(dockPanel);
                }
            }
            catch (Exception)
            {
            }
        }

        /// <summary>
        /// Static so it can be used on any DockContent, not only this module's panel. A null or
        /// already invisible panel is left untouched.
        /// </summary>
        protected static void ClosePanel(DockContent panel)
        {
            if ((panel == null) || !panel.Visible)
            {
                return;
            }

            // A panel set to hide on close is only hidden, so it can be shown again; otherwise it
            // is really closed.
            if (panel.HideOnClose)
            {
                panel.Hide();
            }
            else
            {
                panel.Close();
            }
        }

        #endregion

        #region IDisposable members

        public void Dispose()
        {
            //Dispose all the resources. Later call to the garbage collector must be avoided

            Dispose(true);
            // Finalization is suppressed because Dispose(true) has already released the panel.
            GC.SuppressFinalize(this);
        }

        protected virtual void Dispose(bool dispose)
        {
            // With false nothing is released, since the only resource held is the managed panel.
            if (!dispose)
            {
                return;
            }

            //Close the panel and dispose the control. Can not dispose during the closing event
            if (TypedPanel != null)
            {
                // Cleared first so that Close truly closes the panel instead of hiding it, before
                // it is disposed.
                TypedPanel.HideOnClose = false;
                TypedPanel.Close();
                TypedPanel.Dispose();
                // Clearing the reference makes a second Dispose skip this block and makes
                // ClosePanel in Uninstall return early.
                TypedPanel = null;
            }
        }

        #endregion
    }
}
