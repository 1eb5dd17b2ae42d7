using System;
using System.Windows.Forms;
using Melrovex.TLV.Tree;
using Studio.Infrastructure;

namespace Studio.View.Module.General.TLV.Controls
{
    public class TLVControl:TreeListView
    {

        const int WM_CHAR = 0x0102;
        //Copy-paste-cut virtual key code
        private const int VK_CTRL_C = 0x3;
        private const int VK_CTRL_V = 0x16;
        private const int VK_CTRL_X = 0x18;
        #region Keyboard
        /// <summary>
        /// Performs the key action when ctrl+C is pressed
        /// </summary>
        protected void OnCtrlC()
        {
            CommandManager.GetCommand("CopyElement").Execute();
        }

        /// <summary>
        /// Performs the key action when ctrl+V is pressed
        /// </summary>
        protected void OnCtrlV()
        {
            CommandManager.GetCommand("PasteElement").Execute();
        }

        /// <summary>
        /// Performs the key action when ctrl+X is pressed
        /// </summary>
        protected void OnCtrlX()
        {
           CommandManager.GetCommand("CutElement").Execute();
        }


        protected override void WndProc(ref Message m)
        {
            switch (m.Msg)
            {
                // WM_CHAR carries the typed character in WParam. Ctrl with C, V or X arrives as
                // the control characters 0x03, 0x16 and 0x18.
                case TLVControl.WM_CHAR:
                    {
                        //Detect Ctrl+ C virtual key code
                        if (m.WParam == (IntPtr)VK_CTRL_C)
                        {
                            this.OnCtrlC();
                            // Returning without base.WndProc keeps the character away from the
                            // tree's own handling.
                            return;
                        }
                        //Detect Ctrl+ V virtual key code
                        else if (m.WParam == (IntPtr)VK_CTRL_V)
                        {
                            this.OnCtrlV();
                            return;
                        }
                        //Detect Ctrl+ X virtual key code
                        else if (m.WParam == (IntPtr)VK_CTRL_X)
                        {
                            this.OnCtrlX();
                            return;
                        }
                        // Every other character goes on to the normal tree handling.
                        break;
                    }
            }
            base.WndProc(ref m);
        }
        #endregion
    }
}
