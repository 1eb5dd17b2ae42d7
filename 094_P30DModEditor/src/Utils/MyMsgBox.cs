using System.Windows.Forms;

namespace P30DModEditor.Utils
{
    /// <summary>
    /// message box shown in front of the given parent form
    /// </summary>
    public class MyMsgBox
    {
        private readonly Form m_frmParent;

        public MyMsgBox(Form _frmParent)
        {
            m_frmParent = _frmParent;
        }

        public DialogResult Show(string _strText, string _strCaption, MessageBoxIcon _icon)
        {
            return Show(_strText, _strCaption, _icon, MessageBoxButtons.OK);
        }

        public DialogResult Show(string _strText, string _strCaption, MessageBoxIcon _icon, MessageBoxButtons _buttons)
        {
            if (m_frmParent == null)
            {
                return MessageBox.Show(_strText, _strCaption, _buttons, _icon);
            }
            return MessageBox.Show(m_frmParent, _strText, _strCaption, _buttons, _icon);
        }
    }
}
