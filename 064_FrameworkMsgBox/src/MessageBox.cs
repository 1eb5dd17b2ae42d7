using System.Windows.Forms;
using Framework.MsgBox;

namespace Framework
{
    /// <summary>
    /// Shows the framework's message box in place of System.Windows.Forms.MessageBox.
    /// </summary>
    public static class MessageBox
    {
        public static DialogResult Show(string text, string caption, MessageBoxButtons buttons, MessageBoxIcon icon)
        {
            return Show(null, text, caption, buttons, icon, MessageBoxDefaultButton.Button1);
        }

        public static DialogResult Show(string text, string caption, MessageBoxButtons buttons, MessageBoxIcon icon, MessageBoxDefaultButton defaultButton)
        {
            return Show(null, text, caption, buttons, icon, defaultButton);
        }

        public static DialogResult Show(IWin32Window owner, string text, string caption, MessageBoxButtons buttons, MessageBoxIcon icon)
        {
            return Show(owner, text, caption, buttons, icon, MessageBoxDefaultButton.Button1);
        }

        private static DialogResult Show(IWin32Window owner, string text, string caption, MessageBoxButtons buttons, MessageBoxIcon icon, MessageBoxDefaultButton defaultButton)
        {
            using (MessageBoxDialog dialog = MessageBoxDialog.Create(owner, text, caption, buttons, icon, defaultButton, 0, null, HelpNavigator.Topic, null))
            {
                return dialog.ShowDialog(owner);
            }
        }
    }
}
