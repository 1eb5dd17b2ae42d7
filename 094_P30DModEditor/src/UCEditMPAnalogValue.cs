/*
 * Lets the user edit one analog parameter value and choose it as the new default. The caller
 * passes in the GUI model, a close callback, a change tracker and a dirty-mark callback. On load,
 * the spinner's decimal places, step and range come from the model, and the start value is parsed
 * from the parameter's user-defined default. "New default" copies the spinner value into the
 * read-only active-value box, or copies the model's blocked text when blocking is checked. Every
 * change to that box goes to the tracker and raises the dirty mark.
 */
using System;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using P30DModEditor.Utils;

namespace P30DModEditor
{
    public partial class UCEditMPAnalogValue : UserControl
    {
        /// <summary>
        /// Called with the spinner value and a validity flag when the edit is confirmed or
        /// cancelled.
        /// </summary>
        public delegate void TDLGTCloseUserControl(decimal _decNewValue, bool _bValid);
        TDLGTCloseUserControl DlgtCloseUserControl;
        const bool          bNotValid = false;
        const bool          bValid = true;
        private CAssumeReminder m_AssumeReminder = null;
        public delegate void MarkChangedDelegate(bool _mark);
        MarkChangedDelegate MarkChanged = null;
        private CDModGUI m_DModGUI = null;


        /// <summary>
        /// Leaves the model, callbacks and tracker null, which is why the TextChanged handler
        /// null-checks them.
        /// </summary>
        public UCEditMPAnalogValue()
        {
            InitializeComponent();
        }
        public UCEditMPAnalogValue(CDModGUI _DModGUI,
                                   TDLGTCloseUserControl _DlgtCloseUserControl,
                             CAssumeReminder _AssumeReminder,
                             MarkChangedDelegate _MarkChanged,
                             string _FontName)
        {
            InitializeComponent();
            m_DModGUI = _DModGUI;
            DlgtCloseUserControl = _DlgtCloseUserControl;
            m_AssumeReminder = _AssumeReminder;
            MarkChanged = _MarkChanged;

            // A null or empty font name falls back to the fixed name below.
            if (String.IsNullOrEmpty(_FontName))
                _FontName = "Protura Mono";

            // All five unit boxes take Unit1's designer font size, so they keep matching sizes
            // under the new face.
            tbEdtVal_Unit1.Font         = new Font(_FontName, tbEdtVal_Unit1.Font.Size);
            tbEdtVal_Unit2.Font         = new Font(_FontName, tbEdtVal_Unit1.Font.Size);
            tbEdtVal_Unit3.Font         = new Font(_FontName, tbEdtVal_Unit1.Font.Size);
            tbEdtVal_Unit4.Font         = new Font(_FontName, tbEdtVal_Unit1.Font.Size);
            tbEdtVal_Unit5.Font         = new Font(_FontName, tbEdtVal_Unit1.Font.Size);
        }

        public string getDefaultValue()
        {
            return tbEdtVal_ActiveValue.Text;
        }
        /// <summary>
        /// Setting the text raises TextChanged, so the tracker state and dirty mark update as well.
        /// </summary>
        public void setDefaultValue(string strText)
        {
            tbEdtVal_ActiveValue.Text = strText;
        }
        private void btnEdtVal_OK_Click(object sender, EventArgs e)
        {
            DlgtCloseUserControl(numEdtVal_NewValue.Value, bValid);
        }

        private void btn_EdtVal_Cancel_Click(object sender, EventArgs e)
        {
            DlgtCloseUserControl(numEdtVal_NewValue.Value, bNotValid);
        }


        /// <summary>
        /// Increment has to be set before Maximum and Minimum because both are scaled by it. For
        /// example, a model maximum of 100 with an increment of 0.5 gives a spinner Maximum of 50.
        /// </summary>
        private void UCEditMPAnalogValue_Load(object sender, EventArgs e)
        {
            CDModGUI.SMPItemsOnChange item = m_DModGUI.getCurrentMPItem();

            numEdtVal_NewValue.DecimalPlaces = m_DModGUI.getMPDecimalPlaces();
            numEdtVal_NewValue.Increment     = m_DModGUI.getMPIncrementVal();
            numEdtVal_NewValue.Maximum       = m_DModGUI.getMPMaximumVal() * numEdtVal_NewValue.Increment;
            numEdtVal_NewValue.Minimum       = m_DModGUI.getMPMinimumVal() * numEdtVal_NewValue.Increment;

            // A user-defined default containing "block" in any letter case cannot be parsed, so
            // the spinner rests at Minimum.
            if (item.strDefaultValueUsrDef.ToLower().Contains("block"))
            {
                numEdtVal_NewValue.Value = numEdtVal_NewValue.Minimum;
            }
            else
            {
                try
                {
                    // Throws on non-numeric text, and the spinner also throws on values outside
                    // Minimum and Maximum; the catch falls back to Minimum in either case.
                    numEdtVal_NewValue.Value = Convert.ToDecimal(item.strDefaultValueUsrDef);
                }
                catch
                {
                    decimal decMinVal = m_DModGUI.getMPMinimumVal() * numEdtVal_NewValue.Increment;
                    numEdtVal_NewValue.Value = numEdtVal_NewValue.Minimum;
                }
            }
            tbEdtVal_ActiveValue.Text    = item.strDefaultValueRef.TrimEnd();
            tbEdtVal_Minimum.Text        = numEdtVal_NewValue.Minimum.ToString();
            tbEdtVal_Maximum.Text        = numEdtVal_NewValue.Maximum.ToString();
            tbEdtVal_Increment.Text      = numEdtVal_NewValue.Increment.ToString();
            tbEdtVal_Unit1.Text          = m_DModGUI.getMPUnit();
            tbEdtVal_Unit2.Text = tbEdtVal_Unit1.Text;
            tbEdtVal_Unit3.Text = tbEdtVal_Unit1.Text;
            tbEdtVal_Unit4.Text = tbEdtVal_Unit1.Text;
            tbEdtVal_Unit5.Text = tbEdtVal_Unit1.Text;
            //========================================
            // blocked-able parameter
            //========================================
            cbBlocked.Enabled = m_DModGUI.isAllowedMPBlocked();
            cbBlocked.CheckState = CheckState.Unchecked;
            // Checking the box here raises CheckStateChanged, which replaces the active-value text
            // with the model's blocked text.
            if (m_DModGUI.isValueBlocked())
            {
                numEdtVal_NewValue.Enabled = false;
                cbBlocked.CheckState = CheckState.Checked;
            }
            else
            {
                numEdtVal_NewValue.Enabled = true;
                cbBlocked.CheckState = CheckState.Unchecked;
            }

            // Read-only wins over the blocked state, and the spinner is re-enabled only when the
            // value is neither read-only nor blocked.
            if (CheckState.Checked == m_DModGUI.getMPReadOnly())
            {
                numEdtVal_NewValue.Enabled = false;
                btnEdtVal_NewDefault.Enabled = false;
            }
            else
            {
                if (!m_DModGUI.isValueBlocked())
                    numEdtVal_NewValue.Enabled = true;
                btnEdtVal_NewDefault.Enabled = true;
            }
            // Runs last, so the tracker's baseline is the active-value text as it stands after all
            // the load-time updates above.
            registerReminder();
        }
        public void registerReminder()
        {
            m_AssumeReminder.registerMember("tbEdtVal_ActiveValue", tbEdtVal_ActiveValue.Text);
        }

        private void btnEdtVal_NewDefault_Click(object sender, EventArgs e)
        {
            string strBlck = "";
            // The blocked text is used only when blocking is allowed for this parameter and the
            // box is checked; otherwise the spinner value is copied.
            if (m_DModGUI.isAllowedMPBlocked() && CheckState.Checked == cbBlocked.CheckState)
            {
                strBlck = m_DModGUI.getMMIText(1);
            }
            else
            {
                strBlck = numEdtVal_NewValue.Value.ToString();
            }
            tbEdtVal_ActiveValue.Text = strBlck.TrimEnd();
        }

        /// <summary>
        /// Unchecking re-enables the spinner and shows its value; checking disables it and shows
        /// the model's blocked text.
        /// </summary>
        private void cbBlocked_CheckStateChanged(object sender, EventArgs e)
        {
            string strBlck = "";
            switch(cbBlocked.CheckState)
            {
                case CheckState.Unchecked:
                    numEdtVal_NewValue.Enabled = true;
                    strBlck = numEdtVal_NewValue.Value.ToString();
                    tbEdtVal_ActiveValue.Text = strBlck.TrimEnd();
                    break;
                case CheckState.Checked:
                    numEdtVal_NewValue.Enabled = false;
                    strBlck = m_DModGUI.getMMIText(1);
                    tbEdtVal_ActiveValue.Text = strBlck.TrimEnd();
                    break;
            }
        }

        private void tbEdtVal_ActiveValue_TextChanged(object sender, EventArgs e)
        {
            if (m_AssumeReminder != null)
                m_AssumeReminder.setState("tbEdtVal_ActiveValue", tbEdtVal_ActiveValue.Text);
            if (MarkChanged != null)
                MarkChanged(true);
        }
    }
}
