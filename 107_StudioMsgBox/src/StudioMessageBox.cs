using System.Windows.Forms;

namespace Studio.MsgBox
{
    /// <summary>
    /// Shows the Studio message box in place of System.Windows.Forms.MessageBox; one variant adds
    /// a check box (e.g. "don't show this again") whose final state is handed back.
    /// </summary>
    public static class StudioMessageBox
    {
        public static DialogResult Show(string text)
        {
            return Show(null, text, string.Empty, MessageBoxButtons.OK, MessageBoxIcon.None, MessageBoxDefaultButton.Button1, 0);
        }

        public static DialogResult Show(string text, string caption, MessageBoxButtons buttons)
        {
            return Show(null, text, caption, buttons, MessageBoxIcon.None, MessageBoxDefaultButton.Button1, 0);
        }

        public static DialogResult Show(string text, string caption, MessageBoxButtons buttons, MessageBoxIcon icon)
        {
            return Show(null, text, caption, buttons, icon, MessageBoxDefaultButton.Button1, 0);
        }

        public static DialogResult Show(string text, string caption, MessageBoxButtons buttons, MessageBoxIcon icon, MessageBoxDefaultButton defaultButton)
        {
            return Show(null, text, caption, buttons, icon, defaultButton, 0);
        }

        public static DialogResult Show(string text, string caption, MessageBoxButtons buttons, MessageBoxIcon icon, MessageBoxDefaultButton defaultButton, MessageBoxOptions options)
        {
            return Show(null, text, caption, buttons, icon, defaultButton, options);
        }

        public static DialogResult Show(IWin32Window owner, string text, string caption)
        {
            return Show(owner, text, caption, MessageBoxButtons.OK, MessageBoxIcon.None, MessageBoxDefaultButton.Button1, 0);
        }

        public static DialogResult Show(IWin32Window owner, string text, string caption, MessageBoxButtons buttons, MessageBoxIcon icon)
        {
            return Show(owner, text, caption, buttons, icon, MessageBoxDefaultButton.Button1, 0);
        }

        public static DialogResult Show(IWin32Window owner, string text, string caption, MessageBoxButtons buttons, MessageBoxIcon icon, MessageBoxDefaultButton defaultButton)
        {
            return Show(owner, text, caption, buttons, icon, defaultButton, 0);
        }

        public static DialogResult Show(string text, string caption, MessageBoxButtons buttons, MessageBoxIcon icon, string checkBoxText, bool checkBoxState, out bool checkBoxFinalState)
        {
            return Show(null, text, caption, buttons, icon, checkBoxText, checkBoxState, out checkBoxFinalState);
        }

        public static DialogResult Show(IWin32Window owner, string text, string caption, MessageBoxButtons buttons, MessageBoxIcon icon, string checkBoxText, bool checkBoxState, out bool checkBoxFinalState)
        {
            using (MessageBoxDialog dialog = MessageBoxDialog.Create(owner, text, caption, buttons, icon, MessageBoxDefaultButton.Button1, 0, null, HelpNavigator.Topic, null))
            {
                dialog.AddCheckBoxSupport(checkBoxText);
                dialog.MBCheckBox = checkBoxState;
                DialogResult result = dialog.ShowDialog(owner);
                checkBoxFinalState = dialog.MBCheckBox;
                return result;
            }
        }

        private static DialogResult Show(IWin32Window owner, string text, string caption, MessageBoxButtons buttons, MessageBoxIcon icon, MessageBoxDefaultButton defaultButton, MessageBoxOptions options)
        {
            using (MessageBoxDialog dialog = MessageBoxDialog.Create(owner, text, caption, buttons, icon, defaultButton, options, null, HelpNavigator.Topic, null))
            {
                return dialog.ShowDialog(owner);
            }
        }
    }
}
