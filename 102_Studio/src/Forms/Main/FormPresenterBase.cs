/*
 * Base presenter for the main window. It sets the window title when built, handles the lock and
 * unlock commands by covering the view with the shared glass overlay and disabling its docking
 * panel, and asks for confirmation before the application closes. The lock and unlock helpers move
 * themselves onto the UI thread. Locking passes the current status message to the overlay.
 */
using Melrovex;
using Melrovex.Common;
using Melrovex.Globalization;
using Melrovex.Win32.Interop;
using Studio.Infrastructure;
using Studio.MsgBox;
using Studio.View.Controls;
using Studio.View.Library;
using System;
using System.ComponentModel;
using System.Globalization;
using System.Windows.Forms;

namespace Studio.Forms.Main
{
    internal abstract class FormPresenterBase : GenericPresenter<IMainFormView>
    {
        public bool IsClosing { get; set; }

        internal FormPresenterBase(IMainFormView view)
            : base(view)
        {
            SetupMainWindowTitle();
        }

        private void SetupMainWindowTitle()
        {
            // Formats with the invariant culture, giving "name Vversion"; Trim strips any
            // surrounding whitespace.
            base.ViewInstance.Text =
                string.Format(CultureInfo.InvariantCulture, "{0} V{1}", Studio.Properties.Resources.ApplicationName, VersionInfo.AssemblyVersionShortWithStage).Trim();
        }

        [CommandHandler("UnlockStudio")]
        public void OnUnlockStudio(object sender, EventArgs e)
        {
            GlassUnlockStudio();
            // Once the overlay is gone, focus goes back to the active form.
            ApplicationController.GetActiveForm().Focus();
        }

        [CommandHandler("LockStudioSimple")]
        public virtual void OnLockStudioSimple(object sender, EventArgs e)
        {
            GlassLockStudio();
        }

        [CommandHandler("LockStudio")]
        public virtual void OnLockStudio(object sender, EventArgs e)
        {
            // The message must be set before locking, because GlassLockStudio hands the current
            // status message to the overlay.
            base.ApplicationController.StatusMessage = LanguageResources.GetString("MiCOMS1StudioIsLocked");
            GlassLockStudio();
        }

        private void GlassUnlockStudio()
        {
            // Called from a worker thread, the method re-runs itself through Invoke on the UI
            // thread, then returns so the body runs only once.
            if (base.ViewInstance.InvokeRequired)
            {
                base.ViewInstance.Invoke(new MethodInvoker(GlassUnlockStudio));
                return;
            }
            try
            {
                base.ApplicationController.StatusMessage = string.Empty;
                // AllowHide is raised only around the Unlock call and lowered again afterwards.
                GlassForm.Instance.AllowHide = true;
                GlassForm.Instance.Unlock();
                GlassForm.Instance.AllowHide = false;
                // Pending window messages are processed before the window is brought to the front.
                System.Windows.Forms.Application.DoEvents();

                if (base.ViewInstance != null)
                {
                    //  WinAPI method to bring a window to front
                    User32.SetForegroundWindow(base.ViewInstance.GetHandle());
                }
            }
            catch (Exception)
            {

            }
            finally
            {
                // Runs even when the overlay calls throw, whose exceptions are swallowed, so the
                // interface is always re-enabled.
                if (base.ViewInstance != null)
                {
                    base.ViewInstance.LockInterface = false;
                    base.ViewInstance.DockingPanel.Enabled = true;
                }
            }
        }

        private void GlassLockStudio()
        {
            if (base.ViewInstance.InvokeRequired)
            {
                base.ViewInstance.Invoke(new MethodInvoker(GlassLockStudio));
                return;
            }
            // The view is disabled before the overlay is shown over it.
            base.ViewInstance.LockInterface = true;
            base.ViewInstance.DockingPanel.Enabled = false;
            GlassForm.Instance.Lock(base.ViewInstance, base.ApplicationController.StatusMessage);
        }

        protected void AskUser(CancelEventArgs e)
        {
            // No prompt is shown when the setting is off or another handler has already cancelled
            // the close.
            if (!Studio.Settings.Properties.Settings.Default.PromptBeforeClosingApp || e.Cancel)
            {
                return;
            }
            try
            {
                // The overlay covers the active form while the dialog is open; the finally block
                // removes it even if the dialog throws.
                GlassForm.Instance.Lock(ServicesManager.Get<IApplicationController>().GetActiveForm());

                bool noShowAgain;
                string message = LanguageResources.GetString("AreYouSureYouWantToCloseMiCOMS1Studio");
                string title = LanguageResources.GetString("Question");
                string changeOption = string.Format("{0}\n({1})", LanguageResources.GetString("InTheFutureCloseWithoutPrompting"), LanguageResources.GetString("ToTurnThePromptBackOnGoToOptions"));

                if (StudioMessageBox.Show(ServicesManager.Get<IApplicationController>().GetActiveForm(), message, title,
                                          MessageBoxButtons.OKCancel, MessageBoxIcon.Warning, changeOption, false, out noShowAgain) ==
                    DialogResult.OK)
                {
                    // OK with the checkbox ticked turns future prompts off. Any other result sets
                    // e.Cancel, which keeps the application open.
                    Studio.Settings.Properties.Settings.Default.PromptBeforeClosingApp = !noShowAgain;
                }
                else
                {
                    e.Cancel = true;
                }
            }
            finally
            {
                GlassForm.Instance.Unlock();
            }
        }
    }
}
