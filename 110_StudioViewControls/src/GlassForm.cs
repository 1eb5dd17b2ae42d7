using System;
using System.Drawing;
using System.Windows.Forms;

namespace Studio.View.Controls
{
    /// <summary>
    /// The modal lock overlay: a borderless, half transparent window laid over the owner's client
    /// area (with an optional message) while the application is busy or a dialog is open. Locks
    /// nest: each Lock is matched by an Unlock, and the overlay goes away with the last one, or at
    /// once when AllowHide is set. It can be closed only while AllowClose is set.
    /// </summary>
    public class GlassForm : Form
    {
        private static GlassForm mInstance;
        private readonly Label mMessageLabel = new Label();
        private int mLockCount;

        public static GlassForm Instance
        {
            get
            {
                if (mInstance == null || mInstance.IsDisposed)
                    mInstance = new GlassForm();
                return mInstance;
            }
        }

        private GlassForm()
        {
            FormBorderStyle = FormBorderStyle.None;
            ShowInTaskbar = false;
            StartPosition = FormStartPosition.Manual;
            BackColor = Color.Black;
            Opacity = 0.3;
            mMessageLabel.Dock = DockStyle.Fill;
            mMessageLabel.TextAlign = ContentAlignment.MiddleCenter;
            mMessageLabel.ForeColor = Color.White;
            mMessageLabel.Font = new Font("Tahoma", 12F, FontStyle.Bold);
            Controls.Add(mMessageLabel);
        }

        /// <summary>Lets Unlock take the overlay away even while other locks are still held.</summary>
        public bool AllowHide { get; set; }

        /// <summary>Lets the overlay window be closed (at application end).</summary>
        public bool AllowClose { get; set; }

        public void Lock(IWin32Window owner)
        {
            Lock(owner, string.Empty);
        }

        public void Lock(IWin32Window owner, string message)
        {
            mLockCount++;
            mMessageLabel.Text = message;
            Control ownerControl = owner as Control ?? (owner != null ? Control.FromHandle(owner.Handle) : null);
            Form ownerForm = ownerControl != null ? ownerControl.FindForm() : null;
            if (ownerForm != null && ownerForm != this)
            {
                Bounds = ownerForm.RectangleToScreen(ownerForm.ClientRectangle);
                if (!Visible && Owner != ownerForm)
                    Owner = ownerForm;
            }
            if (!Visible)
                Show();
        }

        public void Unlock()
        {
            if (mLockCount > 0)
                mLockCount--;
            if (mLockCount == 0 || AllowHide)
            {
                mLockCount = 0;
                Hide();
            }
        }

        protected override void OnFormClosing(FormClosingEventArgs e)
        {
            if (!AllowClose)
            {
                e.Cancel = true;
                return;
            }
            base.OnFormClosing(e);
        }
    }
}
