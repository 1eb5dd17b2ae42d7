using System.Drawing;
using System.Windows.Forms;

namespace Framework.MsgBox
{
    /// <summary>
    /// The bottom bar of the message box that holds the buttons; a line separates it from the text.
    /// </summary>
    internal class ButtonsPanel : Panel
    {
        protected override void OnPaint(PaintEventArgs e)
        {
            base.OnPaint(e);
            e.Graphics.DrawLine(SystemPens.ControlDark, 0, 0, Width, 0);
        }
    }
}
