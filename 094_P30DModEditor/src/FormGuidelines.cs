using System;
using System.Drawing;
using System.Windows.Forms;

namespace P30DModEditor
{
    /// <summary>
    /// shows the guidelines for changing a data model; only "Accept" hands true to the caller
    /// </summary>
    public class FormGuidelines : Form
    {
        public delegate void SetAcceptedDelegate(bool _bAccepted);

        private readonly SetAcceptedDelegate m_SetAccepted;
        private readonly TextBox tbGuidelines = new TextBox();
        private readonly Button btnAccept = new Button();
        private readonly Button btnDecline = new Button();

        public FormGuidelines(SetAcceptedDelegate _SetAccepted, string _strText, Form _frmParent)
        {
            m_SetAccepted = _SetAccepted;
            Text = "Guidelines";
            StartPosition = FormStartPosition.CenterParent;
            ClientSize = new Size(520, 300);
            tbGuidelines.Multiline = true;
            tbGuidelines.ReadOnly = true;
            tbGuidelines.ScrollBars = ScrollBars.Vertical;
            tbGuidelines.SetBounds(8, 8, 504, 244);
            tbGuidelines.Text = string.IsNullOrEmpty(_strText)
                ? "Changes of a data model change the behaviour of the device. Only change texts, default values "
                  + "and flags that you are allowed to change, and check the data model before you load it into a device."
                : _strText;
            btnAccept.Text = "Accept";
            btnAccept.SetBounds(344, 262, 80, 28);
            btnAccept.Click += (s, e) => { m_SetAccepted(true); DialogResult = DialogResult.OK; };
            btnDecline.Text = "Decline";
            btnDecline.SetBounds(432, 262, 80, 28);
            btnDecline.Click += (s, e) => { m_SetAccepted(false); DialogResult = DialogResult.Cancel; };
            AcceptButton = btnAccept;
            CancelButton = btnDecline;
            Controls.AddRange(new Control[] { tbGuidelines, btnAccept, btnDecline });
        }
    }
}
