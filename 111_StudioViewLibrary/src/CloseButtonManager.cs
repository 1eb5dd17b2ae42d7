using System;
using System.Windows.Forms;

namespace Studio.View.Library
{
    /// <summary>
    /// Switches the close box (and Alt+F4) of a form on and off: while Enable is false the
    /// window's close command is swallowed; the form's own Close calls still work.
    /// </summary>
    public class CloseButtonManager : NativeWindow
    {
        private const int WM_SYSCOMMAND = 0x0112;
        private const int SC_CLOSE = 0xF060;

        private readonly Form mForm;

        public CloseButtonManager(Form form)
        {
            mForm = form;
            Enable = true;
            if (form.IsHandleCreated)
                AssignHandle(form.Handle);
            form.HandleCreated += (sender, e) => AssignHandle(mForm.Handle);
            form.HandleDestroyed += (sender, e) => ReleaseHandle();
        }

        public bool Enable { get; set; }

        protected override void WndProc(ref Message m)
        {
            if (!Enable && m.Msg == WM_SYSCOMMAND && (m.WParam.ToInt32() & 0xFFF0) == SC_CLOSE)
                return;
            base.WndProc(ref m);
        }
    }
}
