using System.ComponentModel;
using System.Windows.Forms;

namespace Melrovex.Controls
{
    /// <summary>
    /// The text box the program's own text controls derive from (e.g. the prompt text box).
    /// </summary>
    public class ExtTextBox : TextBox
    {
        private const int WM_PASTE = 0x0302;

        /// <summary>
        /// Occurs before text is pasted into the box; setting Cancel stops the paste.
        /// </summary>
        public event CancelEventHandler Pasting;

        protected override void WndProc(ref Message m)
        {
            if (m.Msg == WM_PASTE && Pasting != null)
            {
                CancelEventArgs e = new CancelEventArgs();
                Pasting(this, e);
                if (e.Cancel)
                {
                    return;
                }
            }
            base.WndProc(ref m);
        }
    }
}
