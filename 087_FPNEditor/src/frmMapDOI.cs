/*
 * Builds a modal dialog that pairs each unmapped child DO of a virtual IED tree node with a child
 * DO of a physical IED tree node that has the same cdc attribute value. The constructor collects
 * eligible DOs from both trees, adds one grid row per virtual DO, fills its combo with matching
 * physical DO names and preselects a physical DO of the same name. It also stores those candidates
 * in mapableList. While the user edits, GetTempList snapshots every row's choice, so the editing
 * combo lists only physical DOs that no other row has taken. On OK, ExecuteMap writes IsMapped,
 * MappedNodePath and tree icons back to both sides and fills doimapList. Closing with focus
 * elsewhere clears doimapList and sets cancelLN for the caller.
 */
using System;
using System.Windows.Forms;
using System.Collections.Generic;
using FPNDataTypes;
using System.Drawing;

namespace FPN_Editor
{

    public partial class frmMapDOI : Form
    {
        #region member variables
        /// <summary>
        /// Snapshot of (virtual DO name, chosen physical entry) per row, rebuilt by GetTempList
        /// before each combo edit and after construction.
        /// </summary>
        List<KeyValuePair<string, string>> tmpMapList = new List<KeyValuePair<string, string>>();
        /// <summary>
        /// Result read by the caller after the dialog closes: (virtual DO name, physical DO name)
        /// for each row with a real choice; emptied on cancel.
        /// </summary>
        public List<KeyValuePair<string, string>> doimapList = new List<KeyValuePair<string, string>>();

        /// <summary>
        /// Item and value shown in a physical cell when no physical DO shares the virtual DO's cdc;
        /// rows holding it are skipped by GetTempList and ExecuteMap.
        /// </summary>
        private const string CDCNOTMATCHED = "No matching DOI";
        private const string CDCNOTMATCHEDERROR = "CDC NOT MATCHED";

        /// <summary>
        /// Placeholder value for a row with no choice yet; such rows are painted orange and ignored
        /// by ExecuteMap.
        /// </summary>
        private const string UNMAPPED = "Select DOI";

        /// <summary>
        /// Holds the list passed to the four-argument constructor; nothing else in this class reads
        /// it.
        /// </summary>
        readonly List<KeyValuePair<string, string>> m_mapDOListOfKeyValue = new List<KeyValuePair<string, string>>();

        private string virtualLNName;
        private string physLNName;

        /// <summary>
        /// Set to true when the dialog is cancelled, so the caller can tell a cancel from an OK
        /// that mapped nothing.
        /// </summary>
        public bool cancelLN = false;

        public TreeNode selectedNodeVirtualIED;
        TreeNode selectedNodePhysIED;

        private const string VIRTUALIED = "Virtual IED ";
        private const string PHYSIED = "Physical IED ";
        private const string NOTMAPED = "Not Mapped";
        /// <summary>
        /// True when at least one row's physical cell does not show a DO of the same name as its
        /// virtual DO, i.e. the automatic same-name preselection did not settle every row.
        /// </summary>
        public bool isMapShowDialog = false;


        /// <summary>
        /// Maps each virtual DO name to a List&lt;string&gt; of physical DO names with the same cdc
        /// value, the full candidate set before other rows' choices are removed.
        /// </summary>
        private Dictionary<string,object> mapableList = new Dictionary<string, object>();

        #endregion

        #region constructors

        /// <summary>
        /// Base constructor, chained by the mapping constructor; the Name reassignments run after
        /// InitializeComponent so they replace the underscored names it set.
        /// </summary>
        public frmMapDOI()
        {
            this.FormClosed += frmMapDOIdlg_FormClosed;

            this.InitializeComponent();

            this._MapDOIDataGridView.Name = "MapDOIDataGridView";

            this._btnCancel.Name = "btnCancel";

            this._btnOk.Name = "btnOk";
        }

        /// <summary>
        /// Expects each tree node's Tag to be a cFPNMapNode whose ChildNodes[j] describes the same
        /// DO as Nodes[j]; the loops index both by the same j.
        /// </summary>
        public frmMapDOI(TreeNode virtualIEDList, TreeNode physcIEDList, List<KeyValuePair<string, string>> mapDOListOfKeyValue, bool allowMultimapping) : this()
        {
            physLNName = physcIEDList.Name;
            virtualLNName = virtualIEDList.Name;
            selectedNodeVirtualIED = virtualIEDList;
            selectedNodePhysIED = physcIEDList;
            m_mapDOListOfKeyValue = mapDOListOfKeyValue;
            // Rows come only from the virtual DOs below, so the blank new-row line is turned off.
            MapDOIDataGridView.AllowUserToAddRows = false;
            List<KeyValuePair<string, object>> tempvirtualDOList = new List<KeyValuePair<string, object>>();
            List<KeyValuePair<string, object>> tempphysDOList = new List<KeyValuePair<string, object>>();
            // Collects only virtual DOs not yet mapped, keyed by tree text, with the cFPNMapNode
            // kept as the value for the attribute checks below.
            for (int j = 0, loopTo = virtualIEDList.Nodes.Count - 1; j <= loopTo; j++)
            {
                if (!((cFPNMapNode)selectedNodeVirtualIED.Tag).ChildNodes[j].IsMapped)
                {
                    cFPNMapNode tntmp = (cFPNMapNode)virtualIEDList.Nodes[j].Tag;
 
                    tempvirtualDOList.Add(new KeyValuePair<string, object>(virtualIEDList.Nodes[j].Text, tntmp));
                }
            }
            for (int j = 0, loopTo1 = physcIEDList.Nodes.Count - 1; j <= loopTo1; j++)
            {
                
                    // A physical DO is offered when it is not yet mapped, or always when
                    // allowMultimapping is true, so one physical DO may serve several virtual DOs.
                    if (!((cFPNMapNode)selectedNodePhysIED.Tag).ChildNodes[j].IsMapped|allowMultimapping)
                    {
                        cFPNMapNode tntmp = (cFPNMapNode)physcIEDList.Nodes[j].Tag;
                        tempphysDOList.Add(new KeyValuePair<string, object>(physcIEDList.Nodes[j].Text, tntmp));
                    }
                

            }

            // Row index equals currVirtIED because each pass adds exactly one row in order.
            for(int currVirtIED = 0; currVirtIED <= tempvirtualDOList.Count - 1; currVirtIED++)
            {
                
                List<string> lst = new List<string>();

                MapDOIDataGridView.Rows.Add(new object[] { tempvirtualDOList[currVirtIED].Key });


                cFPNMapNode node = (cFPNMapNode)tempvirtualDOList[currVirtIED].Value;

                List<KeyValuePair<string, string>> nodes = ((cFPNNode)node).Attributes;
                // The virtual DO's ElementPath is kept in the cell Tag; ExecuteMap later appends
                // it to the physical DO's MappedNodePath.
                MapDOIDataGridView.Rows[currVirtIED].Cells[0].Tag = ((cFPNNode)node).ElementPath;


                foreach (KeyValuePair<string, string> objAttr in nodes)
                {
                    string name = objAttr.Key;
                    string value = objAttr.Value;
                    // Only the cdc attribute drives matching; a virtual DO without one gets no
                    // combo items at all.
                    if (name == "cdc")
                    {
                        ((DataGridViewComboBoxCell)MapDOIDataGridView.Rows[currVirtIED].Cells[1]).Items.Add(UNMAPPED);
                        ((DataGridViewComboBoxCell)MapDOIDataGridView.Rows[currVirtIED].Cells[1]).Items.Add(NOTMAPED);

                        // Adds every physical DO whose attribute named cdc has the same value,
                        // e.g. virtual cdc "SPS" matches only physical DOs whose cdc is "SPS"; a
                        // null name or value compares as an empty string.
                        for(int subjList= 0; subjList <= tempphysDOList.Count -1; subjList++)
                        {
                            KeyValuePair<string, object> physIEDItem =tempphysDOList[subjList];

                            cFPNMapNode obj = (cFPNMapNode)physIEDItem.Value;
                            foreach (KeyValuePair<string, string> objAttr1 in obj.Attributes)
                            {
                                string name1 = objAttr1.Key;
                                string value1 = objAttr1.Value;
                                if (name1 == null)
                                {
                                    name1 = "";
                                }
                                if (name1 == (name ?? ""))
                                {
                                    if ((value1 ?? "") == (value ?? ""))
                                    {
                                        ((DataGridViewComboBoxCell)MapDOIDataGridView.Rows[currVirtIED].Cells[1]).Items.Add(tempphysDOList[subjList].Key);
                                        lst.Add(tempphysDOList[subjList].Key);
                                    }
                                }
                            }
                        }
                    }
                }
                // Records the candidate names even when the list is empty, so
                // EditingControlShowing can look up every row.
                mapableList.Add(tempvirtualDOList[currVirtIED].Key, lst);
                ((DataGridViewComboBoxCell)MapDOIDataGridView.Rows[currVirtIED].Cells[1]).Value = UNMAPPED;
                // Only the two placeholder items present means no physical DO shares the cdc: the
                // cell is locked, grayed, given error text and set to CDCNOTMATCHED.
                if (((DataGridViewComboBoxCell)MapDOIDataGridView.Rows[currVirtIED].Cells[1]).Items.Count == 2)
                {
                    if (((((DataGridViewComboBoxCell)MapDOIDataGridView.Rows[currVirtIED].Cells[1]).Items[0].ToString() ?? "") == (UNMAPPED ?? "")) & ((((DataGridViewComboBoxCell)MapDOIDataGridView.Rows[currVirtIED].Cells[1]).Items[1].ToString() ?? "") == (NOTMAPED ?? "")))
                    {
                        ((DataGridViewComboBoxCell)MapDOIDataGridView.Rows[currVirtIED].Cells[1]).DisplayStyle = DataGridViewComboBoxDisplayStyle.Nothing;
                        ((DataGridViewComboBoxCell)MapDOIDataGridView.Rows[currVirtIED].Cells[1]).ReadOnly = true;
                        ((DataGridViewComboBoxCell)MapDOIDataGridView.Rows[currVirtIED].Cells[1]).Style.BackColor = System.Drawing.Color.Gray;
                        ((DataGridViewComboBoxCell)MapDOIDataGridView.Rows[currVirtIED].Cells[1]).Style.SelectionForeColor = System.Drawing.Color.Black;
                        ((DataGridViewComboBoxCell)MapDOIDataGridView.Rows[currVirtIED].Cells[1]).ErrorText = CDCNOTMATCHEDERROR;
                        ((DataGridViewComboBoxCell)MapDOIDataGridView.Rows[currVirtIED].Cells[1]).Selected = false;
                        MapDOIDataGridView.Rows[currVirtIED].Cells[1].Selected = false;

                        ((DataGridViewComboBoxCell)MapDOIDataGridView.Rows[currVirtIED].Cells[1]).Items.Add(CDCNOTMATCHED);
                        ((DataGridViewComboBoxCell)MapDOIDataGridView.Rows[currVirtIED].Cells[1]).Value = CDCNOTMATCHED;
                    }
                }

                // If an item text equals the virtual DO name, it becomes the preselected value;
                // e.g. virtual row "Pos" with items Select DOI, Not Mapped, Pos starts on "Pos".
                if (((DataGridViewComboBoxCell)MapDOIDataGridView.Rows[currVirtIED].Cells[1]).Items.Count == 1)
                {
                     
                    if ((MapDOIDataGridView.Rows[currVirtIED].Cells[0].Value.ToString() ?? "") == (((DataGridViewComboBoxCell)MapDOIDataGridView.Rows[currVirtIED].Cells[1]).Items[0].ToString() ?? ""))
                    {
                        string delval = ((DataGridViewComboBoxCell)MapDOIDataGridView.Rows[currVirtIED].Cells[1]).Items[0].ToString();
                        ((DataGridViewComboBoxCell)MapDOIDataGridView.Rows[currVirtIED].Cells[1]).Value = delval;
                    }
                }
                else if (((DataGridViewComboBoxCell)MapDOIDataGridView.Rows[currVirtIED].Cells[1]).Items.Count > 1)
                {
                    for (int itm = 0, loopTo3 = ((DataGridViewComboBoxCell)MapDOIDataGridView.Rows[currVirtIED].Cells[1]).Items.Count - 1; itm <= loopTo3; itm++)
                    {
                        if ((MapDOIDataGridView.Rows[currVirtIED].Cells[0].Value.ToString() ?? "") == (((DataGridViewComboBoxCell)MapDOIDataGridView.Rows[currVirtIED].Cells[1]).Items[itm].ToString() ?? ""))
                        {
                            string tmpItem = ((DataGridViewComboBoxCell)MapDOIDataGridView.Rows[currVirtIED].Cells[1]).Items[itm].ToString();
                            ((DataGridViewComboBoxCell)MapDOIDataGridView.Rows[currVirtIED].Cells[1]).Value = tmpItem;
                        }
                    }
                }



            }

            // Snapshots the preselections so the first edit already excludes DOs other rows took.
            GetTempList();

            // Unchosen rows turn orange; any row whose shown physical name differs from its
            // virtual name sets isMapShowDialog.
            foreach (DataGridViewRow dRow in MapDOIDataGridView.Rows)
            {
                if ((dRow.Cells[1].Value.ToString() ?? "") == (UNMAPPED ?? ""))
                {
                    dRow.Cells[1].Style.BackColor = Color.Orange;
                }
                if ((dRow.Cells[0].Value.ToString() ?? "") != (dRow.Cells[1].FormattedValue.ToString() ?? ""))
                {
                    isMapShowDialog = true;
                }
            }
            // Headers show the side label and the tree node's Name on a second line.
            MapDOIDataGridView.Columns[0].HeaderText = VIRTUALIED + Environment.NewLine + virtualLNName;
            MapDOIDataGridView.Columns[1].HeaderText = PHYSIED + Environment.NewLine + physLNName;
        }

        #endregion
        #region GridView Events

        /// <summary>
        /// Works on CurrentCell rather than e, so it reacts to the cell the user is editing;
        /// picking Not Mapped resets the cell to the Select DOI placeholder and paints it orange,
        /// any other pick paints it white.
        /// </summary>
        private void MapDOIDataGridView_CellValueChanged(object sender, DataGridViewCellEventArgs e)
        {
            if (MapDOIDataGridView.CurrentCell != null)
            {
                int selrow = MapDOIDataGridView.CurrentCell.RowIndex;
                int selcol = MapDOIDataGridView.CurrentCell.ColumnIndex;
                if ((MapDOIDataGridView.Rows[selrow].Cells[selcol].EditedFormattedValue.ToString() ?? "") == (NOTMAPED ?? ""))
                {
                    ((DataGridViewComboBoxCell)MapDOIDataGridView.Rows[selrow].Cells[selcol]).Value = UNMAPPED;
                    ((DataGridViewComboBoxCell)MapDOIDataGridView.Rows[selrow].Cells[selcol]).DisplayMember = UNMAPPED;
                    ((DataGridViewComboBoxCell)MapDOIDataGridView.Rows[selrow].Cells[selcol]).ValueMember = UNMAPPED;

                    ((DataGridViewComboBoxCell)MapDOIDataGridView.Rows[selrow].Cells[selcol]).Style.BackColor = Color.Orange;
                    return;
                }
                else
                {
                    ((DataGridViewComboBoxCell)MapDOIDataGridView.Rows[selrow].Cells[selcol]).Style.BackColor = Color.White;
                }
            }
        }

        /// <summary>
        /// Shows the failing operation's context instead of the grid's default error dialog, e.g.
        /// when a value is not among a combo cell's items.
        /// </summary>
        private void MapDOIDataGridView_DataError(object sender, DataGridViewDataErrorEventArgs e)
        {
            MessageBox.Show("Error happened " + e.Context.ToString());
        }

        /// <summary>
        /// Rebuilds the editing combo's list each time a physical cell enters edit mode, from the
        /// latest snapshot of all rows.
        /// </summary>
        private void MapDOIDataGridView_EditingControlShowing(object sender, DataGridViewEditingControlShowingEventArgs e)
        {
            GetTempList();
            List<string> tmpList = new List<string>();
            List<string> enaDOlist = new List<string>();

            int currRow  = MapDOIDataGridView.CurrentCell.RowIndex;

            if (MapDOIDataGridView.CurrentCell.ColumnIndex == 1)
            {
                // The grid supplies a ComboBox editing control for the combo column, so this cast
                // holds for column 1.
                ComboBox combo = (ComboBox)e.Control;
                if (combo != null)
                {
                    //populate comboboxes based on current selected combo box value in other comboboxes
                    foreach (KeyValuePair<string, string> items in tmpMapList)
                    {
                        // Collects every physical name chosen in any row, skipping the
                        // CDC-mismatch and Not Mapped markers.
                        if ((items.Value ?? "") != (CDCNOTMATCHED ?? ""))
                        {
                            if ((items.Value ?? "") != (NOTMAPED ?? ""))
                            {
                                tmpList.Add(items.Value);
                            }
                        }
                    }

                    string strVirtualIEDName = Microsoft.VisualBasic.CompilerServices.Conversions.ToString(MapDOIDataGridView.Rows[currRow].Cells[0].Value);
                    string currDOValue = Microsoft.VisualBasic.CompilerServices.Conversions.ToString(((DataGridViewComboBoxCell)MapDOIDataGridView.Rows[currRow].Cells[1]).FormattedValue);

                    
                     
                    // Starts from the full cdc-compatible candidate list of this row's virtual DO.
                    foreach (KeyValuePair<string, object> item in mapableList)
                    {
                        if ((item.Key ?? "") == (strVirtualIEDName ?? ""))
                        {
                            enaDOlist.AddRange((IEnumerable<string>)item.Value);
                        }
                    }
                    if (enaDOlist.Count > 0)
                    {
                        
                        
                        // Removes names chosen by other rows but keeps this row's own current
                        // value, e.g. candidates A, B with A chosen elsewhere and B here leaves B.
                        for (int i = 0, loopTo = tmpList.Count - 1; i <= loopTo; i++)
                        {
                            if ((currDOValue ?? "") != (tmpList[i] ?? ""))
                            {
                                enaDOlist.Remove(tmpList[i]);
                            }

                        }
                        


                        // Not Mapped always comes first, so the user can clear the row even when
                        // no candidate is left.
                        combo.Items.Clear();
                        if (enaDOlist.Count == 0)
                        {
                            combo.Items.Add(NOTMAPED);
                            combo.Items.AddRange(enaDOlist.ToArray());
                        }
                        else
                        {
                            combo.Items.Add(NOTMAPED);
                            combo.Items.AddRange(enaDOlist.ToArray());
                        }

                        
                    }
                    // The grid can reuse the same editing ComboBox, so unsubscribing before
                    // subscribing keeps exactly one handler attached.
                    combo.SelectionChangeCommitted -= this.SelectionChangeCommitted;
                    combo.SelectionChangeCommitted += this.SelectionChangeCommitted;
                    combo.DropDown -= combo_DropDown;
                    combo.DropDown += combo_DropDown;
                }
            }
        }

        /// <summary>
        /// Clears the orange placeholder color while the list is open.
        /// </summary>
        private void combo_DropDown(object sender, EventArgs e)
        {
            ComboBox temp = (ComboBox)sender;
            temp.BackColor = Color.White;
        }

        private void SelectionChangeCommitted(object sender, EventArgs e)
        {
            ComboBox cboSpecificComboBox = (ComboBox)sender;
        }
        #endregion
        #region Methods
        /// <summary>
        /// Skips CDC-mismatch rows; falls back to FormattedValue when Value is null. Any exception
        /// is shown in a message box and leaves tmpMapList partly filled.
        /// </summary>
        private void GetTempList()
        {
            tmpMapList.Clear();
            try
            {
                foreach (DataGridViewRow item in MapDOIDataGridView.Rows)
                {
                    if ((item.Cells[1].FormattedValue.ToString() ?? "") != (CDCNOTMATCHED ?? ""))
                    {
                        if (item.Cells[1].Value == null)
                        {
                            tmpMapList.Add(new KeyValuePair<string, string>(item.Cells[0].Value.ToString(), item.Cells[1].FormattedValue.ToString()));
                        }
                        else
                        {
                            tmpMapList.Add(new KeyValuePair<string, string>(item.Cells[0].Value.ToString(), item.Cells[1].Value.ToString()));
                        }
                    }
                }
            }
            catch (Exception e)
            {
                MessageBox.Show(e.ToString());
            }
        }
        #endregion

        #region Button Events
        /// <summary>
        /// The OK button's DialogResult closes the dialog after this returns, so mapping must be
        /// done here.
        /// </summary>
        private void btnOk_Click(object sender, EventArgs e)
        {
            ExecuteMap();
        }

        #endregion

        /// <summary>
        /// Two passes: first the physical side records which virtual DOs point to it, then the
        /// virtual side takes the physical ElementPath from tmpMapNodeDict.
        /// </summary>
        public void ExecuteMap()
        {
            cFPNMapNode physIED = selectedNodePhysIED.Tag as cFPNMapNode;
            cFPNMapNode virtIED = selectedNodeVirtualIED.Tag as cFPNMapNode;

            doimapList.Clear();
            Dictionary<string, string> tmpMapNodeDict = new Dictionary<string,string>();
            // For each physical child, every row showing its name marks it mapped and sets its
            // tree icon to image 8.
            for (int itemi = 0, loopTo = physIED.ChildNodes.Count - 1; itemi <= loopTo; itemi++)
            {
                foreach (DataGridViewRow item in MapDOIDataGridView.Rows)
                {

                    if ((((cFPNNode)physIED.ChildNodes[itemi]).Name ?? "") == (item.Cells[1].FormattedValue.ToString() ?? ""))
                    {
                        physIED.ChildNodes[itemi].IsMapped = true;

                        // Paths accumulate comma-separated when several virtual DOs pick the same
                        // physical DO, e.g. "LD/A" then "LD/A,LD/B".
                        if (string.IsNullOrEmpty(physIED.ChildNodes[itemi].MappedNodePath))
                        {
                            physIED.ChildNodes[itemi].MappedNodePath = item.Cells[0].Tag.ToString();
                        }
                        else
                        {
                            cFPNMapNode tmpNode1 = physIED.ChildNodes[itemi];
                            tmpNode1.MappedNodePath = string.Concat(tmpNode1.MappedNodePath, ",", item.Cells[0].Tag.ToString());
                        }

                        selectedNodePhysIED.Nodes[itemi].ImageIndex = 8;
                        selectedNodePhysIED.Nodes[itemi].SelectedImageIndex = 8;

                        // Keyed by virtual DO name so the second pass can look up the physical
                        // ElementPath for that row.
                        tmpMapNodeDict.Add(item.Cells[0].FormattedValue.ToString(),((cFPNNode)physIED.ChildNodes[itemi]).ElementPath);


                    }
                }
            }


            // Placeholder values and CDC-mismatch rows are excluded; the same checks apply to
            // FormattedValue whether or not Value is null.
            for (int itemj = 0, loopTo1 = virtIED.ChildNodes.Count - 1; itemj <= loopTo1; itemj++)
            {
                foreach (DataGridViewRow DR in MapDOIDataGridView.Rows)
                {
                    if ((DR.Cells[1].FormattedValue.ToString() ?? "") != (CDCNOTMATCHED ?? ""))
                    {
                        if (DR.Cells[1].Value == null)
                        {
                            if ((DR.Cells[1].FormattedValue.ToString() ?? "") != (NOTMAPED ?? ""))
                            {
                                if ((DR.Cells[1].FormattedValue.ToString() ?? "") != (UNMAPPED ?? ""))
                                {
                                    if ((((cFPNNode)virtIED.ChildNodes[itemj]).Name ?? "") == (DR.Cells[0].Value.ToString() ?? ""))
                                    {
                                        doimapList.Add(new KeyValuePair<string, string>(DR.Cells[0].Value.ToString(), DR.Cells[1].FormattedValue.ToString()));
                                        virtIED.ChildNodes[itemj].IsMapped = true;

                                        selectedNodeVirtualIED.Nodes[itemj].ImageIndex = 8;
                                        selectedNodeVirtualIED.Nodes[itemj].SelectedImageIndex = 8;

                                        string tmpElementPath = ((cFPNNode)virtIED.ChildNodes[itemj]).ElementPath;
                                        // MappedNodePath is set only when the first pass found a
                                        // physical DO for this virtual name.
                                        if (tmpMapNodeDict.ContainsKey(DR.Cells[0].Value.ToString()))
                                        {
                                            virtIED.ChildNodes[itemj].MappedNodePath = tmpMapNodeDict[DR.Cells[0].Value.ToString()];
                                        }
                                    }
                                }
                            }
                        }
                        else
                        {
                            if ((DR.Cells[1].FormattedValue.ToString() ?? "") != (NOTMAPED ?? ""))
                            {
                                if ((DR.Cells[1].FormattedValue.ToString() ?? "") != (UNMAPPED ?? ""))
                                {
                                    if ((((cFPNNode)virtIED.ChildNodes[itemj]).Name ?? "") == (DR.Cells[0].Value.ToString() ?? ""))
                                    {
                                        doimapList.Add(new KeyValuePair<string, string>(DR.Cells[0].Value.ToString(), DR.Cells[1].FormattedValue.ToString()));
                                        virtIED.ChildNodes[itemj].IsMapped = true;

                                        selectedNodeVirtualIED.Nodes[itemj].ImageIndex = 8;
                                        selectedNodeVirtualIED.Nodes[itemj].SelectedImageIndex = 8;

                                        string tmpElementPath = ((cFPNNode)virtIED.ChildNodes[itemj]).ElementPath;
                                        if (tmpMapNodeDict.ContainsKey(DR.Cells[0].Value.ToString()))
                                        {
                                            virtIED.ChildNodes[itemj].MappedNodePath = tmpMapNodeDict[DR.Cells[0].Value.ToString()];
                                        }
                                    }
                                }
                            }
                        }
                    }

                }

            }

        }

        /// <summary>
        /// Drops any result and flags the cancel before the dialog closes through the button's
        /// DialogResult.
        /// </summary>
        private void btnCancel_Click(object sender, EventArgs e)
        {
            doimapList.Clear();
            cancelLN = true;
        }

        /// <summary>
        /// Closing treats any active control whose text is not OK's as a cancel, so closing via the
        /// title bar also clears doimapList.
        /// </summary>
        private void frmMapDOIdlg_FormClosed(object sender, System.Windows.Forms.FormClosedEventArgs e)
        {
            if ((((frmMapDOI)sender).ActiveControl.Text ?? "") != (btnOk.Text ?? ""))
            {
                doimapList.Clear();
                cancelLN = true;
            }
        }
    }
}
