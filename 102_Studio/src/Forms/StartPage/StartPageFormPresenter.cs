using System;
using System.ComponentModel;
using System.Linq;
using System.Windows.Forms;
using Melrovex.Globalization;
using Studio.Data.Library;
using Studio.Data.Model;
using Studio.Data.Model.Configuration;
using Studio.Dialogs;
using Studio.Forms.Main;
using Studio.Infrastructure;
using Studio.View.Controls;
using Studio.View.Library.Classes;
using Studio.View.Module.Systems;

namespace Studio.Forms.StartPage
{
    using Settings.Properties;

    /// <summary>
    /// Presenter for the StartPage form for Studio S1.
    /// </summary>
    internal class StartPageFormPresenter : FormPresenterBase
    {
        #region Constructors

        /// <summary>
        /// Initializes a new instance of the <see cref="StartPageFormPresenter"/> class.
        /// </summary>
        /// <param name="view">The view.</param>
        internal StartPageFormPresenter(IMainFormView view) :
            base(view)
        {
            // Registers the menu strip under the start-page site key, so items can be added to it
            // through that site.
            ExtenstionSites.RegisterSite(KnownExtensionSites.StartPageMainMenuStrip, view.MenuStrip);
        }

        #endregion

        #region Public Methods

        /// <summary>
        /// Called when [lock studio].
        /// </summary>
        /// <param name="sender">The sender.</param>
        /// <param name="e">The <see cref="EventArgs"/> instance containing the event data.</param>
        public override void OnLockStudio(object sender, EventArgs e)
        {
            // Locking is forwarded only while the start page is the active form. Otherwise the
            // call is a no-op here.
            if (ApplicationController.IsStartPageActive)
                base.OnLockStudio(sender, e);
        }

        /// <summary>
        /// Called when [lock studio simple].
        /// </summary>
        /// <param name="sender">The sender.</param>
        /// <param name="e">The <see cref="EventArgs"/> instance containing the event data.</param>
        public override void OnLockStudioSimple(object sender, EventArgs e)
        {
            // Same start-page guard as the full lock.
            if (ApplicationController.IsStartPageActive)
                base.OnLockStudioSimple(sender, e);
        }

        /// <summary>
        /// Called when [dialog about show].
        /// </summary>
        /// <param name="sender">The sender.</param>
        /// <param name="e">The <see cref="EventArgs"/> instance containing the event data.</param>
        [CommandHandler("DialogAboutShowStartPage")]
        public void OnDialogAboutShow(object sender, EventArgs e)
        {
            try
            {
                // The glass overlay is locked before the modal dialog opens. The finally block
                // unlocks it even if creating or showing the dialog throws.
                GlassForm.Instance.Lock(ViewInstance);

                using (About2Dialog dlg = new About2Dialog())
                {
                    dlg.ShowDialog(ViewInstance);
                }
            }
            finally
            {
                // Runs whether or not the dialog closed normally, so the overlay is never left
                // locked.
                GlassForm.Instance.Unlock();
            }
        }

        /// <summary>
        /// Called when [dialog getting started show].
        /// </summary>
        /// <param name="sender">The sender.</param>
        /// <param name="e">The <see cref="EventArgs"/> instance containing the event data.</param>
        [CommandHandler("DialogGettingStartedShow")]
        public void OnDialogGettingStartedShow(object sender, EventArgs e)
        {
            try
            {
                // Same lock and unlock pairing as the About dialog.
                GlassForm.Instance.Lock(ViewInstance);

                using (GettingStartedDialog dlg = new GettingStartedDialog())
                {
                    // Centers the dialog over the start page, which is passed as owner below.
                    dlg.StartPosition = FormStartPosition.CenterParent;
                    dlg.ShowDialog(ViewInstance);
                }
            }
            finally
            {
                GlassForm.Instance.Unlock();
            }
        }

        /// <summary>
        /// Called when Cliked on the <see cref="StartPageForm"/> Close Studio button.
        /// </summary>
        /// <param name="sender">The sender.</param>
        /// <param name="e">The <see cref="EventArgs"/> instance containing the event data.</param>
        [CommandHandler("ExitStartPage")]
        public void OnExit(object sender, EventArgs e)
        {
            // The null literal binds to the CancelEventArgs overload because it is the more
            // specific type, so this does not call itself. With null, the cancel result is not
            // reported back.
            OnExit(sender, null);
        }

        /// <summary>
        /// Called to show the Studio Help when clicking on File -> Help menu option.
        /// </summary>
        /// <param name="sender">The sender.</param>
        /// <param name="e">The <see cref="EventArgs"/> instance containing the event data.</param>
        [CommandHandler("DocumentHelpShow")]
        public void OnStudioHelpShow(object sender, EventArgs e)
        {
            // Builds StartupPath\Globalization\Help\<culture>\<index file>. For example, with
            // culture "en" and index "index.htm" this gives
            // "<startup>\Globalization\Help\en\index.htm". No arguments are passed.
            ToolsManager.StartProcess(string.Format("{0}\\Globalization\\Help\\{1}\\{2}", Application.StartupPath, 
                LanguageResources.GetString("culture"), Settings.Default.S1StudioWebHelpIndexFile), string.Empty);
        }

        /// <summary>
        /// Called when [exit].
        /// </summary>
        /// <param name="sender">The sender.</param>
        /// <param name="e">The <see cref="CancelEventArgs"/> instance containing the event data.</param>
        public void OnExit(object sender, CancelEventArgs e)
        {
            // Exit acts only while the start page is active. Otherwise the request is ignored and
            // e stays unchanged.
            if (ApplicationController.IsStartPageActive)
            {
                MainForm.Instance.Close();

                // The cancel flag is copied only when a caller supplies event args. A closing
                // handler can then cancel its own close when the main form refused to close.
                if (e != null)
                    e.Cancel = MainForm.Instance.CancelStatusMainFormClosing;
            }
        }

        /// <summary>
        /// Called when the user clicks on StartPage quick connect link.
        /// </summary>
        internal void OnQuickConnectClick()
        {
            try
            {
                // If the command lookup or its execution throws, the exception is swallowed and
                // the click has no visible effect. The same applies to the other link handlers
                // below.
                var command = CommandManager.GetCommand("ShowCreateOpenStorageQuickConnectDialog");
                command.Execute();
            }
            catch (Exception) { }
        }

        internal void OnScanNetworkClick()
        {
            try
            {
                var command = CommandManager.GetCommand("ShowCreateOpenStorageScanNetworkDialog");
                command.Execute();
            }
            catch (Exception) { }
        }

        /// <summary>
        /// Called when the user clicks on StartPage Main page link.
        /// </summary>
        internal void OnMainPageClick()
        {
            ApplicationController.SwapMainForm();
        }

        #region Safe Repository

        internal void OnSRLoginClick()
        {
            try
            {
                Studio.Infrastructure.Command command = CommandManager.GetCommand("SafeRepositoryLogin");
                command.Execute();
            }
            catch (Exception) { }
        }

        #endregion

        #region System

        /// <summary>
        /// Called when the user clicks on StartPage New System link.
        /// </summary>
        internal void OnNewSystemClick()
        {
            try
            {
                Studio.Infrastructure.Command command = CommandManager.GetCommand("NodeNewStorage");
                command.Execute();
            }
            catch (Exception) { }
        }

        /// <summary>
        /// Called when the user clicks on StartPage Browse System link.
        /// </summary>
        internal void OnBrowseSystemClick()
        {
            try
            {
                Studio.Infrastructure.Command command = CommandManager.GetCommand("NodeAttachStorage");
                command.Execute();
            }
            catch (Exception) { }
        }

        /// <summary>
        /// Tells the Systems ViewModule to open the given system.
        /// </summary>
        /// <param name="path">The system's path</param>
        internal void OnOpenSystem(string path)
        {
            try
            {
                // The form is swapped before the module is asked to open the path. Any exception
                // from the swap, lookup or open is swallowed, so a failed open leaves no message.
                ApplicationController.SwapMainForm();

                // The Systems module is looked up by its full type-name key. If it is not
                // registered or is not a ViewModule, nothing is opened.
                if (ViewModulesCollection.Instance.Contains("Studio.View.Module.Systems.ViewModule"))
                {
                    ViewModule systemsModule = ViewModulesCollection.Instance["Studio.View.Module.Systems.ViewModule"] as ViewModule;

                    if (systemsModule != null)
                        systemsModule.OpenSystem(path);
                }
            }
            catch (Exception) { }
        }

        /// <summary>
        /// Tells the Systems ViewModule to delete the given file and then refresh the list.
        /// </summary>
        /// <param name="path">The system's path</param>
        internal void OnDeleteSystem(string path)
        {
            try
            {
                // When the system to delete is the one currently loaded, the main form is swapped
                // before deleting. The path comparison ignores case, so "C:\Sys\A.s1" matches
                // "c:\sys\a.s1".
                if (path.Equals(GetLoadedSystemPath(), StringComparison.InvariantCultureIgnoreCase))
                    ApplicationController.SwapMainForm();

                // Same lookup as for opening. Deletion is skipped when the Systems module is
                // absent.
                if (ViewModulesCollection.Instance.Contains("Studio.View.Module.Systems.ViewModule"))
                {
                    ViewModule systemsModule = ViewModulesCollection.Instance["Studio.View.Module.Systems.ViewModule"] as ViewModule;

                    if (systemsModule != null)
                        systemsModule.DeleteSystem(path);
                }
            }
            catch (Exception) { }
        }

        /// <summary>
        /// Gets the loaded system.
        /// </summary>
        /// <returns></returns>
        internal string GetLoadedSystemPath()
        {
            // Stays empty when no facade exists, the container is empty, the element is not a
            // DataStorage, there is no StorageProxy, or any step throws. Callers therefore get an
            // empty string and never null.
            string path = string.Empty;

            try
            {
                // Only the first element of the main container is treated as the loaded system.
                // Any other elements are not consulted.
                if (DataFacade != null && DataFacade.MainContainer.Container.Elements.Count > 0)
                {
                    DataStorage storage = DataFacade.MainContainer.Container.Elements[0] as DataStorage;

                    if (storage != null)
                    {
                        StorageProxy storageProxy = DataFacade.Proxies[storage] as StorageProxy;

                        if (storageProxy != null)
                            path = storageProxy.TypedData.Path;
                    }
                }
            }
            catch (Exception) { }

            return path;
        }

        #endregion System

        #region Font settings

        internal void SetFontNameAndFontSizeForControls(string fontName, float fontSize, params Control[] controls)
        {
            // Delegates to the shared controller. The ToolStripItem overload below exists because
            // menu items are not Controls.
            ApplicationController.SetFontNameAndFontSizeForControls(fontName, fontSize, controls);
        }

        internal void SetFontNameAndFontSizeForControls(string fontName, float fontSize, params ToolStripItem[] controls)
        {
            ApplicationController.SetFontNameAndFontSizeForControls(fontName, fontSize, controls);
        }

        #endregion

        #endregion
    }
}
