/*
 * Acts as the presenter for the studio's main docking window and drives its startup and shutdown.
 * The constructor exposes the view's dock panel, menu strip and layout panel as extension sites
 * and subscribes to data-facade and clipboard events. Initialize installs panels and view modules,
 * restores the saved dock layout, then starts the data facade, file manager and connections
 * manager, counting those steps so a close during them is refused. Start logs the session start
 * and restores the window geometry. Shutdown runs the closing sequence: it asks the user, closes
 * documents, saves layout, window state and settings, then uninstalls panels and modules. Dispose
 * comes last and writes the session-end log.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Diagnostics;
using System.Drawing;
using System.Reflection;
using System.Security.Permissions;
using System.Text;
using System.Threading;
using System.Windows.Forms;
using Melrovex.AssemblyLoader;
using Melrovex.AssemblyLoader.Interfaces;
using Melrovex.AssemblyLoader.Providers;
using Melrovex.Common;
using Melrovex.Diagnostics;
using Melrovex.Globalization;
using Melrovex.Win32.Interop;
using Studio.Data.Facade;
using Studio.Data.Facade.FilesManagement;
using Studio.Data.Model;
using Studio.Data.Model.Events;
using Studio.Diagnostics;
using Studio.Dialogs;
using Studio.Forms;
using Studio.Forms.StartPage;
using Studio.Infrastructure;
using Studio.Logger;
using Studio.MsgBox;
using Studio.Properties;
using Studio.Security;
using Studio.Settings;
using Studio.View.Controls;
using Studio.View.Library;
using Studio.View.Library.Classes;
using Studio.View.Library.Panel;
using Studio.View.Module.Systems;
using WinFormsUI.Docking;
using Tools = Studio.Security.Tools;

namespace Studio.Forms.Main
{
    internal class MainFormPresenter : FormPresenterBase
    {
        /// <summary>
        /// Created only at the end of Initialize and closed and cleared in Shutdown, so the named
        /// mutex exists only while the main window is fully initialized and not yet shutting down.
        /// </summary>
        private static Mutex ApplicationReady;
        /// <summary>
        /// Static, so one lock is shared by every presenter instance; it guards the disposed flag
        /// and the initializing counter.
        /// </summary>
        private static object Synch = new object();

        private bool disposed;
        /// <summary>
        /// Taken from the view in InitializeServices, passed to DataFacade.Initialize, and closed
        /// with Kernel32.CloseHandle in Dispose.
        /// </summary>
        private IntPtr mViewInstanceHandle;
        /// <summary>
        /// Set only after ReadDockLayout returns without throwing. It stops a second restore, and
        /// SaveDockLayout checks it, so a layout that was never loaded is not written back to the
        /// layout file.
        /// </summary>
        private bool mDockLayoutRestored;
        /// <summary>
        /// Counts service initialization steps in progress; AddInitializingLock and
        /// ReleaseInitializingLock change it under Synch and keep it from going below zero.
        /// </summary>
        private int mInitializing;
        private bool mFullScreen = false;
        /// <summary>
        /// Window bounds saved when entering full screen and put back when SwitchFullScreen leaves
        /// it.
        /// </summary>
        private Rectangle mFullScreenSizeBackup;

        /// <summary>
        /// True while any of the data facade, file manager or connections manager initializers is
        /// running; Shutdown cancels the close in that case.
        /// </summary>
        public bool Initializing
        {
            get { return mInitializing > 0; }
        }

        /// <summary>
        /// Raised by Shutdown on each early cancellation and once after documents are closed, so
        /// subscribers see the current e.Cancel and can still set it before Shutdown checks it.
        /// </summary>
        internal event EventHandler<CancelEventArgs> CancelStatusWhileMainFormClosing;

        /// <summary>
        /// Sites are registered under known keys so panels and modules can reach the view's
        /// controls without a reference to the view. DataFacade event handlers are attached only
        /// when a facade exists.
        /// </summary>
        internal MainFormPresenter(IMainFormView view)
            : base(view)
        {
            base.ExtenstionSites.RegisterSite(KnownExtensionSites.DockPanel, view.DockingPanel);
            base.ExtenstionSites.RegisterSite(KnownExtensionSites.MainMenuStrip, view.MenuStrip);
            base.ExtenstionSites.RegisterSite(KnownExtensionSites.MainLayoutPanel, view.LayoutPanel);

            // DataFacade can be null.
            if (DataFacade != null)
            {
                DataFacade.Initializing += OnDataFacadeInitializing;
                DataFacade.Initialized += OnDataFacadeInitialized;
                DataFacade.MainContainer.StorageLoaded += OnStorageLoaded;
            }
            ClipboardWrapper.OnClipboardUsedByAnotherProcess += OnClipboardUsedByAnotherProcess;
        }

        /// <summary>
        /// Lock requests are ignored while the start page is active; otherwise the base class
        /// handles them.
        /// </summary>
        public override void OnLockStudio(object sender, EventArgs e)
        {
            if (this.ApplicationController.IsStartPageActive)
                return;

            base.OnLockStudio(sender, e);
        }
        /// <summary>
        /// Same start-page guard as OnLockStudio, for the simple lock variant.
        /// </summary>
        public override void OnLockStudioSimple(object sender, EventArgs e)
        {
            if (this.ApplicationController.IsStartPageActive)
                return;

            base.OnLockStudioSimple(sender, e);
        }

        /// <summary>
        /// Only asks the view to close; Shutdown receives a CancelEventArgs and may still cancel
        /// the close.
        /// </summary>
        [CommandHandler("Exit")]
        public void OnExit(object sender, EventArgs e)
        {
            this.ViewInstance.Close();
        }

        [CommandHandler("DialogAboutShow")]
        public void OnDialogAboutShow(object sender, EventArgs e)
        {
            // The glass overlay blocks the main window while the modal About dialog is open; the
            // finally block unlocks it even if the dialog throws.
            try
            {
                GlassForm.Instance.Lock(this.ViewInstance);
                using (About2Dialog f = new Studio.Dialogs.About2Dialog())
                    f.ShowDialog(this.ViewInstance);
            }
            finally
            {
                GlassForm.Instance.Unlock();
            }
        }

        /// <summary>
        /// Raised by ClipboardWrapper when another process holds the clipboard; the handler only
        /// reports this to the user.
        /// </summary>
        private void OnClipboardUsedByAnotherProcess(object sender, EventArgs e)
        {
            StudioMessageBox.Show(this.ViewInstance, LanguageResources.GetString("TheClipboardCouldNotBeAccessed"), LanguageResources.GetString("Error"));
        }

        /// <summary>
        /// Polls the last external editor process every 100 ms on the calling thread until it exits
        /// or the presenter starts closing. With no process, or one that has already exited, it
        /// falls straight through to the unlock. The studio is unlocked in every case except when
        /// closing has begun.
        /// </summary>
        [CommandHandler("LockedWaitForProcessExit")]
        public void OnLockedWaitForProcessExit(object sender, EventArgs e)
        {
            try
            {
                Process p = FileExternalEditor.LastProcess;

                if (p != null && !p.HasExited)
                    while (!IsClosing && !p.HasExited)
                        p.WaitForExit(100);
            }
            finally
            {
                if (!IsClosing)
                    CommandManager.GetCommand("UnlockStudio").Execute();
            }
        }

        /// <summary>
        /// Runs at most once under Synch. An error closing the native handle is ignored, and the
        /// finally block still runs base disposal, writes the session-end log and marks the
        /// instance disposed.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            lock (Synch)
            {
                if (this.disposed)
                    return;

                try
                {
                    if (mViewInstanceHandle != IntPtr.Zero)
                    {
                        try
                        {
                            Kernel32.CloseHandle(mViewInstanceHandle);
                        }
                        catch { }
                        mViewInstanceHandle = IntPtr.Zero;
                    }
                }
                finally
                {
                    base.Dispose(disposing);

                    LogApplicationEnd();

                    this.disposed = true;
                }
            }
        }

        /// <summary>
        /// A path provider built from the application configuration file path is added to the
        /// assembly loader before any panel or module is installed below.
        /// </summary>
        internal void Initialize()
        {
            ConfigFilePathProvider configPathProvider = new ConfigFilePathProvider(AppDomain.CurrentDomain.SetupInformation.ConfigurationFile);
            AssemblyLoader.AddPathProvider(configPathProvider);

            // The interface stays locked for the whole startup; the data-facade handlers also set
            // this lock again.
            this.ViewInstance.LockInterface = true;
            this.InstallPanels();
            this.InstallModules();
            this.RestoreDockLayout();

            // A close requested while panels or modules were installing ends startup here: the
            // view is closed, and panels are neither loaded nor are services started.
            if (ApplicationController.Closing)
            {
                if (ViewInstance != null)
                    ViewInstance.Close();
                return;
            }
            PanelsManager.Instance.Panels.LoadPanels();
            this.InitializeServices();

            // The mutex is created only after services are initialized, so its presence follows a
            // completed startup.
            ApplicationReady = new Mutex(false, Studio.Settings.Properties.Settings.Default.MutexLANRATECReady);
            // Passes this process's full command-line arguments to RemoteControl.
            RemoteControl.SignalExternalCommandLineArgs(Environment.GetCommandLineArgs());
        }

        /// <summary>
        /// The begin log runs first because it opens the event logger. The language is applied
        /// before the saved window geometry is restored.
        /// </summary>
        internal void Start()
        {
            LogApplicationBegin();
            ViewInstance.ChangeLanguage(LanguageResources.Manager);
            RestoreWindowState();
        }

        internal void Shutdown(CancelEventArgs e)
        {
            // Once IsClosing is set, later calls return without touching e, so repeat close events
            // go ahead unchanged.
            if (IsClosing)
                return;

            // When the controller's Close returns true and the close is not forced, the form close
            // is cancelled and subscribers are told.
            if (ApplicationController.Close()
                && ( !ApplicationController.IsForceClosing) )
            {
                e.Cancel = true;
                if (this.CancelStatusWhileMainFormClosing != null)
                    this.CancelStatusWhileMainFormClosing(this, e);
                return;
            }

            // Closing is refused while service initialization is in progress, because Initializing
            // is still true.
            if (this.Initializing)
            {
                e.Cancel = true;
                if (this.CancelStatusWhileMainFormClosing != null)
                    this.CancelStatusWhileMainFormClosing(this, e);
                return;
            }

            // Only non-forced closes ask the user. If AskUser cancels, CloseAllDocuments returns
            // at once and the cancellation reaches the check below.
            if (!ApplicationController.IsForceClosing)
                this.AskUser(e);

            this.CloseAllDocuments(e);

            if (CancelStatusWhileMainFormClosing != null)
                CancelStatusWhileMainFormClosing(this, e);

            if (e.Cancel)
                return;

            // The start page is swapped out if it is showing, and its form is then closed in every
            // case.
            if (this.ApplicationController.IsStartPageActive)
                this.ApplicationController.SwapMainForm();
            StartPageForm.Instance.Close();

            if (ApplicationReady != null)
            {
                ApplicationReady.Close();
                ApplicationReady = null;
            }

            // Set before teardown. This stops the wait loop in OnLockedWaitForProcessExit without
            // unlocking, and any later Shutdown call returns early.
            IsClosing = true;

            // The glass layer is removed and the startup and options panels are closed before the
            // layout is saved, so those panels are not in the saved layout.
            GlassDestroyLayer();
            ViewInstance.LockInterface = true;
            CleanDockLayout();

            // Forced closes keep the previous layout file and window geometry, but settings and
            // the open-files state are still saved below.
            if (!ApplicationController.IsForceClosing)
            {
                SaveDockLayout();
                SaveWindowState();
            }

            SaveSettings();

            // Panels are uninstalled first, then view modules, the same order in which Initialize
            // installed them.
            PanelsManager.Instance.Panels.UninstallPanels();
            ViewModulesCollection.Instance.Uninstall();
        }

        /// <summary>
        /// Does nothing when main-window restore is off. A saved Minimized state is turned into
        /// Normal, so the window never starts minimized.
        /// </summary>
        internal void RestoreWindowState()
        {
            if (!Studio.Properties.Settings.Default.FormRestoreMainWindow)
                return;

            this.ViewInstance.Size = this.GetWindowSavedSize();
            this.ViewInstance.DesktopLocation = this.GetWindowSavedLocation();
            this.ViewInstance.WindowState = (Studio.Properties.Settings.Default.FormState == FormWindowState.Minimized) ? FormWindowState.Normal : Studio.Properties.Settings.Default.FormState;
        }

        /// <summary>
        /// When the window is maximized or minimized, RestoreBounds gives its normal-state bounds.
        /// For example, a window maximized at 1920x1080 with restore bounds 1024x768 saves
        /// 1024x768, and the next start restores that size.
        /// </summary>
        internal void SaveWindowState()
        {
            Studio.Properties.Settings.Default.FormState = this.ViewInstance.WindowState;

            if (this.ViewInstance.WindowState == FormWindowState.Normal)
            {
                Studio.Properties.Settings.Default.FormSize = this.ViewInstance.Size;
                Studio.Properties.Settings.Default.FormLocation = this.ViewInstance.DesktopLocation;
            }
            else
            {
                Studio.Properties.Settings.Default.FormSize = this.ViewInstance.RestoreBounds.Size;
                Studio.Properties.Settings.Default.FormLocation = this.ViewInstance.RestoreBounds.Location;
            }

            // Only the Studio.Properties settings are saved here. RestoreProjectReady belongs to
            // Studio.Settings and is saved later by SaveSettings.
            Studio.Properties.Settings.Default.Save();

            // record if application has to open last project
            if (DataFacade != null)
                Studio.Settings.Properties.Settings.Default.RestoreProjectReady = DataFacade.MainContainer.Container.Elements.Count > 0;
        }

        /// <summary>
        /// First tries the active content of the active document pane: it is hidden when
        /// HideOnClose is set and closed otherwise. Next, a content taken from the Documents
        /// collection is handled the same way if it is docked as a document. Exceptions are logged,
        /// and the method returns false when nothing was hidden or closed.
        /// </summary>
        internal bool CloseActiveDocument()
        {
            try
            {
                if (this.ViewInstance.DockingPanel.ActiveDocumentPane != null)
                {
                    IDockContent act = this.ViewInstance.DockingPanel.ActiveDocumentPane.ActiveContent;

                    if (act != null)
                    {
                        DockContent content = act as DockContent;

                        if (content != null)
                        {
                            if (content.HideOnClose)
                                content.Hide();
                            else
                                content.Close();

                            return true;
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                EventLogger.Instance.WriteException(ex);
            }

            try
            {
                DockContent content = this.ViewInstance.DockingPanel.Documents.GetEnumerator().Current as DockContent;

                if (content != null)
                {
                    if (content.DockState == DockState.Document)
                    {
                        if (content.HideOnClose)
                            content.Hide();
                        else
                            content.Close();

                        return true;
                    }
                }
            }
            catch (Exception ex)
            {
                EventLogger.Instance.WriteException(ex);
            }

            return false;
        }

        /// <summary>
        /// Walks dp.Contents from the active content's index, wrapping around, and activates the
        /// first content that is not hidden. remaining limits the walk to one pass. With four
        /// contents and index 3, forward goes to 0; from index 0, backward gives (0+4-1)%4 = 3.
        /// With no active content the start is 0, so forward begins at 1 and backward at the last
        /// item. An empty collection skips the loop.
        /// </summary>
        internal void SwichToPanel(bool backward)
        {
            DockPanel dp = this.ViewInstance.DockingPanel;

            int i = dp.ActiveContent == null ? 0 : dp.Contents.IndexOf(dp.ActiveContent);

            bool hidden = true;
            int remaining = dp.Contents.Count;
            while (hidden && remaining-- > 0)
            {
                if (backward)
                    i = (i + dp.Contents.Count - 1) % dp.Contents.Count;
                else if (dp.Contents.Count > 0)
                    i = ++i % dp.Contents.Count;

                if (dp.Contents[i].DockHandler.IsHidden == false)
                {
                    dp.Contents[i].DockHandler.Activate();
                    hidden = false;
                }
            }
        }

        /// <summary>
        /// Returns false for an empty key, an unregistered key or a site that is not DockContent.
        /// Otherwise it hides or closes the panel according to HideOnClose.
        /// </summary>
        internal bool HidePanel(string panelKey)
        {
            if (string.IsNullOrEmpty(panelKey))
                return false;

            if (this.ExtenstionSites.Contains(panelKey))
            {
                DockContent docContent = this.ExtenstionSites[panelKey] as DockContent;
                if (docContent != null)
                {
                    if (docContent.HideOnClose)
                        docContent.Hide();
                    else
                        docContent.Close();
                    return true;
                }
            }
            return false;
        }

        /// <summary>
        /// Unlike HidePanel, this clears HideOnClose first, so Close really closes the panel
        /// instead of hiding it.
        /// </summary>
        internal bool ClosePanel(string panelKey)
        {
            if (string.IsNullOrEmpty(panelKey))
                return false;

            if (this.ExtenstionSites == null)
                return false;

            if (this.ExtenstionSites.Contains(panelKey))
            {
                DockContent docContent = this.ExtenstionSites[panelKey] as DockContent;

                if (docContent != null)
                {
                    if (docContent.HideOnClose)
                        docContent.HideOnClose = false;

                    docContent.Close();
                    return true;
                }
            }
            return false;
        }

        /// <summary>
        /// Shows the registered panel in the main dock panel; it returns false under the same
        /// conditions as HidePanel.
        /// </summary>
        internal bool ShowPanel(string panelKey)
        {
            if (string.IsNullOrEmpty(panelKey))
                return false;

            if (this.ExtenstionSites.Contains(panelKey))
            {
                DockContent docContent = this.ExtenstionSites[panelKey] as DockContent;

                if (docContent != null)
                {
                    docContent.Show(this.ViewInstance.DockingPanel);
                    return true;
                }
            }
            return false;
        }

        /// <summary>
        /// On a single screen, with the window normal or maximized, a desktop location at or past
        /// the primary screen's width or height is pulled back by one screen size. For example, a
        /// width of 1920 and X = 2000 gives X = 80. The window is hidden while it moves. The glass
        /// overlay is always resized to the client area.
        /// </summary>
        internal void OnViewInstanceSizeChanged()
        {
            bool isNormal =
                ViewInstance.WindowState == FormWindowState.Maximized
                || ViewInstance.WindowState == FormWindowState.Normal;
            bool isSingleScreen = Screen.AllScreens.Length == 1;

            if (isNormal && isSingleScreen)
            {
                int positionX = ViewInstance.DesktopLocation.X;
                int positionY = ViewInstance.DesktopLocation.Y;

                bool isXOutOfRange = positionX >= Screen.PrimaryScreen.Bounds.Width;
                bool isYOutOfRange = positionY >= Screen.PrimaryScreen.Bounds.Height;

                if(isXOutOfRange)
                    positionX -= Screen.PrimaryScreen.Bounds.Width;
                if (isYOutOfRange)
                    positionY -= Screen.PrimaryScreen.Bounds.Height;

                if (isXOutOfRange || isYOutOfRange)
                {
                    ViewInstance.Visible = false;
                    ViewInstance.DesktopLocation = new Point(positionX, positionY);
                    ViewInstance.Visible = true;
                }
            }

            GlassForm.Instance.Size = ViewInstance.ClientSize;
        }

        /// <summary>
        /// Both data-facade lifecycle events only lock the interface, and only when a view exists.
        /// </summary>
        private void OnDataFacadeInitializing(object sender, EventArgs e)
        {
            if (ViewInstance != null)
                ViewInstance.LockInterface = true;
        }

        private void OnDataFacadeInitialized(object sender, EventArgs e)
        {
            if (ViewInstance != null)
                ViewInstance.LockInterface = true;
        }

        private void OnStorageLoaded(object sender, OperationEventArgs e)
        {
        }

        /// <summary>
        /// Unlocks the studio, lets the glass form close, closes it, then pumps pending messages so
        /// the close is processed before shutdown continues.
        /// </summary>
        private void GlassDestroyLayer()
        {
            CommandManager.GetCommand("UnlockStudio").Execute();
            GlassForm.Instance.AllowClose = true;
            GlassForm.Instance.Close();
            Application.DoEvents();
        }

        /// <summary>
        /// Returns the stored size as is; only the location is checked against the screens.
        /// </summary>
        private Size GetWindowSavedSize()
        {
            return Studio.Properties.Settings.Default.FormSize;
        }

        /// <summary>
        /// On the first start, the location is centered, saved, and the first-start flag in
        /// Studio.Properties is cleared. On a single screen, a location at or beyond the primary
        /// bounds gives (0,0). A negative coordinate gives a centered location on any number of
        /// screens, so a window saved on a monitor left of or above the primary one is recentered.
        /// </summary>
        private Point GetWindowSavedLocation()
        {
            if (Studio.Properties.Settings.Default.ApplicationFirstStart)
            {
                Studio.Properties.Settings.Default.FormLocation = CenterToScreen();
                Studio.Properties.Settings.Default.ApplicationFirstStart = false;
                Studio.Properties.Settings.Default.Save();
            }

            bool isXOutOfRange = Studio.Properties.Settings.Default.FormLocation.X >= Screen.PrimaryScreen.Bounds.Width;
            bool isYOutOfRange = Studio.Properties.Settings.Default.FormLocation.Y >= Screen.PrimaryScreen.Bounds.Height;
            if ((Screen.AllScreens.Length == 1) && (isXOutOfRange || isYOutOfRange))
            {
                return new Point(0, 0);
            }

            if ((Studio.Properties.Settings.Default.FormLocation.X < 0) || (Studio.Properties.Settings.Default.FormLocation.Y < 0))
            {
                return CenterToScreen();
            }
            return Studio.Properties.Settings.Default.FormLocation;
        }

        /// <summary>
        /// Centers the saved form size in the primary working area. A 1920x1040 area and a 1024x768
        /// form give (960-512, 520-384) = (448, 136); a form larger than the area gives negative
        /// coordinates.
        /// </summary>
        private static Point CenterToScreen()
        {
            int positionX = Screen.PrimaryScreen.WorkingArea.Width / 2;
            int positionY = Screen.PrimaryScreen.WorkingArea.Height / 2;
            int widthOffset = Studio.Properties.Settings.Default.FormSize.Width / 2;
            int heightOffset = Studio.Properties.Settings.Default.FormSize.Height / 2;

            return new Point(positionX - widthOffset, positionY - heightOffset);
        }

        /// <summary>
        /// Clears the Studio.Settings first-start flag, which is separate from the
        /// Studio.Properties flag used by GetWindowSavedLocation. It then opens the event logger
        /// and writes a localized start entry with the user's full name, user name and domain.
        /// </summary>
        private void LogApplicationBegin()
        {
            FirstAplicationStartLogger();

            StringBuilder message = new StringBuilder();
            message.AppendLine(string.Format(LanguageResources.CultureInformation, "{0}", LanguageResources.GetString("ApplicationStarted")));
            message.AppendLine();
            message.AppendLine(string.Format(LanguageResources.CultureInformation, "{0}\t: ", LanguageResources.GetString("FullUserName")));
            message.AppendLine(Tools.CurrentUserFullName);
            message.AppendLine();
            message.AppendLine(string.Format(LanguageResources.CultureInformation, "{0}\t: ", LanguageResources.GetString("UserName")));
            message.AppendLine(Tools.CurrentUserName);
            message.AppendLine();
            message.AppendLine(string.Format(LanguageResources.CultureInformation, "{0}\t\t: ", LanguageResources.GetString("Domain")));
            message.AppendLine(Tools.CurrentUserDomain);
            message.AppendLine();

            EventLogger.Instance.Open();
            EventLogger.Instance.WriteInformation(message.ToString());
        }

        /// <summary>
        /// Writes the same user details as the start entry, then closes the logger; Dispose calls
        /// it, so this is the last log write.
        /// </summary>
        private void LogApplicationEnd()
        {
            StringBuilder message = new StringBuilder();
            message.AppendLine(string.Format(LanguageResources.CultureInformation, "{0}", LanguageResources.GetString("ApplicationFinished")));
            message.AppendLine();
            message.AppendLine(string.Format(LanguageResources.CultureInformation, "{0}\t: ", LanguageResources.GetString("FullUserName")));
            message.AppendLine(Tools.CurrentUserFullName);
            message.AppendLine();
            message.AppendLine(string.Format(LanguageResources.CultureInformation, "{0}\t: ", LanguageResources.GetString("UserName")));
            message.AppendLine(Tools.CurrentUserName);
            message.AppendLine();
            message.AppendLine(string.Format(LanguageResources.CultureInformation, "{0}\t\t: ", LanguageResources.GetString("Domain")));
            message.AppendLine(Tools.CurrentUserDomain);
            message.AppendLine();

            EventLogger.Instance.WriteInformation(message.ToString());
            EventLogger.Instance.Close();
        }

        /// <summary>
        /// A negative count is reset to zero before incrementing, so one Add always makes
        /// Initializing true.
        /// </summary>
        private void AddInitializingLock()
        {
            lock (Synch)
            {
                if (mInitializing < 0)
                    mInitializing = 0;
                ++mInitializing;
            }
        }

        /// <summary>
        /// The count is floored at zero, so an unmatched release cannot leave it negative.
        /// </summary>
        private void ReleaseInitializingLock()
        {
            lock (Synch)
            {
                --mInitializing;
                if (mInitializing < 0)
                    mInitializing = 0;
            }
        }

        /// <summary>
        /// The window handle is stored for Dispose before the three services start in order. Each
        /// initializer checks Closing again itself.
        /// </summary>
        private void InitializeServices()
        {
            try
            {
                if (ApplicationController.Closing)
                    return;

                mViewInstanceHandle = ViewInstance.GetHandle();

                this.InitializeDataFacade(mViewInstanceHandle);
                this.InitializeFilesManager();
                this.InitializeConnectionsManager();
            }
            finally { }
        }

        /// <summary>
        /// When the registry issue is detected, Fix is tried first, and an exception from it counts
        /// as not fixed. Then the repair tool is run with the current directory, and the outcome is
        /// logged. Exceptions from detection or the tool are logged with their message and not
        /// rethrown.
        /// </summary>
        private void DiagnoseAndRepair()
        {
            // check PSL registry entries
            try
            {
                Studio.Diagnostics.PSLRegistryFixabeIssue pslRegistryEntriesIssue = new Studio.Diagnostics.PSLRegistryFixabeIssue();
                if (pslRegistryEntriesIssue.Detect())
                {
                    bool isFixed = false;
                    try
                    {
                        Studio.Logger.EventLogger.Instance.WriteError("PSL registry entries need to be repaired.", System.DateTime.Now.ToString());
                        isFixed = pslRegistryEntriesIssue.Fix();
                    }
                    catch
                    {
                        Studio.Logger.EventLogger.Instance.WriteInformation("An error occured during attempt to repair PSL registry entires");
                    }

                    if (!isFixed)
                    {
                        Studio.Logger.EventLogger.Instance.WriteInformation("Second attempt to repair PSL registry entries.");
                        isFixed = Studio.Diagnostics.PSLRegistryFixingTool.Execute(Environment.CurrentDirectory);

                        if (isFixed)
                            Studio.Logger.EventLogger.Instance.WriteInformation("PSL registry entries have been repaired.");
                        else
                            Studio.Logger.EventLogger.Instance.WriteInformation("PSL registry entries have not been repaired.");
                    }
                    else
                    {
                        Studio.Logger.EventLogger.Instance.WriteInformation("PSL registry entries have been repaired.");
                    }
                }
            }
            catch (Exception ex)
            {
                Studio.Logger.EventLogger.Instance.WriteError(string.Format("PSL registry entries exception: {0}", ex.Message), System.DateTime.Now.ToString());
            }
        }

        /// <summary>
        /// The counter is raised before the try and released in finally, so the early return on
        /// Closing still releases it. Repair runs and AppVersion is set before Initialize. The UI
        /// language is passed to the drivers only when initialization succeeded.
        /// </summary>
        private void InitializeDataFacade(IntPtr mainWindowHandle)
        {
            this.AddInitializingLock();
            try
            {
                if (ApplicationController.Closing)
                    return;

                this.DiagnoseAndRepair();

                DataFacade.MainContainer.AppVersion = Application.ProductVersion;

                DataFacade.Initialize(mainWindowHandle, AppData.UserAppDataPath(Application.CompanyName, Application.ProductName, Application.ProductVersion));

                if (DataFacade.IsInitialized)
                    DataFacade.Drivers.SetUILanguage(LanguageResources.Language);
            }
            finally
            {
                this.ReleaseInitializingLock();
            }
        }

        /// <summary>
        /// Uses the same user app-data folder as the data facade and the dock layout file, with the
        /// same counter and Closing handling.
        /// </summary>
        private void InitializeFilesManager()
        {
            this.AddInitializingLock();
            try
            {
                if (ApplicationController.Closing)
                    return;

                FilesManager.Initialize(AppData.UserAppDataPath(Application.CompanyName, Application.ProductName, Application.ProductVersion));
            }
            finally
            {
                this.ReleaseInitializingLock();
            }
        }

        /// <summary>
        /// Same counter and Closing handling as the other initializers; it only receives the
        /// product version.
        /// </summary>
        private void InitializeConnectionsManager()
        {
            this.AddInitializingLock();
            try
            {
                if (ApplicationController.Closing)
                    return;

                ConnectionsManager.Initialize(Application.ProductVersion);
            }
            finally
            {
                this.ReleaseInitializingLock();
            }
        }

        /// <summary>
        /// The first pass asks every document that tracks modifications to CheckModification. A
        /// single false cancels the close, and nothing has been closed yet. Forms are collected
        /// first and closed afterwards, so FilesManager.OpenFiles is not being enumerated while
        /// forms close.
        /// </summary>
        private void CloseAllDocuments(CancelEventArgs e)
        {
            if (e.Cancel)
                return;

            List<Form> forms = new List<Form>();

            foreach (KeyValuePair<Studio.Data.Library.IFileProxy, Form> fileDescription in FilesManager.OpenFiles)
            {
                IModificableDocumentView documentView = fileDescription.Value as IModificableDocumentView;
                if (documentView != null)
                {
                    if (!documentView.CheckModification())
                    {
                        e.Cancel = true;
                        return;
                    }
                }

                forms.Add(fileDescription.Value);
            }

            foreach (Form form in forms)
            {
                // Modification checking is stopped before closing, so the form does not prompt a
                // second time.
                IModificableDocumentView documentView = form as IModificableDocumentView;
                if (documentView != null)
                    documentView.StopCheckingModification();

                form.Close();
            }
        }

        private static void FirstAplicationStartLogger()
        {
            if (Studio.Settings.Properties.Settings.Default.ApplicationFirstStart)
            {
                Studio.Settings.Properties.Settings.Default.ApplicationFirstStart = false;
                Studio.Settings.Properties.Settings.Default.Save();
            }
        }

        /// <summary>
        /// Adds the explorer, properties and options panels, then loads the panel configuration.
        /// Each module marked LoadAtStartup that yields no instance adds its assembly file to one
        /// error message, shown once. Panels are initialized and installed even when some modules
        /// failed.
        /// </summary>
        private void InstallPanels()
        {
            if (this.ApplicationController.Closing)
                return;

            this.ViewInstance.LockInterface = true;

            PanelsManager.Instance.Panels.Add(new Studio.View.Panel.Explorer.PanelModule());
            PanelsManager.Instance.Panels.Add(new Studio.View.Panel.Properties.PanelModule());
            PanelsManager.Instance.Panels.Add(new Studio.View.Panel.Options.PanelModule());

            PanelsManager mgr = PanelsManager.Instance;
            mgr.LoadConfiguration();

            StringBuilder errorMessage = new StringBuilder();
            foreach (ModuleInfo info in mgr.GetModules())
            {
                if (info.LoadAtStartup)
                    if (PanelsManager.Instance.GetModuleInstance(info) == null)
                        errorMessage.AppendFormat("{0}{1}", Environment.NewLine, info.AssemblyFile);
            }

            if (errorMessage.Length > 0)
            {
                errorMessage.Insert(0, string.Format(LanguageResources.CultureInformation, "{0}:", LanguageResources.GetString("MiCOMS1StudioCannotLoadModules")));
                StudioMessageBox.Show(errorMessage.ToString(), LanguageResources.GetString("Error"), MessageBoxButtons.OK, MessageBoxIcon.Hand);
            }

            PanelsManager.Instance.Panels.InitializePanels();
            PanelsManager.Instance.Panels.InstallPanels();
        }

        /// <summary>
        /// The security module is added and installed alone first. Closing is checked again after
        /// that, so if that install left the application closing, the other view modules are never
        /// added. The remaining modules are installed by the second Install call.
        /// </summary>
        private void InstallModules()
        {
            if (this.ApplicationController.Closing)
                return;

            ViewModulesCollection.Instance.Add(new Studio.View.Module.Security.SecurityModule());
            ViewModulesCollection.Instance.Install();

            if (this.ApplicationController.Closing)
                return;

            if (ViewInstance != null)
                ViewInstance.LockInterface = true;

            ViewModulesCollection.Instance.Add(new Studio.View.Module.General.ViewModule());
            ViewModulesCollection.Instance.Add(new Studio.View.Module.Courier.CourierViewModule());
            ViewModulesCollection.Instance.Add(new Studio.View.Module.IEC103.IEC103ViewModule());
            ViewModulesCollection.Instance.Add(new Studio.View.Module.Modbus.ModbusViewModule());
            ViewModulesCollection.Instance.Add(new Studio.View.Module.IEC61850.IEC61850ViewModule());
            ViewModulesCollection.Instance.Add(new Studio.View.Module.NonMelrovex.ViewModule());
            ViewModulesCollection.Instance.Add(new Studio.View.Module.Device.DeviceModule());
            ViewModulesCollection.Instance.Add(new Studio.View.Module.Connection.ConnectionModule());
            ViewModulesCollection.Instance.Add(new Studio.View.Module.Document.DocumentModule());
            ViewModulesCollection.Instance.Add(new Studio.View.Module.Systems.ViewModule());
            ViewModulesCollection.Instance.Add(new Studio.View.Module.Print.ViewModule());
            ViewModulesCollection.Instance.Add(new Studio.View.Module.VelraBex.EProViewModule());
            ViewModulesCollection.Instance.Add(new Studio.View.Module.SafeRepository.SafeRepositoryModule());
            ViewModulesCollection.Instance.Install();
        }

        /// <summary>
        /// Used by LoadFromXml to map each persisted key to an installed panel; a key with no panel
        /// gives null.
        /// </summary>
        private IDockContent GetContentFromPersistString(string persistString)
        {
            if (PanelsManager.Instance.Panels.Contains(persistString))
            {
                return PanelsManager.Instance.Panels[persistString].Panel;
            }

            return null;
        }

        /// <summary>
        /// The options and startup panels are closed outright. Each pane's parent is hidden, and
        /// failures are ignored, using a copy of Panes so the loop does not run over the live
        /// collection. Messages are then pumped.
        /// </summary>
        private void CleanDockLayout()
        {
            this.ClosePanel(KnownExtensionSites.PanelOptions);
            this.ClosePanel(KnownExtensionSites.PanelStartup);

            List<DockPane> panes = new List<DockPane>(this.ViewInstance.DockingPanel.Panes);
            foreach (DockPane e in panes)
            {
                try
                {
                    if (e.Parent != null)
                        e.Parent.Hide();
                }
                catch (Exception) { }
            }
            Application.DoEvents();
        }

        /// <summary>
        /// The explorer is docked left. The properties panel is placed below it at half height, or
        /// docked left itself when the explorer is missing.
        /// </summary>
        private void SetupDefaultLayout()
        {
            DockPane activePane = null;
            if (this.ExtenstionSites.Contains(KnownExtensionSites.PanelExplorer))
            {
                DockContent dockContent = this.ExtenstionSites[KnownExtensionSites.PanelExplorer] as DockContent;

                if (dockContent != null)
                {
                    dockContent.Show(this.ViewInstance.DockingPanel, DockState.DockLeft);
                    activePane = dockContent.Pane;
                }
            }
            if (this.ExtenstionSites.Contains(KnownExtensionSites.PanelProperties))
            {
                DockContent dockContent = this.ExtenstionSites[KnownExtensionSites.PanelProperties] as DockContent;

                if (dockContent != null)
                {
                    if (activePane == null)
                        dockContent.Show(this.ViewInstance.DockingPanel, DockState.DockLeft);
                    else
                        dockContent.Show(activePane, DockAlignment.Bottom, 0.5);
                }
            }
        }

        /// <summary>
        /// The saved layout is used only when FormRestoreWindowState is set, the layout file exists
        /// and the dock panel is still empty. A non-empty panel only shows an information message.
        /// A load error is shown and logged. Whenever loading did not succeed, the default layout
        /// is set up.
        /// </summary>
        private void ReadDockLayout()
        {
            string configFile = System.IO.Path.Combine(AppData.UserAppDataPath(Application.CompanyName, Application.ProductName, Application.ProductVersion), Studio.Properties.Settings.Default.PanelConfigFile);

            bool dockLayoutRestored =
                Studio.Properties.Settings.Default.FormRestoreWindowState
                && System.IO.File.Exists(configFile);
            bool restored = false;

            try
            {
                if (dockLayoutRestored)
                {
                    if (this.ViewInstance.DockingPanel.Contents.Count == 0)
                    {
                        DeserializeDockContent getContentFromPersistString = new DeserializeDockContent(GetContentFromPersistString);
                        this.ViewInstance.DockingPanel.LoadFromXml(configFile, getContentFromPersistString);
                        restored = true;
                    }
                    else
                    {
                        StudioMessageBox.Show(this.ViewInstance, LanguageResources.GetString("LayoutNotRestored"), LanguageResources.GetString("Information"));
                    }
                }
            }
            catch (Exception ex)
            {
                StudioMessageBox.Show(this.ViewInstance, LanguageResources.GetString("AnErrorOccuredDuringTheLayoutResotre"), LanguageResources.GetString("Error"), MessageBoxButtons.OK, MessageBoxIcon.Hand, MessageBoxDefaultButton.Button1);
                EventLogger.Instance.WriteException(ex);

                restored = false;
            }

            try
            {
                if (!restored)
                {
                    this.SetupDefaultLayout();

                    restored = true;
                }
            }
            catch (Exception ex)
            {
                EventLogger.Instance.WriteException(ex);
            }
        }

        /// <summary>
        /// Returns when closing, already restored or without a view, and calls itself through
        /// Invoke when off the UI thread. Layout is suspended on the form, the layout panel and the
        /// dock panel while reading, then resumed in reverse order. An exception is swallowed and
        /// leaves mDockLayoutRestored false, which turns off SaveDockLayout.
        /// </summary>
        internal void RestoreDockLayout()
        {
            if (ApplicationController.Closing)
                return;

            if (mDockLayoutRestored)
                return;

            if (ViewInstance == null)
                return;

            if (ViewInstance.DockingPanel.InvokeRequired)
            {
                ViewInstance.DockingPanel.Invoke(new MethodInvoker(this.RestoreDockLayout));
                return;
            }

            try
            {
                this.ViewInstance.SuspendLayout();
                this.ViewInstance.LayoutPanel.SuspendLayout();
                this.ViewInstance.DockingPanel.SuspendLayout();

                this.ReadDockLayout();

                mDockLayoutRestored = true;
            }
            catch (Exception)
            {
            }
            finally
            {
                this.ViewInstance.LayoutPanel.ResumeLayout();
                this.ViewInstance.DockingPanel.ResumeLayout(true, true);
                this.ViewInstance.ResumeLayout(false);
            }
        }

        /// <summary>
        /// Marshals to the UI thread like RestoreDockLayout. It writes to the same file
        /// ReadDockLayout reads, and only after a successful restore. Errors are logged and shown.
        /// </summary>
        private void SaveDockLayout()
        {
            if (ViewInstance.DockingPanel.InvokeRequired)
            {
                ViewInstance.DockingPanel.Invoke(new MethodInvoker(this.SaveDockLayout));
                return;
            }

            try
            {
                if (!mDockLayoutRestored)
                    return;

                string configFile = System.IO.Path.Combine(AppData.UserAppDataPath(Application.CompanyName, Application.ProductName, Application.ProductVersion), Studio.Properties.Settings.Default.PanelConfigFile);

                this.ViewInstance.DockingPanel.SaveAsXml(configFile);
            }
            catch (Exception ex)
            {
                EventLogger.Instance.WriteException(ex);
                StudioMessageBox.Show(this.ViewInstance, LanguageResources.GetString("ErrorDuringLayoutSaving"), LanguageResources.GetString("Error"));
            }
        }

        /// <summary>
        /// Files-manager state and the Studio.Settings settings are saved in separate try blocks,
        /// so a failure in one is logged and the other still runs.
        /// </summary>
        private void SaveSettings()
        {
            LanguageResources.Language = LanguageResources.Language;

            try
            {
                FilesManager.Save(false);
            }
            catch (Exception ex)
            {
                EventLogger.Instance.WriteException(ex);
            }

            try
            {
                Studio.Settings.Properties.Settings.Default.Save();
            }
            catch (Exception ex)
            {
                EventLogger.Instance.WriteException(ex);
            }
        }

        /// <summary>
        /// Toggles between the saved bounds with a sizable border and a borderless window covering
        /// the whole bounds of the screen holding it. TopMost is set, messages are pumped and
        /// TopMost is cleared, so the window is raised once but does not stay above other windows.
        /// </summary>
        internal void SwitchFullScreen()
        {
            if (this.mFullScreen)
            {
                this.ViewInstance.Bounds = this.mFullScreenSizeBackup;
                this.ViewInstance.FormBorderStyle = FormBorderStyle.Sizable;
                this.ViewInstance.TopMost = false;
                this.mFullScreen = false;
                return;
            }

            this.mFullScreenSizeBackup = this.ViewInstance.Bounds;
            Screen screen = Screen.FromHandle(this.ViewInstance.GetHandle());

            this.ViewInstance.FormBorderStyle = FormBorderStyle.None;
            this.ViewInstance.Bounds = screen.Bounds;
            this.ViewInstance.TopMost = true;
            this.ViewInstance.BringToFront();
            Application.DoEvents();
            this.ViewInstance.TopMost = false;
            this.mFullScreen = true;
        }

    }
}
