using System;
using System.Collections.Generic;
using System.Drawing;
using System.Windows.Forms;
using CsDMod;
using P30DModEditor.Utils;

namespace P30DModEditor
{
    /// <summary>
    /// the editor of a loaded data model: menu tree on the left, the parameters of the selected
    /// menu entry in a list, below it the edit items of the selected parameter (description,
    /// write protection, invisibility) and its value (analog value or selection table).
    /// "Apply" writes the edited items into the data model, "Undo" takes them back, "Search"
    /// finds a parameter by address or description.
    /// </summary>
    public class FORM_EditDMod : Form
    {
        public delegate void TDLGTsetStatusBarChangeInfo(bool bDModChanged, bool bItemChanged);

        private TDLGTsetStatusBarChangeInfo DlgtStatusBarChangeInfo;
        private CDModGUI m_DModGUI;
        private readonly Form m_frmParent;
        private readonly string m_strFontName;
        private readonly Dictionary<string, CsDMod.Uti.MenuNode> m_DictTreeNodes = new Dictionary<string, CsDMod.Uti.MenuNode>();
        private CAssumeReminder m_AssumeReminder = new CAssumeReminder();
        private bool m_bFilling;

        private readonly SplitContainer splitMain = new SplitContainer();
        private readonly SplitContainer splitRight = new SplitContainer();
        private readonly TreeView tvDModTree = new TreeView();
        private readonly DataGridView dgvMPA = new DataGridView();
        private readonly DataGridViewImageColumn colChanged = new DataGridViewImageColumn();
        private readonly DataGridViewTextBoxColumn colAddress = new DataGridViewTextBoxColumn();
        private readonly DataGridViewTextBoxColumn colFctGrp = new DataGridViewTextBoxColumn();
        private readonly DataGridViewTextBoxColumn colRefDescription = new DataGridViewTextBoxColumn();
        private readonly DataGridViewTextBoxColumn colRegDescription = new DataGridViewTextBoxColumn();
        private readonly DataGridViewTextBoxColumn colValue = new DataGridViewTextBoxColumn();
        private readonly DataGridViewTextBoxColumn colIndex = new DataGridViewTextBoxColumn();
        private readonly UCEditMPItem ucEditMPItem = new UCEditMPItem();
        private readonly Panel pnlValue = new Panel();
        private readonly FlowLayoutPanel pnlButtons = new FlowLayoutPanel();
        private readonly Button btnApply = new Button();
        private readonly Button btnUndo = new Button();
        private readonly Button btnSearch = new Button();
        private readonly Button btnSearchContinue = new Button();
        private UCEditMPAnalogValue ucAnalogValue;
        private UCEditMPSelectionTables ucSelectionTable;

        private FORM_DlgSearchMPA.TenSearchType m_lastSearchType = FORM_DlgSearchMPA.TenSearchType._enUndefined;
        private string m_strLastSearch = "";
        private int m_iLastMPx = -1;
        private int m_iLastMPy = -1;
        private int m_iLastFoundRecNr = -1;

        public FORM_EditDMod(string _strFontName, Form _frmParent)
        {
            m_strFontName = _strFontName;
            m_frmParent = _frmParent;
            Text = "Edit data model";
            ClientSize = new Size(780, 500);

            colChanged.Width = 24;
            colChanged.HeaderText = "";
            colAddress.HeaderText = P30DMEdt.ResourceManager.GetString("STR_Index");
            colAddress.HeaderText = "Address";
            colFctGrp.HeaderText = P30DMEdt.ResourceManager.GetString("STR_FctnGrp");
            colRefDescription.HeaderText = P30DMEdt.ResourceManager.GetString("STR_RefDescription");
            colRegDescription.HeaderText = P30DMEdt.ResourceManager.GetString("STR_RegLanguage");
            colValue.HeaderText = "Value";
            colIndex.HeaderText = P30DMEdt.ResourceManager.GetString("STR_Index");
            colIndex.Visible = false;
            dgvMPA.Columns.AddRange(new DataGridViewColumn[] { colChanged, colAddress, colFctGrp, colRefDescription, colRegDescription, colValue, colIndex });
            dgvMPA.AllowUserToAddRows = false;
            dgvMPA.AllowUserToDeleteRows = false;
            dgvMPA.ReadOnly = true;
            dgvMPA.MultiSelect = false;
            dgvMPA.SelectionMode = DataGridViewSelectionMode.FullRowSelect;
            dgvMPA.RowHeadersVisible = false;
            dgvMPA.Dock = DockStyle.Fill;
            dgvMPA.Font = new Font(m_strFontName, dgvMPA.Font.Size);
            dgvMPA.SelectionChanged += dgvMPA_SelectionChanged;
            dgvMPA.KeyDown += searchKeys;

            tvDModTree.Dock = DockStyle.Fill;
            tvDModTree.HideSelection = false;
            tvDModTree.AfterSelect += tvDModTree_AfterSelect;
            tvDModTree.KeyDown += searchKeys;

            ucEditMPItem.Dock = DockStyle.Top;
            pnlValue.Dock = DockStyle.Fill;
            pnlValue.AutoScroll = true;
            btnApply.Text = "Apply";
            btnApply.Click += (s, e) => applyItem();
            btnUndo.Text = "Undo";
            btnUndo.Click += (s, e) => undoItem();
            btnSearch.Text = "Search";
            btnSearch.Click += (s, e) => getSearchArguments();
            btnSearchContinue.Text = "Continue";
            btnSearchContinue.Click += (s, e) => searchContinue();
            pnlButtons.Dock = DockStyle.Bottom;
            pnlButtons.Height = 36;
            pnlButtons.Controls.AddRange(new Control[] { btnApply, btnUndo, btnSearch, btnSearchContinue });

            splitRight.Orientation = Orientation.Horizontal;
            splitRight.Dock = DockStyle.Fill;
            splitRight.Panel1.Controls.Add(dgvMPA);
            splitRight.Panel2.Controls.Add(pnlValue);
            splitRight.Panel2.Controls.Add(ucEditMPItem);
            splitRight.Panel2.Controls.Add(pnlButtons);
            splitMain.Dock = DockStyle.Fill;
            splitMain.Panel1.Controls.Add(tvDModTree);
            splitMain.Panel2.Controls.Add(splitRight);
            Controls.Add(splitMain);
            Load += (s, e) => { splitMain.SplitterDistance = 280; splitRight.SplitterDistance = Math.Max(100, splitRight.Height - 400); };
            FormClosed += (s, e) => { if (m_DModGUI != null) { m_DModGUI.FormInitialized = false; } };
        }

        public void setDlgtStatusBarChangeInfo(TDLGTsetStatusBarChangeInfo _Dlgt)
        {
            DlgtStatusBarChangeInfo = _Dlgt;
        }

        /// <summary>
        /// fills the menu tree of the data model and selects its first entry
        /// </summary>
        public void createDModTree(CDModGUI _DModGUI)
        {
            m_DModGUI = _DModGUI;
            ucEditMPItem.setDModAccess(m_DModGUI, m_AssumeReminder, markChanged);
            ucEditMPItem.clear();
            m_DModGUI.createDModTree(tvDModTree, m_DictTreeNodes, false, CDModGUI.TenParamTypeSelector.enAll);
            m_DModGUI.FormInitialized = true;
            tvDModTree.ExpandAll();
            if (tvDModTree.Nodes.Count > 0)
            {
                tvDModTree.SelectedNode = tvDModTree.Nodes[0];
            }
        }

        private void tvDModTree_AfterSelect(object sender, TreeViewEventArgs e)
        {
            if (e.Node == null || !m_DictTreeNodes.ContainsKey(e.Node.Name))
            {
                return;
            }
            m_bFilling = true;
            m_DModGUI.createParamAddressList(e.Node.Name, dgvMPA, m_DictTreeNodes, createAndAssignCellValues, false);
            m_bFilling = false;
            dgvMPA_SelectionChanged(null, null);
        }

        public int createAndAssignCellValues(dataModel _DMod, int _idx, DataGridView _dgv, int _iRowIdx)
        {
            DataGridViewRow dgvRow = _dgv.Rows[_iRowIdx];
            dgvRow.Cells[colAddress.Index].Value = _DMod.getMPAText(_idx);
            dgvRow.Cells[colFctGrp.Index].Value = _DMod.getFktGrpText(_idx, 0);
            dgvRow.Cells[colRefDescription.Index].Value = _DMod.getDescrText(_idx, 0);
            dgvRow.Cells[colRegDescription.Index].Value = _DMod.getDescrText(_idx, 1);
            dgvRow.Cells[colValue.Index].Value = m_DModGUI.getMPDefaultRegValue(_idx);
            dgvRow.Cells[colIndex.Index].Value = _idx;
            return 0;
        }

        private void dgvMPA_SelectionChanged(object sender, EventArgs e)
        {
            if (m_bFilling)
            {
                return;
            }
            removeValueControl();
            if (dgvMPA.CurrentRow == null || dgvMPA.CurrentRow.Index < 0)
            {
                m_DModGUI.clearMPAccess();
                ucEditMPItem.clear();
                return;
            }
            DataGridViewRow row = dgvMPA.CurrentRow;
            int iRecNr = Convert.ToInt32(row.Cells[colIndex.Index].Value);
            m_AssumeReminder = new CAssumeReminder();
            ucEditMPItem.setDModAccess(m_DModGUI, m_AssumeReminder, markChanged);
            ucEditMPItem.fill(row.Cells[colAddress.Index].Value.ToString(), iRecNr);
            showValueControl();
            markChanged(false);
        }

        private void showValueControl()
        {
            if (m_DModGUI.IsDateOrTime() || m_DModGUI.getMPReadOnly() == CheckState.Checked)
            {
                return;
            }
            switch (m_DModGUI.getMPTypeGeneral())
            {
                case CDModGUI.TMultiState.AnalogType:
                    ucAnalogValue = new UCEditMPAnalogValue(m_DModGUI, closeAnalogValue, m_AssumeReminder, markChanged, m_strFontName);
                    ucAnalogValue.Dock = DockStyle.Top;
                    pnlValue.Controls.Add(ucAnalogValue);
                    break;
                case CDModGUI.TMultiState.SelectionType:
                    ucSelectionTable = new UCEditMPSelectionTables(m_DModGUI, closeSelectionTable, m_AssumeReminder, markChanged, this);
                    ucSelectionTable.Dock = DockStyle.Fill;
                    pnlValue.Controls.Add(ucSelectionTable);
                    break;
            }
        }

        private void removeValueControl()
        {
            pnlValue.Controls.Clear();
            if (ucAnalogValue != null) { ucAnalogValue.Dispose(); ucAnalogValue = null; }
            if (ucSelectionTable != null) { ucSelectionTable.Dispose(); ucSelectionTable = null; }
        }

        private void markChanged(bool _bMark)
        {
            bool bItemChanged = _bMark && m_AssumeReminder.isChanged();
            FORM_Main.iUnstoredChanges = bItemChanged ? 1 : 0;
            if (DlgtStatusBarChangeInfo != null)
            {
                DlgtStatusBarChangeInfo(FORM_Main.bDModIsEdited, bItemChanged);
            }
        }

        private void closeAnalogValue(decimal _decNewValue, bool _bValid)
        {
            if (!_bValid)
            {
                return;
            }
            m_DModGUI.setMPDefaultValue(_decNewValue);
            string strValue = m_DModGUI.getMPDefaultRegValue(m_DModGUI.getCurrentMPItem().iRecNr, false);
            m_DModGUI.storeUsrDefItem(CDModGUI.enChangeItemType.ITP_UsrDefValue, m_DModGUI.getMPDefaultRefValue(), strValue);
            itemWritten();
        }

        private void closeSelectionTable(decimal _decNewValue, bool _bValid)
        {
            if (!_bValid || ucSelectionTable == null)
            {
                return;
            }
            m_DModGUI.EdtSelTab_saveChangedItems();
            int iNewValue = ucSelectionTable.getDefaultValue();
            if (iNewValue >= 0)
            {
                m_DModGUI.setMPDefaultValue(iNewValue);
            }
            m_DModGUI.storeUsrDefItem(CDModGUI.enChangeItemType.ITP_UsrDefValue,
                                      ucSelectionTable.getDefaultValueText("REFERENCE"), ucSelectionTable.getDefaultValueText("USERDEFINED"));
            itemWritten();
        }

        /// <summary>
        /// writes description, write protection and invisibility of the selected parameter and
        /// the value its value control holds into the data model
        /// </summary>
        private void applyItem()
        {
            if (!m_DModGUI.isMPAccessSet())
            {
                return;
            }
            string strDescr = ucEditMPItem.getUsrDefDescrpt();
            m_DModGUI.storeUsrDefItem(CDModGUI.enChangeItemType.ITP_UsrDefDscrpt, strDescr);
            m_DModGUI.setMPUsrDefDescrption(strDescr);

            CheckState csReadOnly = ucEditMPItem.getUsrDefReadOnly();
            if (csReadOnly != CheckState.Indeterminate)
            {
                m_DModGUI.storeUsrDefItem(CDModGUI.enChangeItemType.ITP_UsrDefROFlag, csReadOnly);
                if (csReadOnly == CheckState.Checked) { m_DModGUI.setMPReadOnlyEP(); } else { m_DModGUI.resetMPReadOnlyEP(); }
            }
            CheckState csInvisible = ucEditMPItem.getUsrDefInvisibility();
            if (csInvisible != CheckState.Indeterminate)
            {
                m_DModGUI.storeUsrDefItem(CDModGUI.enChangeItemType.ITP_UsrDefInvFlag, csInvisible);
                if (csInvisible == CheckState.Checked) { m_DModGUI.setMPInvisibleFlag(); } else { m_DModGUI.resetMPInvisible(); }
            }
            if (ucAnalogValue != null) { closeAnalogValue(m_DModGUI.getMPValue(ucAnalogValue.getDefaultValue()), true); }
            else if (ucSelectionTable != null) { closeSelectionTable(0, true); }
            else { itemWritten(); }
        }

        /// <summary>
        /// takes the edits of the selected parameter back to the state when the data model was opened
        /// </summary>
        private void undoItem()
        {
            if (!m_DModGUI.isMPAccessSet())
            {
                return;
            }
            m_DModGUI.UndoActualMP();
            CDModGUI.SMPItemsOnChange item = m_DModGUI.getCurrentMPItem();
            m_DModGUI.setMPUsrDefDescrption(item.RegDscrptOrg);
            if (item.ROFlagFPCOrg == CheckState.Checked) { m_DModGUI.setMPReadOnlyEP(); } else { m_DModGUI.resetMPReadOnlyEP(); }
            if (item.InvsblFlagOrg == CheckState.Checked) { m_DModGUI.setMPInvisibleFlag(); } else { m_DModGUI.resetMPInvisible(); }
            if (item.dDefaultValueOrg != 0x7FFF)
            {
                m_DModGUI.setMPDefaultValue((decimal)item.dDefaultValueOrg);
            }
            itemWritten();
        }

        private void itemWritten()
        {
            int iRecNr = m_DModGUI.getCurrentMPItem().iRecNr;
            if (dgvMPA.CurrentRow != null)
            {
                int iRow = dgvMPA.CurrentRow.Index;
                createAndAssignCellValues(m_DModGUI.getDModLink(), iRecNr, dgvMPA, iRow);
                if (m_DModGUI.IsMPedited(iRecNr)) { m_DModGUI.assignChangeSymbol(dgvMPA, iRow); } else { m_DModGUI.resetChangeSymbol(dgvMPA, iRow); }
            }
            FORM_Main.iUnstoredChanges = 0;
            if (DlgtStatusBarChangeInfo != null)
            {
                DlgtStatusBarChangeInfo(m_DModGUI.isAnItemEdited(), false);
            }
            dgvMPA_SelectionChanged(null, null);
        }

        #region search
        private void searchKeys(object sender, KeyEventArgs e)
        {
            if (e.KeyCode == Keys.F && e.Control)
            {
                getSearchArguments();
            }
            else if (e.KeyCode == Keys.F3)
            {
                searchContinue();
            }
        }

        private void getSearchArguments()
        {
            using (FORM_DlgSearchMPA dlgSearchMPA = new FORM_DlgSearchMPA())
            {
                dlgSearchMPA.StartPosition = FormStartPosition.CenterParent;
                dlgSearchMPA.iMPx = m_iLastMPx;
                dlgSearchMPA.iMPy = m_iLastMPy;
                dlgSearchMPA.MPRefDescription = m_strLastSearch;
                dlgSearchMPA.MPRegDescription = m_strLastSearch;
                dlgSearchMPA.SearchTargetSet(Text);
                DialogResult dlgResult = dlgSearchMPA.ShowDialog(this);
                if (dlgResult != DialogResult.OK && dlgResult != DialogResult.Retry)
                {
                    return;
                }
                if (dlgResult == DialogResult.OK)
                {
                    m_iLastFoundRecNr = -1;
                }
                m_lastSearchType = dlgSearchMPA.isSearchType;
                m_iLastMPx = dlgSearchMPA.iMPx;
                m_iLastMPy = dlgSearchMPA.iMPy;
                m_strLastSearch = (m_lastSearchType == FORM_DlgSearchMPA.TenSearchType._enMPRegDescription)
                    ? dlgSearchMPA.MPRegDescription : dlgSearchMPA.MPRefDescription;
            }
            searchContinue();
        }

        /// <summary>
        /// finds the next parameter after the last hit; returns its record number or -1
        /// </summary>
        public int searchContinue()
        {
            dataModel DMod = m_DModGUI.getDModLink();
            int iFound = -1;
            switch (m_lastSearchType)
            {
                case FORM_DlgSearchMPA.TenSearchType._enMPAddress:
                    iFound = DMod.getMPIndex(m_iLastMPx, m_iLastMPy);
                    break;
                case FORM_DlgSearchMPA.TenSearchType._enMPRefDescription:
                case FORM_DlgSearchMPA.TenSearchType._enMPRegDescription:
                    int iLanguage = (m_lastSearchType == FORM_DlgSearchMPA.TenSearchType._enMPRegDescription) ? 1 : 2;
                    iFound = m_DModGUI.findParamWithDescr(m_strLastSearch, m_iLastFoundRecNr + 1, iLanguage);
                    if (iFound <= m_iLastFoundRecNr)
                    {
                        iFound = -1;
                    }
                    break;
            }
            if (iFound < 0)
            {
                new MyMsgBox(this).Show(P30DMEdt.ResourceManager.GetString("MSGNotFound"), Text, MessageBoxIcon.Information);
                m_iLastFoundRecNr = -1;
                return -1;
            }
            m_iLastFoundRecNr = iFound;
            selectParameter(iFound);
            return iFound;
        }

        /// <summary>
        /// shows the menu entry that holds the parameter and selects its row
        /// </summary>
        public bool selectParameter(int _iRecNr)
        {
            foreach (KeyValuePair<string, CsDMod.Uti.MenuNode> kvp in m_DictTreeNodes)
            {
                if (_iRecNr < kvp.Value.FirstMP || _iRecNr > kvp.Value.LastMP || kvp.Value.FirstMP == 65535)
                {
                    continue;
                }
                TreeNode[] nodes = tvDModTree.Nodes.Find(kvp.Key, true);
                if (nodes.Length == 0)
                {
                    continue;
                }
                tvDModTree.SelectedNode = nodes[0];
                foreach (DataGridViewRow row in dgvMPA.Rows)
                {
                    if (Convert.ToInt32(row.Cells[colIndex.Index].Value) == _iRecNr)
                    {
                        dgvMPA.CurrentCell = row.Cells[colAddress.Index];
                        return true;
                    }
                }
            }
            return false;
        }
        #endregion
    }
}
