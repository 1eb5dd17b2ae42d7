/*
 * Lets the user pick one row of a parameter's value table as the new default, or edit the regional
 * texts when the parameter is not a selection table. The GUI model fills the grid: column 1 holds
 * reference text, column 2 regional text, and column 3 the table index. Load fills the grid, shows
 * the current default's reference and user-defined texts, and selects the matching row. It then
 * registers a baseline with the change tracker. "New default" reads the current row's table index
 * and fetches both texts for it. It marks that row active in the model and stores its index in
 * m_iActiveRowIndex, which getDefaultValue later turns back into a table index.
 */
using System;
using System.ComponentModel;
using System.Data;
using System.Drawing;
using System.Text;
using System.Windows.Forms;
using P30DModEditor.Utils;
using System.Resources;
using System.Reflection;

namespace P30DModEditor
{
    public partial class UCEditMPSelectionTables : UserControl
    {
        public delegate void TDLGTCloseUserControl(decimal _decNewValue, bool _bValid);

        public delegate void MarkChangedDelegate(bool _mark);

        private Form m_frmParent;
        private TDLGTCloseUserControl DlgtCloseUserControl;
        private const bool bNotValid = false;
        private const bool bValid = true;
        private CAssumeReminder m_AssumeReminder = null;
        private MarkChangedDelegate MarkChanged = null;
        private CDModGUI m_DModGUI = null;
        /// <summary>
        /// Stays -1 until setActiveValue or the new-default button sets a row.
        /// </summary>
        private int m_iActiveRowIndex = -1;

        /// <summary>
        /// Localized message strings are looked up in this resource set, in the assembly that holds
        /// FORM_Main.
        /// </summary>
        public System.Resources.ResourceManager LocRM = new System.Resources.ResourceManager
                                                    ("P30DModEditor.P30DMEdt", typeof(FORM_Main).Assembly);


        /// <summary>
        /// Sets only the parent form, which is used as owner for message boxes.
        /// </summary>
        public UCEditMPSelectionTables(Form _frmParent)
        {
            InitializeComponent();
            m_frmParent = _frmParent;
        }
        public UCEditMPSelectionTables(CDModGUI _DModGUI,
                                       TDLGTCloseUserControl _DlgtCloseUserControl,
                                       CAssumeReminder _AssumeReminder,
                                       MarkChangedDelegate _MarkChanged,
                                        Form _frmParent)
        {
            InitializeComponent();
            m_frmParent = _frmParent;
            m_DModGUI = _DModGUI;
            DlgtCloseUserControl = _DlgtCloseUserControl;
            // The model's font name is applied to the grid and both text boxes, keeping each one's
            // designer size.
            string strFontName = m_DModGUI.getProturaFontName();
            dataGridView1.Font = new Font(strFontName, dataGridView1.Font.Size);
            tbEdtVal_ActiveValueRef.Font = new Font(strFontName, tbEdtVal_ActiveValueRef.Font.Size);
            tbEdtVal_ActiveValueReg.Font = new Font(strFontName, tbEdtVal_ActiveValueReg.Font.Size);
            m_AssumeReminder = _AssumeReminder;
            MarkChanged = _MarkChanged;
        }
        public string getDefaultValueText(string strSelector)
        {
            // Upper-casing makes the prefix test case-insensitive: "user" or "U" returns the
            // regional text, and any other selector returns the reference text. An empty selector
            // is a prefix of anything, so it also returns the regional text.
            strSelector = strSelector.ToUpper();

            if ("USERDEFINED".StartsWith(strSelector))
                return tbEdtVal_ActiveValueReg.Text;
            else
                return tbEdtVal_ActiveValueRef.Text;
        }

        public int getDefaultValue()
        {
            int iNewVal = -1;
            // Whatever the model writes to the out parameter for the active row is returned; the
            // -1 is replaced by that call.
            m_DModGUI.EdtSelTab_getValueTabIndex(m_iActiveRowIndex, out iNewVal);

            return iNewVal;
        }
        public void setActiveValue(string strRefText, string strRegText)
        {
            tbEdtVal_ActiveValueRef.Text = strRefText.TrimEnd();
            tbEdtVal_ActiveValueReg.Text = strRegText.TrimEnd();

            int r = 0;
            // Linear search for the first row whose column-1 text equals the trimmed reference
            // text.
            while (r < dataGridView1.RowCount)
            {
                if (dataGridView1[1, r].Value.ToString() == strRefText.TrimEnd())
                    break;
                r += 1;
            }
            // With 3 rows and no match, r ends at 3, so the selection is left untouched and row 0
            // becomes the active index.
            if (r < dataGridView1.RowCount)
            {
                foreach (DataGridViewRow rowS in dataGridView1.Rows)
                    rowS.Selected = false;

                m_iActiveRowIndex = r;
                dataGridView1.Rows[r].Selected = true;
                dataGridView1.FirstDisplayedScrollingRowIndex = r;
            }
            else
            {
                m_iActiveRowIndex = 0;
            }
        }
        private void btnEdtVal_OK_Click(object sender, EventArgs e)
        {
            DlgtCloseUserControl(0, bValid);
        }

        private void btn_EdtVal_Cancel_Click(object sender, EventArgs e)
        {
            DlgtCloseUserControl(0, bNotValid);
        }
        private void UCEditMPSelectionTables_Load(object sender, EventArgs e)
        {
            //===================================================
            // table table; row -> key+value
            m_DModGUI.createMPTable4Edit(dataGridView1);
            // For selection tables the regional column is locked; the double-click and F2 handlers
            // explain this to the user.
            if (m_DModGUI.isMPSelectionTable())
                dataGridView1.Columns[2].ReadOnly = true;
            else
                dataGridView1.Columns[2].ReadOnly = false;

            bool bReadOnly = m_DModGUI.getMPReadOnly() == CheckState.Checked;
            btnNewDefault.Enabled = !bReadOnly;                                  // no Default change possible, READONLY

            CDModGUI.SMPItemsOnChange item = m_DModGUI.getCurrentMPItem();
            tbEdtVal_ActiveValueRef.Text = item.strDefaultValueRef.TrimEnd();    // original (reference) text
            tbEdtVal_ActiveValueReg.Text = item.strDefaultValueUsrDef.TrimEnd(); // user defined text
            setActiveValue(tbEdtVal_ActiveValueRef.Text, tbEdtVal_ActiveValueReg.Text);
            registerReminder();
        }
        public void registerReminder()
        {
            m_AssumeReminder.registerMember("tbEdtVal_ActiveValueRef", tbEdtVal_ActiveValueRef.Text);
            // The table entry starts at a fixed marker string; cell validation later swaps it
            // between this marker and a "changed" marker to track whether any table text was
            // edited.
            m_AssumeReminder.registerMember("TableValue", "_original_table_value_");
        }

        private void dataGridView1_RowValidating(object sender, DataGridViewCellCancelEventArgs e)
        {
            string strNewVal = dataGridView1[2, e.RowIndex].Value.ToString();
            string strRefVal = m_DModGUI.EdtSelTab_getOrgItemRegText(e.RowIndex);
            CheckState bTrueFalse = m_DModGUI.EdtSelTab_NewValue(dataGridView1[2, e.RowIndex].Value.ToString(), dataGridView1, e.RowIndex);
        }

        private void btnNewDefault_Click(object sender, EventArgs e)
        {
            int iRow = dataGridView1.CurrentCell.RowIndex;
            string strRef;
            string strReg;
            int iVal;
            // If column 3 does not parse, iVal stays 0 and table index 0 is looked up.
            int.TryParse(dataGridView1[3, iRow].Value.ToString(), out iVal);
            m_DModGUI.EdtSelTab_getValueTexts(iVal, out strRef, out strReg);
            // Nothing changes when either text for that index is missing.
            if (String.IsNullOrEmpty(strRef) || String.IsNullOrEmpty(strReg))
                return;

            tbEdtVal_ActiveValueRef.Text = strRef.TrimEnd();    // new reference parameter text
            tbEdtVal_ActiveValueReg.Text = strReg.TrimEnd();    // new region parameter text
            CDModGUI.SMPItemsOnChange item = m_DModGUI.getCurrentMPItem();

            // The model marks the row as active and the grid is repainted so that the mark shows.
            m_DModGUI.EdtSelTab_markRowAsActive(iRow);
            m_iActiveRowIndex = iRow;
            dataGridView1.Refresh();
        }

        private void dataGridView1_CellValidating(object sender, DataGridViewCellValidatingEventArgs e)
        {
            // Only regional-text edits on tables that are not selection tables are validated. The
            // model accepts the new text and reports through its CheckState whether the table now
            // differs from its original.
            if (2 == e.ColumnIndex)
            {
                if (m_DModGUI.isMPSelectionTable())
                    return;

                if (CheckState.Checked == m_DModGUI.EdtSelTab_NewValue(e.FormattedValue.ToString(), dataGridView1, e.RowIndex))
                {
                    m_AssumeReminder.setState("TableValue", "_a_changed_table_value_");
                }
                else
                {
                    m_AssumeReminder.setState("TableValue", "_original_table_value_");
                }
                // Called on every validated edit, even when the text is back to its original.
                MarkChanged(true);                      // visibility reset of dirty mark (*), only
            }
        }



        private void dataGridView1_Scroll(object sender, ScrollEventArgs e)
        {
            dataGridView1.Refresh();
        }

        private void tbEdtVal_ActiveValueRef_TextChanged(object sender, EventArgs e)
        {
            if(m_AssumeReminder != null)
                m_AssumeReminder.setState("tbEdtVal_ActiveValueRef",tbEdtVal_ActiveValueRef.Text);
            if (MarkChanged != null)
                MarkChanged(true);
        }

        private void dataGridView1_DoubleClick(object sender, EventArgs e)
        {
            MyMsgBox msg = new MyMsgBox(m_frmParent);
            // The info message appears only when the regional column is locked because this is a
            // selection table. It adds that column's tooltip text.
            if(m_DModGUI.isMPSelectionTable())
                if(dataGridView1.Columns[2].ReadOnly)
                    msg.Show(LocRM.GetString("MSGEditableInOperationSection") +
                                        System.Environment.NewLine +
                                        dataGridView1.Columns[2].ToolTipText,
                                        LocRM.GetString("MSGInfo"), MessageBoxIcon.Information);
        }

        private void dataGridView1_KeyDown(object sender, KeyEventArgs e)
        {
            // F2 would normally start editing the cell, so on a locked column it shows the same
            // explanation as a double-click.
            if (e.KeyCode == Keys.F2)
            {
                MyMsgBox msg = new MyMsgBox(m_frmParent);
                if (m_DModGUI.isMPSelectionTable())
                    if (dataGridView1.Columns[2].ReadOnly)
                        msg.Show(LocRM.GetString("MSGEditableInOperationSection") +
                                            Environment.NewLine +
                                            dataGridView1.Columns[2].ToolTipText,
                                            LocRM.GetString("MSGInfo"), MessageBoxIcon.Information);
            }
        }
    }
}
