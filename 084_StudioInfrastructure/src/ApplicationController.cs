/*
 * Coordinates the studio's two top-level windows, a main form and a start page, and the
 * application's close request. Close gives every OnClosing subscriber a chance to cancel and
 * records the outcome in Closing, and Close(force) wraps it so that a forced close reports that it
 * was not cancelled. SwapMainForm hides whichever of the two forms is visible and carries its
 * position, size and window state over to the other form. It then shows that form and runs the
 * UnlockStudio command through CommandManager. The font helpers give each control or menu item
 * they are passed a fresh font.
 */
using System;
using System.ComponentModel;
using System.Windows.Forms;

namespace Studio.Infrastructure
{
    public sealed class ApplicationController : IApplicationController
    {
        #region members
        
        /// <summary>
        /// Set at the start of SwapMainForm and cleared at its end; exposed read-only through
        /// IsWindowBeingSwapped.
        /// </summary>
        private bool mIsWindowBeingSwapped = false;

        #endregion

        public ApplicationController()
        {
            this.IsForceClosing = false;
        }

        public event EventHandler<CancelEventArgs> OnClosing;

        public Form MainForm { get; set; }

        public Form StartPageForm { get; set; }

        /// <summary>
        /// Returns false when no start page is assigned; otherwise it follows the form's Visible
        /// flag, so a hidden start page counts as inactive.
        /// </summary>
        public bool IsStartPageActive { get { return StartPageForm != null && this.StartPageForm.Visible; } }

        public bool Closing { get; private set; }

        /// <summary>
        /// Once Close(true) sets this, it stays true, because the setter is private and only that
        /// method and the constructor write it.
        /// </summary>
        public bool IsForceClosing { get; private set; }

        public string StatusMessage { get; set; }

        /// <summary>
        /// Every subscriber gets the same CancelEventArgs, so any one of them can veto by setting
        /// Cancel. An exception from a subscriber is swallowed and stops the subscribers after it,
        /// leaving Cancel as set so far. With no subscribers the result is false.
        /// </summary>
        private bool BroadcastOnClosingEvent()
        {
            var e = new CancelEventArgs();
            try
            {
                if (this.OnClosing != null)
                    this.OnClosing(this, e);              
            }
            catch (Exception)
            {
            }
            return e.Cancel;
        }

        /// <summary>
        /// The force flag is sticky: after one Close(true), later Close(false) calls behave as
        /// forced too. Subscribers are still notified, but a forced call returns false. Example:
        /// force is true and a subscriber sets Cancel, so Close() returns true and Closing becomes
        /// false, yet this method returns false.
        /// </summary>
        public bool Close(bool force)
        {
            if (!IsForceClosing)            
                IsForceClosing = force;

            var result = this.Close();
            if (IsForceClosing)
                return false;

            return result;
        }
        public bool Close()
        {
            // Returns true when closing was cancelled; Closing is its inverse, so it is true only
            // after a close that no subscriber vetoed.
            var cancel = this.BroadcastOnClosingEvent();
            this.Closing = !cancel;
            return cancel;
        }

        public bool IsWindowBeingSwapped
        {
            get
            {
                return this.mIsWindowBeingSwapped;
            }
        }

        /// <summary>
        /// Example: if MainForm is visible, the start page becomes the active form and MainForm is
        /// hidden. Both forms must be assigned, otherwise nothing is swapped.
        /// </summary>
        public void SwapMainForm()
        {
            this.mIsWindowBeingSwapped = true;
            Form activeForm = null;
            Form inactiveForm = null;

            if (this.MainForm == null ||
                this.StartPageForm == null)
                return;

            if (this.MainForm.Visible)
            {
                activeForm = this.StartPageForm;
                inactiveForm = this.MainForm;
            }
            else
            {
                activeForm = this.MainForm;
                inactiveForm = this.StartPageForm;
            }

            // The old form is hidden first and the plain location and size copy happens before
            // Show; window-state reconciliation follows after Show.
            inactiveForm.Hide();

            ActualizeLocationAndSizeOfActiveFormForNormalWindow(activeForm, inactiveForm);
            
            activeForm.Show();

            ActualizeLocationAndSizeOfActiveFormForMaximizedWindow(activeForm, inactiveForm);

            // GetCommand creates the command if it does not exist yet, and Execute invokes every
            // handler registered for that name in CommandManager.
            var lockCommand = CommandManager.GetCommand("UnlockStudio");
            lockCommand.Execute();
            activeForm.Focus();
            this.mIsWindowBeingSwapped = false;
        }

        /// <summary>
        /// Maximized inactive form and normal active form: the active form is moved to the same
        /// location, given the inactive form's restore size and then maximized, so it maximizes at
        /// that location and restores to the same size. Normal inactive form and maximized active
        /// form: the active form is restored, then given the inactive form's location and restore
        /// size.
        /// </summary>
        private void ActualizeLocationAndSizeOfActiveFormForMaximizedWindow(Form activeForm, Form inactiveForm)
        {
            if (inactiveForm.WindowState == FormWindowState.Maximized)
            {
                if (activeForm.WindowState == FormWindowState.Normal)
                {
                    activeForm.DesktopLocation = inactiveForm.DesktopLocation;
                    activeForm.Width = inactiveForm.RestoreBounds.Width;
                    activeForm.Height = inactiveForm.RestoreBounds.Height;
                    activeForm.WindowState = inactiveForm.WindowState;
                }
                else if (activeForm.WindowState == FormWindowState.Maximized)
                {
                    // When both forms are maximized at the same location nothing is changed.
                    if (inactiveForm.DesktopLocation.Equals(activeForm.DesktopLocation) == false)
                    {
                        /* Maximized exist on every monitor, so we must unmaximize first and actualize DesktopLocation */
                        activeForm.WindowState = FormWindowState.Normal;
                        activeForm.DesktopLocation = inactiveForm.DesktopLocation;
                        activeForm.Width = inactiveForm.RestoreBounds.Width;
                        activeForm.Height = inactiveForm.RestoreBounds.Height;
                        activeForm.WindowState = inactiveForm.WindowState;
                    }
                }
            }
            else if ((inactiveForm.WindowState == FormWindowState.Normal) &&
                (activeForm.WindowState == FormWindowState.Maximized))
            {
                activeForm.WindowState = FormWindowState.Normal;
                activeForm.DesktopLocation = inactiveForm.DesktopLocation;
                activeForm.Width = inactiveForm.RestoreBounds.Width;
                activeForm.Height = inactiveForm.RestoreBounds.Height;
            }
            // A minimized inactive form matches none of the branches above, so for it only this
            // block runs, copying the minimized state and the restore location and size.
            if (inactiveForm.WindowState == FormWindowState.Minimized)
            {
                activeForm.WindowState = inactiveForm.WindowState;
                activeForm.DesktopLocation = inactiveForm.RestoreBounds.Location;
                activeForm.Width = inactiveForm.RestoreBounds.Width;
                activeForm.Height = inactiveForm.RestoreBounds.Height;
            }
        }

        /// <summary>
        /// Copies the current bounds; for a maximized or minimized inactive form these differ from
        /// its restore bounds, which the window-state step applies afterwards.
        /// </summary>
        private void ActualizeLocationAndSizeOfActiveFormForNormalWindow(Form activeForm, Form inactiveForm)
        {
            activeForm.DesktopLocation = inactiveForm.DesktopLocation;
            activeForm.Width = inactiveForm.Width;
            activeForm.Height = inactiveForm.Height;
        }

        /// <summary>
        /// Falls back to MainForm whenever the start page is missing or hidden, so the result is
        /// null if MainForm is unassigned.
        /// </summary>
        public Form GetActiveForm()
        {
            if (!this.IsStartPageActive)
                return this.MainForm;
            return this.StartPageForm;
        }

        /// <summary>
        /// A null array or a null or empty font name makes this a no-op. Null entries are skipped,
        /// and each control receives its own new Font instance.
        /// </summary>
        public void SetFontNameAndFontSizeForControls(string fontName, float fontSize, params Control[] controls)
        {
            if (controls == null || String.IsNullOrEmpty(fontName))
                return;

            foreach (var control in controls)
                if (control != null)
                    control.Font = new System.Drawing.Font(fontName, fontSize);
        }

        /// <summary>
        /// Same rules as the Control overload, applied to menu and tool strip items.
        /// </summary>
        public void SetFontNameAndFontSizeForControls(string fontName, float fontSize, params ToolStripItem[] menuItems)
        {
            if (menuItems == null || String.IsNullOrEmpty(fontName))
                return;
  
            foreach (var item in menuItems)
                if (item != null)                            
                    item.Font = new System.Drawing.Font(fontName, fontSize);                
        }
    }
}
