using System.Windows.Forms;

namespace MelbeZo.Globals
{
    /// <summary>
    /// The program's message box: the caption and buttons come from the message type and button
    /// set, in the current UI language.
    /// </summary>
    public static class MsgBox
    {
        public static DialogResult Show(string strMsg, MsgType eType, MsgBoxButtons eButtons)
        {
            MessageBoxIcon icon = MessageBoxIcon.None;
            string strCaption = MSG.Get("AF_lblProductName");
            switch (eType)
            {
                case MsgType.Error:
                    icon = MessageBoxIcon.Error;
                    strCaption = MSG.Get("MSG_BOX_ERROR");
                    break;
                case MsgType.Warning:
                    icon = MessageBoxIcon.Warning;
                    strCaption = MSG.Get("MSG_BOX_WARNING");
                    break;
                case MsgType.Information:
                    icon = MessageBoxIcon.Information;
                    strCaption = MSG.Get("MSG_BOX_INFORMATION");
                    break;
            }
            MessageBoxButtons buttons = MessageBoxButtons.OK;
            if (eButtons == MsgBoxButtons.OkCancel)
            {
                buttons = MessageBoxButtons.OKCancel;
            }
            else if (eButtons == MsgBoxButtons.YesNoCancel)
            {
                buttons = MessageBoxButtons.YesNoCancel;
            }
            return MessageBox.Show(strMsg, strCaption, buttons, icon);
        }
    }
}
