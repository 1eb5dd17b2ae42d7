using System;
using System.Drawing;
using System.Windows.Forms;

namespace P30DModEditor
{
    /// <summary>
    /// asks for a parameter to search: by address (xxx.yyy) or by a fragment of the reference or
    /// regional description. OK starts a new search, Retry ("Continue") goes on from the last hit.
    /// </summary>
    public class FORM_DlgSearchMPA : Form
    {
        public enum TenSearchType
        {
            _enUndefined,
            _enMPAddress,
            _enMPRefDescription,
            _enMPRegDescription
        }

        private readonly RadioButton rbAddress = new RadioButton();
        private readonly RadioButton rbRefDescription = new RadioButton();
        private readonly RadioButton rbRegDescription = new RadioButton();
        private readonly TextBox tbAddress = new TextBox();
        private readonly TextBox tbRefDescription = new TextBox();
        private readonly TextBox tbRegDescription = new TextBox();
        private readonly Label lblTarget = new Label();
        private readonly Button btnSearch = new Button();
        private readonly Button btnContinue = new Button();
        private readonly Button btnCancel = new Button();
        private int m_iMPx = -1;
        private int m_iMPy = -1;

        public FORM_DlgSearchMPA()
        {
            Text = "Search parameter";
            FormBorderStyle = FormBorderStyle.FixedDialog;
            MaximizeBox = false;
            MinimizeBox = false;
            ClientSize = new Size(420, 168);
            lblTarget.SetBounds(12, 8, 396, 20);
            rbAddress.Text = P30DMEdt.ResourceManager.GetString("STR_SearchAddress");
            rbAddress.SetBounds(12, 32, 180, 24);
            tbAddress.SetBounds(200, 32, 208, 24);
            rbRefDescription.Text = P30DMEdt.ResourceManager.GetString("STR_SearchRefDescription");
            rbRefDescription.SetBounds(12, 62, 180, 24);
            tbRefDescription.SetBounds(200, 62, 208, 24);
            rbRegDescription.Text = P30DMEdt.ResourceManager.GetString("STR_SearchRegDescription");
            rbRegDescription.SetBounds(12, 92, 180, 24);
            tbRegDescription.SetBounds(200, 92, 208, 24);
            rbRefDescription.Checked = true;
            tbAddress.Enter += (s, e) => rbAddress.Checked = true;
            tbRefDescription.Enter += (s, e) => rbRefDescription.Checked = true;
            tbRegDescription.Enter += (s, e) => rbRegDescription.Checked = true;
            btnSearch.Text = "Search";
            btnSearch.SetBounds(160, 130, 76, 26);
            btnSearch.Click += (s, e) => close(DialogResult.OK);
            btnContinue.Text = "Continue";
            btnContinue.SetBounds(244, 130, 76, 26);
            btnContinue.Click += (s, e) => close(DialogResult.Retry);
            btnCancel.Text = "Cancel";
            btnCancel.SetBounds(328, 130, 80, 26);
            btnCancel.DialogResult = DialogResult.Cancel;
            AcceptButton = btnSearch;
            CancelButton = btnCancel;
            Controls.AddRange(new Control[] { lblTarget, rbAddress, tbAddress, rbRefDescription, tbRefDescription,
                                              rbRegDescription, tbRegDescription, btnSearch, btnContinue, btnCancel });
        }

        /// <summary>
        /// an address that is no "x.y" pair is no search: the dialog stays open
        /// </summary>
        private void close(DialogResult _result)
        {
            if (isSearchType == TenSearchType._enMPAddress && !parseAddress(tbAddress.Text))
            {
                tbAddress.Focus();
                return;
            }
            DialogResult = _result;
        }

        private bool parseAddress(string _strAddress)
        {
            string[] split = (_strAddress ?? "").Trim().Split('.');
            int x, y;
            if (split.Length != 2 || !int.TryParse(split[0], out x) || !int.TryParse(split[1], out y))
            {
                return false;
            }
            m_iMPx = x;
            m_iMPy = y;
            return true;
        }

        /// <summary>
        /// names what is searched (the caller's tab or view)
        /// </summary>
        public void SearchTargetSet(string _strTarget)
        {
            lblTarget.Text = _strTarget;
        }

        public TenSearchType isSearchType
        {
            get
            {
                if (rbAddress.Checked) return TenSearchType._enMPAddress;
                if (rbRefDescription.Checked) return TenSearchType._enMPRefDescription;
                if (rbRegDescription.Checked) return TenSearchType._enMPRegDescription;
                return TenSearchType._enUndefined;
            }
            set
            {
                rbAddress.Checked = (value == TenSearchType._enMPAddress);
                rbRefDescription.Checked = (value == TenSearchType._enMPRefDescription);
                rbRegDescription.Checked = (value == TenSearchType._enMPRegDescription);
            }
        }

        public int iMPx
        {
            get { return m_iMPx; }
            set { m_iMPx = value; showAddress(); }
        }

        public int iMPy
        {
            get { return m_iMPy; }
            set { m_iMPy = value; showAddress(); }
        }

        public string MPAddress
        {
            get { return string.Format("{0:d3}.{1:d3}", m_iMPx, m_iMPy); }
            set { parseAddress(value); tbAddress.Text = value; }
        }

        public string MPRefDescription
        {
            get { return tbRefDescription.Text; }
            set { tbRefDescription.Text = value; }
        }

        public string MPRegDescription
        {
            get { return tbRegDescription.Text; }
            set { tbRegDescription.Text = value; }
        }

        private void showAddress()
        {
            tbAddress.Text = (m_iMPx < 0 || m_iMPy < 0) ? "" : MPAddress;
        }
    }
}
