namespace P30DModEditor
{
    partial class FORM_CyberSecurityAssignments
    {
        /// <summary>
        /// Required designer variable.
        /// </summary>
        private System.ComponentModel.IContainer components = null;

        /// <summary>
        /// Clean up any resources being used.
        /// </summary>
        /// <param name="disposing">true if managed resources should be disposed; otherwise, false.</param>
        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #region Windows Form Designer generated code

        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(FORM_CyberSecurityAssignments));
            System.Windows.Forms.DataGridViewCellStyle dataGridViewCellStyle1 = new System.Windows.Forms.DataGridViewCellStyle();
            System.Windows.Forms.DataGridViewCellStyle dataGridViewCellStyle2 = new System.Windows.Forms.DataGridViewCellStyle();
            System.Windows.Forms.DataGridViewCellStyle dataGridViewCellStyle3 = new System.Windows.Forms.DataGridViewCellStyle();
            System.Windows.Forms.DataGridViewCellStyle dataGridViewCellStyle4 = new System.Windows.Forms.DataGridViewCellStyle();
            System.Windows.Forms.DataGridViewCellStyle dataGridViewCellStyle5 = new System.Windows.Forms.DataGridViewCellStyle();
            System.Windows.Forms.DataGridViewCellStyle dataGridViewCellStyle6 = new System.Windows.Forms.DataGridViewCellStyle();
            System.Windows.Forms.DataGridViewCellStyle dataGridViewCellStyle7 = new System.Windows.Forms.DataGridViewCellStyle();
            System.Windows.Forms.DataGridViewCellStyle dataGridViewCellStyle8 = new System.Windows.Forms.DataGridViewCellStyle();
            System.Windows.Forms.DataGridViewCellStyle dataGridViewCellStyle9 = new System.Windows.Forms.DataGridViewCellStyle();
            System.Windows.Forms.DataGridViewCellStyle dataGridViewCellStyle10 = new System.Windows.Forms.DataGridViewCellStyle();
            System.Windows.Forms.DataGridViewCellStyle dataGridViewCellStyle11 = new System.Windows.Forms.DataGridViewCellStyle();
            System.Windows.Forms.DataGridViewCellStyle dataGridViewCellStyle12 = new System.Windows.Forms.DataGridViewCellStyle();
            System.Windows.Forms.DataGridViewCellStyle dataGridViewCellStyle13 = new System.Windows.Forms.DataGridViewCellStyle();
            System.Windows.Forms.DataGridViewCellStyle dataGridViewCellStyle14 = new System.Windows.Forms.DataGridViewCellStyle();
            System.Windows.Forms.DataGridViewCellStyle dataGridViewCellStyle15 = new System.Windows.Forms.DataGridViewCellStyle();
            System.Windows.Forms.DataGridViewCellStyle dataGridViewCellStyle16 = new System.Windows.Forms.DataGridViewCellStyle();
            System.Windows.Forms.DataGridViewCellStyle dataGridViewCellStyle17 = new System.Windows.Forms.DataGridViewCellStyle();
            System.Windows.Forms.DataGridViewCellStyle dataGridViewCellStyle18 = new System.Windows.Forms.DataGridViewCellStyle();
            System.Windows.Forms.DataGridViewCellStyle dataGridViewCellStyle19 = new System.Windows.Forms.DataGridViewCellStyle();
            System.Windows.Forms.DataGridViewCellStyle dataGridViewCellStyle20 = new System.Windows.Forms.DataGridViewCellStyle();
            System.Windows.Forms.DataGridViewCellStyle dataGridViewCellStyle21 = new System.Windows.Forms.DataGridViewCellStyle();
            System.Windows.Forms.DataGridViewCellStyle dataGridViewCellStyle22 = new System.Windows.Forms.DataGridViewCellStyle();
            System.Windows.Forms.DataGridViewCellStyle dataGridViewCellStyle23 = new System.Windows.Forms.DataGridViewCellStyle();
            System.Windows.Forms.DataGridViewCellStyle dataGridViewCellStyle24 = new System.Windows.Forms.DataGridViewCellStyle();
            System.Windows.Forms.DataGridViewCellStyle dataGridViewCellStyle25 = new System.Windows.Forms.DataGridViewCellStyle();
            System.Windows.Forms.DataGridViewCellStyle dataGridViewCellStyle26 = new System.Windows.Forms.DataGridViewCellStyle();
            System.Windows.Forms.DataGridViewCellStyle dataGridViewCellStyle27 = new System.Windows.Forms.DataGridViewCellStyle();
            this.tcCyberSecAssignments = new System.Windows.Forms.TabControl();
            this.tpMPObjectsTree = new System.Windows.Forms.TabPage();
            this.dgvMPAObjects = new System.Windows.Forms.DataGridView();
            this.tvDModTree = new System.Windows.Forms.TreeView();
            this.tpMPObjects = new System.Windows.Forms.TabPage();
            this.dgvCSAforParameters = new System.Windows.Forms.DataGridView();
            this.contextMenuStrip1 = new System.Windows.Forms.ContextMenuStrip(this.components);
            this.searchToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.searchContinueToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.tpP30Actions = new System.Windows.Forms.TabPage();
            this.dgvCSAforP30Actions = new System.Windows.Forms.DataGridView();
            this.tbcDescriptionAcsActn = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.tbcP30ActnAcsActn = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.tbcTlgrIDAcsActn = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.tbcTlgrByte2AcsActn = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.tbcFUNAcsActn = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.tbcINFAcsActn = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.cbcCsObjAcsActn = new System.Windows.Forms.DataGridViewComboBoxColumn();
            this.tbcCSActAcsActn = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.tpCSObjects = new System.Windows.Forms.TabPage();
            this.dgvCSObjetcs = new System.Windows.Forms.DataGridView();
            this.tbcObjectID = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.tbcObjectName = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.tpOperObjects = new System.Windows.Forms.TabPage();
            this.dgvCSAforOperations = new System.Windows.Forms.DataGridView();
            this.tbcFunctionName = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.tbcTlgrID = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.tbcFUN = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.tbcINF = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.tbcP30Actn = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.cbcCSObjectOper = new System.Windows.Forms.DataGridViewComboBoxColumn();
            this.tpOperActions = new System.Windows.Forms.TabPage();
            this.dgvCSAforActions = new System.Windows.Forms.DataGridView();
            this.tbcP30ActionOperObj = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.tbcASDUAction = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.tbcCSAction = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.btnRestoreDefault = new System.Windows.Forms.Button();
            this.btnClose = new System.Windows.Forms.Button();
            this.btnRestoreAll = new System.Windows.Forms.Button();
            this.btnRestoreSelection = new System.Windows.Forms.Button();
            this.btnPrintAll = new System.Windows.Forms.Button();
            this.saveFileDialog1 = new System.Windows.Forms.SaveFileDialog();
            this.toolTipClose = new System.Windows.Forms.ToolTip(this.components);
            this.btnSearch = new System.Windows.Forms.Button();
            this.btnSearchContinue = new System.Windows.Forms.Button();
            this.toolTipSearch = new System.Windows.Forms.ToolTip(this.components);
            this.toolTipSearchCont = new System.Windows.Forms.ToolTip(this.components);
            this.toolTipResetSel = new System.Windows.Forms.ToolTip(this.components);
            this.toolTipResetAll = new System.Windows.Forms.ToolTip(this.components);
            this.toolTipResetDefault = new System.Windows.Forms.ToolTip(this.components);
            this.toolTipPrintAll = new System.Windows.Forms.ToolTip(this.components);
            this.toolTipLookUpTable = new System.Windows.Forms.ToolTip(this.components);
            this.btnCancel = new System.Windows.Forms.Button();
            this.toolTipMPAttribute = new System.Windows.Forms.ToolTip(this.components);
            this.tbcChangeImage = new System.Windows.Forms.DataGridViewImageColumn();
            this.tbcCspIndexList = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.tbcCspMPAddrList = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.tbcCspRefDescrptnList = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.tbcCspRegDescrptnList = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.cbcCspObjectMP = new System.Windows.Forms.DataGridViewComboBoxColumn();
            this.tbcCspParamListMPAttrib = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.tbcCspRowImagesMPTree = new System.Windows.Forms.DataGridViewImageColumn();
            this.tbcCspMPAddress = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.tbcCspRefDescription = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.tbcCspRegDescription = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.cbcCspObjectMPTree = new System.Windows.Forms.DataGridViewComboBoxColumn();
            this.tbcCspMPAttrib = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.tbcCspMPIndexMPTree = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.tcCyberSecAssignments.SuspendLayout();
            this.tpMPObjectsTree.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.dgvMPAObjects)).BeginInit();
            this.tpMPObjects.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.dgvCSAforParameters)).BeginInit();
            this.contextMenuStrip1.SuspendLayout();
            this.tpP30Actions.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.dgvCSAforP30Actions)).BeginInit();
            this.tpCSObjects.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.dgvCSObjetcs)).BeginInit();
            this.tpOperObjects.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.dgvCSAforOperations)).BeginInit();
            this.tpOperActions.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.dgvCSAforActions)).BeginInit();
            this.SuspendLayout();
            // 
            // tcCyberSecAssignments
            // 
            resources.ApplyResources(this.tcCyberSecAssignments, "tcCyberSecAssignments");
            this.tcCyberSecAssignments.Controls.Add(this.tpMPObjectsTree);
            this.tcCyberSecAssignments.Controls.Add(this.tpMPObjects);
            this.tcCyberSecAssignments.Controls.Add(this.tpP30Actions);
            this.tcCyberSecAssignments.Controls.Add(this.tpCSObjects);
            this.tcCyberSecAssignments.Controls.Add(this.tpOperObjects);
            this.tcCyberSecAssignments.Controls.Add(this.tpOperActions);
            this.tcCyberSecAssignments.Name = "tcCyberSecAssignments";
            this.tcCyberSecAssignments.SelectedIndex = 0;
            this.tcCyberSecAssignments.Selected += new System.Windows.Forms.TabControlEventHandler(this.tcCyberSecAssignments_Selected);
            // 
            // tpMPObjectsTree
            // 
            this.tpMPObjectsTree.Controls.Add(this.dgvMPAObjects);
            this.tpMPObjectsTree.Controls.Add(this.tvDModTree);
            resources.ApplyResources(this.tpMPObjectsTree, "tpMPObjectsTree");
            this.tpMPObjectsTree.Name = "tpMPObjectsTree";
            this.tpMPObjectsTree.UseVisualStyleBackColor = true;
            this.tpMPObjectsTree.Enter += new System.EventHandler(this.tpMPObjectsTree_Enter);
            // 
            // dgvMPAObjects
            // 
            this.dgvMPAObjects.AllowUserToAddRows = false;
            this.dgvMPAObjects.AllowUserToDeleteRows = false;
            resources.ApplyResources(this.dgvMPAObjects, "dgvMPAObjects");
            this.dgvMPAObjects.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill;
            this.dgvMPAObjects.AutoSizeRowsMode = System.Windows.Forms.DataGridViewAutoSizeRowsMode.AllCells;
            this.dgvMPAObjects.BackgroundColor = System.Drawing.Color.AliceBlue;
            dataGridViewCellStyle1.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft;
            dataGridViewCellStyle1.BackColor = System.Drawing.SystemColors.Control;
            dataGridViewCellStyle1.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            dataGridViewCellStyle1.ForeColor = System.Drawing.SystemColors.WindowText;
            dataGridViewCellStyle1.SelectionBackColor = System.Drawing.SystemColors.Highlight;
            dataGridViewCellStyle1.SelectionForeColor = System.Drawing.SystemColors.HighlightText;
            dataGridViewCellStyle1.WrapMode = System.Windows.Forms.DataGridViewTriState.True;
            this.dgvMPAObjects.ColumnHeadersDefaultCellStyle = dataGridViewCellStyle1;
            this.dgvMPAObjects.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize;
            this.dgvMPAObjects.Columns.AddRange(new System.Windows.Forms.DataGridViewColumn[] {
            this.tbcCspRowImagesMPTree,
            this.tbcCspMPAddress,
            this.tbcCspRefDescription,
            this.tbcCspRegDescription,
            this.cbcCspObjectMPTree,
            this.tbcCspMPAttrib,
            this.tbcCspMPIndexMPTree});
            dataGridViewCellStyle2.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft;
            dataGridViewCellStyle2.BackColor = System.Drawing.SystemColors.Window;
            dataGridViewCellStyle2.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            dataGridViewCellStyle2.ForeColor = System.Drawing.SystemColors.ControlText;
            dataGridViewCellStyle2.SelectionBackColor = System.Drawing.SystemColors.Highlight;
            dataGridViewCellStyle2.SelectionForeColor = System.Drawing.SystemColors.HighlightText;
            dataGridViewCellStyle2.WrapMode = System.Windows.Forms.DataGridViewTriState.False;
            this.dgvMPAObjects.DefaultCellStyle = dataGridViewCellStyle2;
            this.dgvMPAObjects.Name = "dgvMPAObjects";
            dataGridViewCellStyle3.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft;
            dataGridViewCellStyle3.BackColor = System.Drawing.SystemColors.Control;
            dataGridViewCellStyle3.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            dataGridViewCellStyle3.ForeColor = System.Drawing.SystemColors.WindowText;
            dataGridViewCellStyle3.SelectionBackColor = System.Drawing.SystemColors.Highlight;
            dataGridViewCellStyle3.SelectionForeColor = System.Drawing.SystemColors.HighlightText;
            dataGridViewCellStyle3.WrapMode = System.Windows.Forms.DataGridViewTriState.True;
            this.dgvMPAObjects.RowHeadersDefaultCellStyle = dataGridViewCellStyle3;
            this.dgvMPAObjects.RowHeadersVisible = false;
            this.dgvMPAObjects.ShowCellToolTips = false;
            this.dgvMPAObjects.CellContentClick += new System.Windows.Forms.DataGridViewCellEventHandler(this.dgvMPAObjects_CellContentClick);
            this.dgvMPAObjects.CellMouseEnter += new System.Windows.Forms.DataGridViewCellEventHandler(this.dgvMPAObjects_CellMouseEnter);
            this.dgvMPAObjects.CellMouseUp += new System.Windows.Forms.DataGridViewCellMouseEventHandler(this.dgvMPAObjects_CellMouseUp);
            this.dgvMPAObjects.CellValueChanged += new System.Windows.Forms.DataGridViewCellEventHandler(this.dgvMPAObjects_CellValueChanged);
            // 
            // tvDModTree
            // 
            this.tvDModTree.HideSelection = false;
            resources.ApplyResources(this.tvDModTree, "tvDModTree");
            this.tvDModTree.Name = "tvDModTree";
            this.tvDModTree.AfterSelect += new System.Windows.Forms.TreeViewEventHandler(this.tvDModTree_AfterSelect);
            // 
            // tpMPObjects
            // 
            this.tpMPObjects.Controls.Add(this.dgvCSAforParameters);
            resources.ApplyResources(this.tpMPObjects, "tpMPObjects");
            this.tpMPObjects.Name = "tpMPObjects";
            this.tpMPObjects.UseVisualStyleBackColor = true;
            this.tpMPObjects.Enter += new System.EventHandler(this.tpMPObjects_Enter);
            // 
            // dgvCSAforParameters
            // 
            this.dgvCSAforParameters.AllowUserToAddRows = false;
            this.dgvCSAforParameters.AllowUserToDeleteRows = false;
            this.dgvCSAforParameters.BackgroundColor = System.Drawing.SystemColors.ControlLight;
            dataGridViewCellStyle4.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft;
            dataGridViewCellStyle4.BackColor = System.Drawing.SystemColors.Control;
            dataGridViewCellStyle4.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            dataGridViewCellStyle4.ForeColor = System.Drawing.SystemColors.WindowText;
            dataGridViewCellStyle4.SelectionBackColor = System.Drawing.SystemColors.Highlight;
            dataGridViewCellStyle4.SelectionForeColor = System.Drawing.SystemColors.HighlightText;
            dataGridViewCellStyle4.WrapMode = System.Windows.Forms.DataGridViewTriState.True;
            this.dgvCSAforParameters.ColumnHeadersDefaultCellStyle = dataGridViewCellStyle4;
            this.dgvCSAforParameters.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize;
            this.dgvCSAforParameters.Columns.AddRange(new System.Windows.Forms.DataGridViewColumn[] {
            this.tbcChangeImage,
            this.tbcCspIndexList,
            this.tbcCspMPAddrList,
            this.tbcCspRefDescrptnList,
            this.tbcCspRegDescrptnList,
            this.cbcCspObjectMP,
            this.tbcCspParamListMPAttrib});
            dataGridViewCellStyle5.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft;
            dataGridViewCellStyle5.BackColor = System.Drawing.SystemColors.Window;
            dataGridViewCellStyle5.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            dataGridViewCellStyle5.ForeColor = System.Drawing.SystemColors.ControlText;
            dataGridViewCellStyle5.SelectionBackColor = System.Drawing.SystemColors.Highlight;
            dataGridViewCellStyle5.SelectionForeColor = System.Drawing.SystemColors.HighlightText;
            dataGridViewCellStyle5.WrapMode = System.Windows.Forms.DataGridViewTriState.False;
            this.dgvCSAforParameters.DefaultCellStyle = dataGridViewCellStyle5;
            resources.ApplyResources(this.dgvCSAforParameters, "dgvCSAforParameters");
            this.dgvCSAforParameters.Name = "dgvCSAforParameters";
            dataGridViewCellStyle6.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft;
            dataGridViewCellStyle6.BackColor = System.Drawing.SystemColors.Control;
            dataGridViewCellStyle6.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            dataGridViewCellStyle6.ForeColor = System.Drawing.SystemColors.WindowText;
            dataGridViewCellStyle6.SelectionBackColor = System.Drawing.SystemColors.Highlight;
            dataGridViewCellStyle6.SelectionForeColor = System.Drawing.SystemColors.HighlightText;
            dataGridViewCellStyle6.WrapMode = System.Windows.Forms.DataGridViewTriState.True;
            this.dgvCSAforParameters.RowHeadersDefaultCellStyle = dataGridViewCellStyle6;
            this.dgvCSAforParameters.RowHeadersVisible = false;
            this.dgvCSAforParameters.ShowCellToolTips = false;
            this.dgvCSAforParameters.CellContentDoubleClick += new System.Windows.Forms.DataGridViewCellEventHandler(this.dgvCSAforParameters_CellContentDoubleClick);
            this.dgvCSAforParameters.CellMouseEnter += new System.Windows.Forms.DataGridViewCellEventHandler(this.dgvCSAforParameters_CellMouseEnter);
            this.dgvCSAforParameters.CellValueChanged += new System.Windows.Forms.DataGridViewCellEventHandler(this.dgvCSAforParameters_CellValueChanged);
            this.dgvCSAforParameters.KeyDown += new System.Windows.Forms.KeyEventHandler(this.dgvCSAforParameters_KeyDown);
            // 
            // contextMenuStrip1
            // 
            this.contextMenuStrip1.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.searchToolStripMenuItem,
            this.searchContinueToolStripMenuItem});
            this.contextMenuStrip1.Name = "contextMenuStrip1";
            resources.ApplyResources(this.contextMenuStrip1, "contextMenuStrip1");
            // 
            // searchToolStripMenuItem
            // 
            this.searchToolStripMenuItem.Name = "searchToolStripMenuItem";
            resources.ApplyResources(this.searchToolStripMenuItem, "searchToolStripMenuItem");
            this.searchToolStripMenuItem.Click += new System.EventHandler(this.searchToolStripMenuItem_Click);
            // 
            // searchContinueToolStripMenuItem
            // 
            this.searchContinueToolStripMenuItem.Name = "searchContinueToolStripMenuItem";
            resources.ApplyResources(this.searchContinueToolStripMenuItem, "searchContinueToolStripMenuItem");
            this.searchContinueToolStripMenuItem.Click += new System.EventHandler(this.searchContinueToolStripMenuItem_Click);
            // 
            // tpP30Actions
            // 
            this.tpP30Actions.Controls.Add(this.dgvCSAforP30Actions);
            resources.ApplyResources(this.tpP30Actions, "tpP30Actions");
            this.tpP30Actions.Name = "tpP30Actions";
            this.tpP30Actions.UseVisualStyleBackColor = true;
            this.tpP30Actions.Enter += new System.EventHandler(this.tpP30Actions_Enter);
            // 
            // dgvCSAforP30Actions
            // 
            this.dgvCSAforP30Actions.AllowUserToAddRows = false;
            this.dgvCSAforP30Actions.AllowUserToDeleteRows = false;
            this.dgvCSAforP30Actions.BackgroundColor = System.Drawing.SystemColors.ControlLight;
            dataGridViewCellStyle7.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft;
            dataGridViewCellStyle7.BackColor = System.Drawing.SystemColors.Control;
            dataGridViewCellStyle7.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            dataGridViewCellStyle7.ForeColor = System.Drawing.SystemColors.WindowText;
            dataGridViewCellStyle7.SelectionBackColor = System.Drawing.SystemColors.Highlight;
            dataGridViewCellStyle7.SelectionForeColor = System.Drawing.SystemColors.HighlightText;
            dataGridViewCellStyle7.WrapMode = System.Windows.Forms.DataGridViewTriState.True;
            this.dgvCSAforP30Actions.ColumnHeadersDefaultCellStyle = dataGridViewCellStyle7;
            this.dgvCSAforP30Actions.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize;
            this.dgvCSAforP30Actions.Columns.AddRange(new System.Windows.Forms.DataGridViewColumn[] {
            this.tbcDescriptionAcsActn,
            this.tbcP30ActnAcsActn,
            this.tbcTlgrIDAcsActn,
            this.tbcTlgrByte2AcsActn,
            this.tbcFUNAcsActn,
            this.tbcINFAcsActn,
            this.cbcCsObjAcsActn,
            this.tbcCSActAcsActn});
            dataGridViewCellStyle8.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft;
            dataGridViewCellStyle8.BackColor = System.Drawing.SystemColors.Window;
            dataGridViewCellStyle8.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            dataGridViewCellStyle8.ForeColor = System.Drawing.SystemColors.ControlText;
            dataGridViewCellStyle8.SelectionBackColor = System.Drawing.SystemColors.Highlight;
            dataGridViewCellStyle8.SelectionForeColor = System.Drawing.SystemColors.HighlightText;
            dataGridViewCellStyle8.WrapMode = System.Windows.Forms.DataGridViewTriState.False;
            this.dgvCSAforP30Actions.DefaultCellStyle = dataGridViewCellStyle8;
            resources.ApplyResources(this.dgvCSAforP30Actions, "dgvCSAforP30Actions");
            this.dgvCSAforP30Actions.Name = "dgvCSAforP30Actions";
            dataGridViewCellStyle9.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft;
            dataGridViewCellStyle9.BackColor = System.Drawing.SystemColors.Control;
            dataGridViewCellStyle9.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            dataGridViewCellStyle9.ForeColor = System.Drawing.SystemColors.WindowText;
            dataGridViewCellStyle9.SelectionBackColor = System.Drawing.SystemColors.Highlight;
            dataGridViewCellStyle9.SelectionForeColor = System.Drawing.SystemColors.HighlightText;
            dataGridViewCellStyle9.WrapMode = System.Windows.Forms.DataGridViewTriState.True;
            this.dgvCSAforP30Actions.RowHeadersDefaultCellStyle = dataGridViewCellStyle9;
            this.dgvCSAforP30Actions.RowHeadersVisible = false;
            // 
            // tbcDescriptionAcsActn
            // 
            dataGridViewCellStyle10.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            dataGridViewCellStyle10.ForeColor = System.Drawing.Color.Gray;
            this.tbcDescriptionAcsActn.DefaultCellStyle = dataGridViewCellStyle10;
            resources.ApplyResources(this.tbcDescriptionAcsActn, "tbcDescriptionAcsActn");
            this.tbcDescriptionAcsActn.Name = "tbcDescriptionAcsActn";
            this.tbcDescriptionAcsActn.ReadOnly = true;
            // 
            // tbcP30ActnAcsActn
            // 
            resources.ApplyResources(this.tbcP30ActnAcsActn, "tbcP30ActnAcsActn");
            this.tbcP30ActnAcsActn.Name = "tbcP30ActnAcsActn";
            this.tbcP30ActnAcsActn.ReadOnly = true;
            // 
            // tbcTlgrIDAcsActn
            // 
            dataGridViewCellStyle11.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleRight;
            this.tbcTlgrIDAcsActn.DefaultCellStyle = dataGridViewCellStyle11;
            resources.ApplyResources(this.tbcTlgrIDAcsActn, "tbcTlgrIDAcsActn");
            this.tbcTlgrIDAcsActn.Name = "tbcTlgrIDAcsActn";
            this.tbcTlgrIDAcsActn.ReadOnly = true;
            // 
            // tbcTlgrByte2AcsActn
            // 
            resources.ApplyResources(this.tbcTlgrByte2AcsActn, "tbcTlgrByte2AcsActn");
            this.tbcTlgrByte2AcsActn.Name = "tbcTlgrByte2AcsActn";
            this.tbcTlgrByte2AcsActn.ReadOnly = true;
            // 
            // tbcFUNAcsActn
            // 
            dataGridViewCellStyle12.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleRight;
            this.tbcFUNAcsActn.DefaultCellStyle = dataGridViewCellStyle12;
            resources.ApplyResources(this.tbcFUNAcsActn, "tbcFUNAcsActn");
            this.tbcFUNAcsActn.Name = "tbcFUNAcsActn";
            this.tbcFUNAcsActn.ReadOnly = true;
            // 
            // tbcINFAcsActn
            // 
            dataGridViewCellStyle13.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleRight;
            this.tbcINFAcsActn.DefaultCellStyle = dataGridViewCellStyle13;
            resources.ApplyResources(this.tbcINFAcsActn, "tbcINFAcsActn");
            this.tbcINFAcsActn.Name = "tbcINFAcsActn";
            this.tbcINFAcsActn.ReadOnly = true;
            // 
            // cbcCsObjAcsActn
            // 
            this.cbcCsObjAcsActn.DisplayStyle = System.Windows.Forms.DataGridViewComboBoxDisplayStyle.ComboBox;
            this.cbcCsObjAcsActn.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
            resources.ApplyResources(this.cbcCsObjAcsActn, "cbcCsObjAcsActn");
            this.cbcCsObjAcsActn.Name = "cbcCsObjAcsActn";
            this.cbcCsObjAcsActn.Resizable = System.Windows.Forms.DataGridViewTriState.True;
            this.cbcCsObjAcsActn.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Automatic;
            // 
            // tbcCSActAcsActn
            // 
            resources.ApplyResources(this.tbcCSActAcsActn, "tbcCSActAcsActn");
            this.tbcCSActAcsActn.Name = "tbcCSActAcsActn";
            // 
            // tpCSObjects
            // 
            this.tpCSObjects.Controls.Add(this.dgvCSObjetcs);
            resources.ApplyResources(this.tpCSObjects, "tpCSObjects");
            this.tpCSObjects.Name = "tpCSObjects";
            this.tpCSObjects.UseVisualStyleBackColor = true;
            this.tpCSObjects.Enter += new System.EventHandler(this.tpCSObjects_Enter);
            // 
            // dgvCSObjetcs
            // 
            this.dgvCSObjetcs.AllowUserToAddRows = false;
            this.dgvCSObjetcs.AllowUserToDeleteRows = false;
            this.dgvCSObjetcs.BackgroundColor = System.Drawing.SystemColors.ControlLight;
            dataGridViewCellStyle14.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft;
            dataGridViewCellStyle14.BackColor = System.Drawing.SystemColors.Control;
            dataGridViewCellStyle14.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            dataGridViewCellStyle14.ForeColor = System.Drawing.SystemColors.WindowText;
            dataGridViewCellStyle14.SelectionBackColor = System.Drawing.SystemColors.Highlight;
            dataGridViewCellStyle14.SelectionForeColor = System.Drawing.SystemColors.HighlightText;
            dataGridViewCellStyle14.WrapMode = System.Windows.Forms.DataGridViewTriState.True;
            this.dgvCSObjetcs.ColumnHeadersDefaultCellStyle = dataGridViewCellStyle14;
            this.dgvCSObjetcs.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize;
            this.dgvCSObjetcs.Columns.AddRange(new System.Windows.Forms.DataGridViewColumn[] {
            this.tbcObjectID,
            this.tbcObjectName});
            dataGridViewCellStyle15.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft;
            dataGridViewCellStyle15.BackColor = System.Drawing.SystemColors.Window;
            dataGridViewCellStyle15.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            dataGridViewCellStyle15.ForeColor = System.Drawing.SystemColors.ControlText;
            dataGridViewCellStyle15.SelectionBackColor = System.Drawing.SystemColors.Highlight;
            dataGridViewCellStyle15.SelectionForeColor = System.Drawing.SystemColors.HighlightText;
            dataGridViewCellStyle15.WrapMode = System.Windows.Forms.DataGridViewTriState.False;
            this.dgvCSObjetcs.DefaultCellStyle = dataGridViewCellStyle15;
            resources.ApplyResources(this.dgvCSObjetcs, "dgvCSObjetcs");
            this.dgvCSObjetcs.Name = "dgvCSObjetcs";
            dataGridViewCellStyle16.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft;
            dataGridViewCellStyle16.BackColor = System.Drawing.SystemColors.Control;
            dataGridViewCellStyle16.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            dataGridViewCellStyle16.ForeColor = System.Drawing.SystemColors.WindowText;
            dataGridViewCellStyle16.SelectionBackColor = System.Drawing.SystemColors.Highlight;
            dataGridViewCellStyle16.SelectionForeColor = System.Drawing.SystemColors.HighlightText;
            dataGridViewCellStyle16.WrapMode = System.Windows.Forms.DataGridViewTriState.True;
            this.dgvCSObjetcs.RowHeadersDefaultCellStyle = dataGridViewCellStyle16;
            this.dgvCSObjetcs.RowHeadersVisible = false;
            // 
            // tbcObjectID
            // 
            dataGridViewCellStyle17.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter;
            this.tbcObjectID.DefaultCellStyle = dataGridViewCellStyle17;
            resources.ApplyResources(this.tbcObjectID, "tbcObjectID");
            this.tbcObjectID.Name = "tbcObjectID";
            this.tbcObjectID.ReadOnly = true;
            // 
            // tbcObjectName
            // 
            resources.ApplyResources(this.tbcObjectName, "tbcObjectName");
            this.tbcObjectName.Name = "tbcObjectName";
            this.tbcObjectName.ReadOnly = true;
            // 
            // tpOperObjects
            // 
            this.tpOperObjects.Controls.Add(this.dgvCSAforOperations);
            resources.ApplyResources(this.tpOperObjects, "tpOperObjects");
            this.tpOperObjects.Name = "tpOperObjects";
            this.tpOperObjects.UseVisualStyleBackColor = true;
            this.tpOperObjects.Enter += new System.EventHandler(this.tpOperObjects_Enter);
            // 
            // dgvCSAforOperations
            // 
            this.dgvCSAforOperations.AllowUserToAddRows = false;
            this.dgvCSAforOperations.AllowUserToDeleteRows = false;
            this.dgvCSAforOperations.BackgroundColor = System.Drawing.SystemColors.ControlLight;
            dataGridViewCellStyle18.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft;
            dataGridViewCellStyle18.BackColor = System.Drawing.SystemColors.Control;
            dataGridViewCellStyle18.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            dataGridViewCellStyle18.ForeColor = System.Drawing.SystemColors.WindowText;
            dataGridViewCellStyle18.SelectionBackColor = System.Drawing.SystemColors.Highlight;
            dataGridViewCellStyle18.SelectionForeColor = System.Drawing.SystemColors.HighlightText;
            dataGridViewCellStyle18.WrapMode = System.Windows.Forms.DataGridViewTriState.True;
            this.dgvCSAforOperations.ColumnHeadersDefaultCellStyle = dataGridViewCellStyle18;
            this.dgvCSAforOperations.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize;
            this.dgvCSAforOperations.Columns.AddRange(new System.Windows.Forms.DataGridViewColumn[] {
            this.tbcFunctionName,
            this.tbcTlgrID,
            this.tbcFUN,
            this.tbcINF,
            this.tbcP30Actn,
            this.cbcCSObjectOper});
            dataGridViewCellStyle19.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft;
            dataGridViewCellStyle19.BackColor = System.Drawing.SystemColors.Window;
            dataGridViewCellStyle19.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            dataGridViewCellStyle19.ForeColor = System.Drawing.SystemColors.ControlText;
            dataGridViewCellStyle19.SelectionBackColor = System.Drawing.SystemColors.Highlight;
            dataGridViewCellStyle19.SelectionForeColor = System.Drawing.SystemColors.HighlightText;
            dataGridViewCellStyle19.WrapMode = System.Windows.Forms.DataGridViewTriState.False;
            this.dgvCSAforOperations.DefaultCellStyle = dataGridViewCellStyle19;
            resources.ApplyResources(this.dgvCSAforOperations, "dgvCSAforOperations");
            this.dgvCSAforOperations.Name = "dgvCSAforOperations";
            dataGridViewCellStyle20.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft;
            dataGridViewCellStyle20.BackColor = System.Drawing.SystemColors.Control;
            dataGridViewCellStyle20.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            dataGridViewCellStyle20.ForeColor = System.Drawing.SystemColors.WindowText;
            dataGridViewCellStyle20.SelectionBackColor = System.Drawing.SystemColors.Highlight;
            dataGridViewCellStyle20.SelectionForeColor = System.Drawing.SystemColors.HighlightText;
            dataGridViewCellStyle20.WrapMode = System.Windows.Forms.DataGridViewTriState.True;
            this.dgvCSAforOperations.RowHeadersDefaultCellStyle = dataGridViewCellStyle20;
            this.dgvCSAforOperations.RowHeadersVisible = false;
            // 
            // tbcFunctionName
            // 
            resources.ApplyResources(this.tbcFunctionName, "tbcFunctionName");
            this.tbcFunctionName.Name = "tbcFunctionName";
            this.tbcFunctionName.ReadOnly = true;
            // 
            // tbcTlgrID
            // 
            dataGridViewCellStyle21.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleRight;
            this.tbcTlgrID.DefaultCellStyle = dataGridViewCellStyle21;
            resources.ApplyResources(this.tbcTlgrID, "tbcTlgrID");
            this.tbcTlgrID.Name = "tbcTlgrID";
            this.tbcTlgrID.ReadOnly = true;
            // 
            // tbcFUN
            // 
            dataGridViewCellStyle22.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleRight;
            this.tbcFUN.DefaultCellStyle = dataGridViewCellStyle22;
            resources.ApplyResources(this.tbcFUN, "tbcFUN");
            this.tbcFUN.Name = "tbcFUN";
            this.tbcFUN.ReadOnly = true;
            // 
            // tbcINF
            // 
            dataGridViewCellStyle23.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleRight;
            this.tbcINF.DefaultCellStyle = dataGridViewCellStyle23;
            resources.ApplyResources(this.tbcINF, "tbcINF");
            this.tbcINF.Name = "tbcINF";
            this.tbcINF.ReadOnly = true;
            // 
            // tbcP30Actn
            // 
            resources.ApplyResources(this.tbcP30Actn, "tbcP30Actn");
            this.tbcP30Actn.Name = "tbcP30Actn";
            this.tbcP30Actn.ReadOnly = true;
            // 
            // cbcCSObjectOper
            // 
            this.cbcCSObjectOper.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None;
            this.cbcCSObjectOper.DisplayStyle = System.Windows.Forms.DataGridViewComboBoxDisplayStyle.ComboBox;
            this.cbcCSObjectOper.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
            resources.ApplyResources(this.cbcCSObjectOper, "cbcCSObjectOper");
            this.cbcCSObjectOper.Name = "cbcCSObjectOper";
            this.cbcCSObjectOper.Resizable = System.Windows.Forms.DataGridViewTriState.True;
            this.cbcCSObjectOper.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Automatic;
            // 
            // tpOperActions
            // 
            this.tpOperActions.Controls.Add(this.dgvCSAforActions);
            resources.ApplyResources(this.tpOperActions, "tpOperActions");
            this.tpOperActions.Name = "tpOperActions";
            this.tpOperActions.UseVisualStyleBackColor = true;
            this.tpOperActions.Enter += new System.EventHandler(this.tpOperActions_Enter);
            // 
            // dgvCSAforActions
            // 
            this.dgvCSAforActions.AllowUserToAddRows = false;
            this.dgvCSAforActions.AllowUserToDeleteRows = false;
            this.dgvCSAforActions.BackgroundColor = System.Drawing.SystemColors.ControlLight;
            dataGridViewCellStyle24.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft;
            dataGridViewCellStyle24.BackColor = System.Drawing.SystemColors.Control;
            dataGridViewCellStyle24.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            dataGridViewCellStyle24.ForeColor = System.Drawing.SystemColors.WindowText;
            dataGridViewCellStyle24.SelectionBackColor = System.Drawing.SystemColors.Highlight;
            dataGridViewCellStyle24.SelectionForeColor = System.Drawing.SystemColors.HighlightText;
            dataGridViewCellStyle24.WrapMode = System.Windows.Forms.DataGridViewTriState.True;
            this.dgvCSAforActions.ColumnHeadersDefaultCellStyle = dataGridViewCellStyle24;
            this.dgvCSAforActions.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize;
            this.dgvCSAforActions.Columns.AddRange(new System.Windows.Forms.DataGridViewColumn[] {
            this.tbcP30ActionOperObj,
            this.tbcASDUAction,
            this.tbcCSAction});
            dataGridViewCellStyle25.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft;
            dataGridViewCellStyle25.BackColor = System.Drawing.SystemColors.Window;
            dataGridViewCellStyle25.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            dataGridViewCellStyle25.ForeColor = System.Drawing.SystemColors.ControlText;
            dataGridViewCellStyle25.SelectionBackColor = System.Drawing.SystemColors.Highlight;
            dataGridViewCellStyle25.SelectionForeColor = System.Drawing.SystemColors.HighlightText;
            dataGridViewCellStyle25.WrapMode = System.Windows.Forms.DataGridViewTriState.False;
            this.dgvCSAforActions.DefaultCellStyle = dataGridViewCellStyle25;
            resources.ApplyResources(this.dgvCSAforActions, "dgvCSAforActions");
            this.dgvCSAforActions.Name = "dgvCSAforActions";
            dataGridViewCellStyle26.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft;
            dataGridViewCellStyle26.BackColor = System.Drawing.SystemColors.Control;
            dataGridViewCellStyle26.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            dataGridViewCellStyle26.ForeColor = System.Drawing.SystemColors.WindowText;
            dataGridViewCellStyle26.SelectionBackColor = System.Drawing.SystemColors.Highlight;
            dataGridViewCellStyle26.SelectionForeColor = System.Drawing.SystemColors.HighlightText;
            dataGridViewCellStyle26.WrapMode = System.Windows.Forms.DataGridViewTriState.True;
            this.dgvCSAforActions.RowHeadersDefaultCellStyle = dataGridViewCellStyle26;
            this.dgvCSAforActions.RowHeadersVisible = false;
            // 
            // tbcP30ActionOperObj
            // 
            resources.ApplyResources(this.tbcP30ActionOperObj, "tbcP30ActionOperObj");
            this.tbcP30ActionOperObj.Name = "tbcP30ActionOperObj";
            this.tbcP30ActionOperObj.ReadOnly = true;
            // 
            // tbcASDUAction
            // 
            dataGridViewCellStyle27.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleRight;
            this.tbcASDUAction.DefaultCellStyle = dataGridViewCellStyle27;
            resources.ApplyResources(this.tbcASDUAction, "tbcASDUAction");
            this.tbcASDUAction.Name = "tbcASDUAction";
            this.tbcASDUAction.ReadOnly = true;
            // 
            // tbcCSAction
            // 
            resources.ApplyResources(this.tbcCSAction, "tbcCSAction");
            this.tbcCSAction.Name = "tbcCSAction";
            this.tbcCSAction.ReadOnly = true;
            // 
            // btnRestoreDefault
            // 
            resources.ApplyResources(this.btnRestoreDefault, "btnRestoreDefault");
            this.btnRestoreDefault.Name = "btnRestoreDefault";
            this.btnRestoreDefault.UseVisualStyleBackColor = true;
            this.btnRestoreDefault.Click += new System.EventHandler(this.btnRestoreDefault_Click);
            // 
            // btnClose
            // 
            resources.ApplyResources(this.btnClose, "btnClose");
            this.btnClose.Name = "btnClose";
            this.btnClose.UseVisualStyleBackColor = true;
            this.btnClose.Click += new System.EventHandler(this.btnClose_Click);
            // 
            // btnRestoreAll
            // 
            resources.ApplyResources(this.btnRestoreAll, "btnRestoreAll");
            this.btnRestoreAll.Name = "btnRestoreAll";
            this.btnRestoreAll.UseVisualStyleBackColor = true;
            this.btnRestoreAll.Click += new System.EventHandler(this.btnRestoreAll_Click);
            // 
            // btnRestoreSelection
            // 
            resources.ApplyResources(this.btnRestoreSelection, "btnRestoreSelection");
            this.btnRestoreSelection.Name = "btnRestoreSelection";
            this.btnRestoreSelection.UseVisualStyleBackColor = true;
            this.btnRestoreSelection.Click += new System.EventHandler(this.btnRestoreSelection_Click);
            // 
            // btnPrintAll
            // 
            resources.ApplyResources(this.btnPrintAll, "btnPrintAll");
            this.btnPrintAll.Name = "btnPrintAll";
            this.btnPrintAll.UseVisualStyleBackColor = true;
            this.btnPrintAll.Click += new System.EventHandler(this.btnPrintAll_Click);
            // 
            // btnSearch
            // 
            resources.ApplyResources(this.btnSearch, "btnSearch");
            this.btnSearch.Name = "btnSearch";
            this.btnSearch.UseVisualStyleBackColor = true;
            this.btnSearch.Click += new System.EventHandler(this.btnSearch_Click);
            // 
            // btnSearchContinue
            // 
            resources.ApplyResources(this.btnSearchContinue, "btnSearchContinue");
            this.btnSearchContinue.Name = "btnSearchContinue";
            this.btnSearchContinue.UseVisualStyleBackColor = true;
            this.btnSearchContinue.Click += new System.EventHandler(this.btnSearchContinue_Click);
            // 
            // btnCancel
            // 
            resources.ApplyResources(this.btnCancel, "btnCancel");
            this.btnCancel.Name = "btnCancel";
            this.btnCancel.UseVisualStyleBackColor = true;
            this.btnCancel.Click += new System.EventHandler(this.btnCancel_Click);
            // 
            // tbcChangeImage
            // 
            this.tbcChangeImage.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells;
            this.tbcChangeImage.ContextMenuStrip = this.contextMenuStrip1;
            this.tbcChangeImage.Frozen = true;
            resources.ApplyResources(this.tbcChangeImage, "tbcChangeImage");
            this.tbcChangeImage.Name = "tbcChangeImage";
            this.tbcChangeImage.ReadOnly = true;
            this.tbcChangeImage.Resizable = System.Windows.Forms.DataGridViewTriState.True;
            this.tbcChangeImage.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Automatic;
            // 
            // tbcCspIndexList
            // 
            this.tbcCspIndexList.Frozen = true;
            resources.ApplyResources(this.tbcCspIndexList, "tbcCspIndexList");
            this.tbcCspIndexList.MaxInputLength = 10;
            this.tbcCspIndexList.Name = "tbcCspIndexList";
            this.tbcCspIndexList.ReadOnly = true;
            // 
            // tbcCspMPAddrList
            // 
            this.tbcCspMPAddrList.ContextMenuStrip = this.contextMenuStrip1;
            this.tbcCspMPAddrList.Frozen = true;
            resources.ApplyResources(this.tbcCspMPAddrList, "tbcCspMPAddrList");
            this.tbcCspMPAddrList.Name = "tbcCspMPAddrList";
            this.tbcCspMPAddrList.ReadOnly = true;
            // 
            // tbcCspRefDescrptnList
            // 
            this.tbcCspRefDescrptnList.ContextMenuStrip = this.contextMenuStrip1;
            this.tbcCspRefDescrptnList.Frozen = true;
            resources.ApplyResources(this.tbcCspRefDescrptnList, "tbcCspRefDescrptnList");
            this.tbcCspRefDescrptnList.Name = "tbcCspRefDescrptnList";
            this.tbcCspRefDescrptnList.ReadOnly = true;
            // 
            // tbcCspRegDescrptnList
            // 
            this.tbcCspRegDescrptnList.Frozen = true;
            resources.ApplyResources(this.tbcCspRegDescrptnList, "tbcCspRegDescrptnList");
            this.tbcCspRegDescrptnList.Name = "tbcCspRegDescrptnList";
            // 
            // cbcCspObjectMP
            // 
            this.cbcCspObjectMP.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None;
            this.cbcCspObjectMP.DisplayStyle = System.Windows.Forms.DataGridViewComboBoxDisplayStyle.ComboBox;
            this.cbcCspObjectMP.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
            resources.ApplyResources(this.cbcCspObjectMP, "cbcCspObjectMP");
            this.cbcCspObjectMP.Name = "cbcCspObjectMP";
            this.cbcCspObjectMP.Resizable = System.Windows.Forms.DataGridViewTriState.False;
            this.cbcCspObjectMP.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Automatic;
            // 
            // tbcCspParamListMPAttrib
            // 
            this.tbcCspParamListMPAttrib.FillWeight = 50F;
            resources.ApplyResources(this.tbcCspParamListMPAttrib, "tbcCspParamListMPAttrib");
            this.tbcCspParamListMPAttrib.Name = "tbcCspParamListMPAttrib";
            this.tbcCspParamListMPAttrib.ReadOnly = true;
            // 
            // tbcCspRowImagesMPTree
            // 
            this.tbcCspRowImagesMPTree.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells;
            this.tbcCspRowImagesMPTree.FillWeight = 25F;
            this.tbcCspRowImagesMPTree.Frozen = true;
            resources.ApplyResources(this.tbcCspRowImagesMPTree, "tbcCspRowImagesMPTree");
            this.tbcCspRowImagesMPTree.Name = "tbcCspRowImagesMPTree";
            this.tbcCspRowImagesMPTree.ReadOnly = true;
            this.tbcCspRowImagesMPTree.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Automatic;
            // 
            // tbcCspMPAddress
            // 
            this.tbcCspMPAddress.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None;
            this.tbcCspMPAddress.Frozen = true;
            resources.ApplyResources(this.tbcCspMPAddress, "tbcCspMPAddress");
            this.tbcCspMPAddress.MaxInputLength = 20;
            this.tbcCspMPAddress.Name = "tbcCspMPAddress";
            this.tbcCspMPAddress.ReadOnly = true;
            this.tbcCspMPAddress.Resizable = System.Windows.Forms.DataGridViewTriState.True;
            // 
            // tbcCspRefDescription
            // 
            this.tbcCspRefDescription.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None;
            this.tbcCspRefDescription.Frozen = true;
            resources.ApplyResources(this.tbcCspRefDescription, "tbcCspRefDescription");
            this.tbcCspRefDescription.MaxInputLength = 20;
            this.tbcCspRefDescription.Name = "tbcCspRefDescription";
            this.tbcCspRefDescription.ReadOnly = true;
            this.tbcCspRefDescription.Resizable = System.Windows.Forms.DataGridViewTriState.True;
            // 
            // tbcCspRegDescription
            // 
            this.tbcCspRegDescription.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None;
            this.tbcCspRegDescription.Frozen = true;
            resources.ApplyResources(this.tbcCspRegDescription, "tbcCspRegDescription");
            this.tbcCspRegDescription.Name = "tbcCspRegDescription";
            // 
            // cbcCspObjectMPTree
            // 
            this.cbcCspObjectMPTree.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None;
            this.cbcCspObjectMPTree.DisplayStyle = System.Windows.Forms.DataGridViewComboBoxDisplayStyle.ComboBox;
            this.cbcCspObjectMPTree.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
            resources.ApplyResources(this.cbcCspObjectMPTree, "cbcCspObjectMPTree");
            this.cbcCspObjectMPTree.Name = "cbcCspObjectMPTree";
            this.cbcCspObjectMPTree.Resizable = System.Windows.Forms.DataGridViewTriState.False;
            this.cbcCspObjectMPTree.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Automatic;
            // 
            // tbcCspMPAttrib
            // 
            this.tbcCspMPAttrib.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None;
            this.tbcCspMPAttrib.FillWeight = 50F;
            resources.ApplyResources(this.tbcCspMPAttrib, "tbcCspMPAttrib");
            this.tbcCspMPAttrib.MaxInputLength = 20;
            this.tbcCspMPAttrib.Name = "tbcCspMPAttrib";
            this.tbcCspMPAttrib.ReadOnly = true;
            this.tbcCspMPAttrib.Resizable = System.Windows.Forms.DataGridViewTriState.False;
            // 
            // tbcCspMPIndexMPTree
            // 
            resources.ApplyResources(this.tbcCspMPIndexMPTree, "tbcCspMPIndexMPTree");
            this.tbcCspMPIndexMPTree.Name = "tbcCspMPIndexMPTree";
            this.tbcCspMPIndexMPTree.ReadOnly = true;
            // 
            // FORM_CyberSecurityAssignments
            // 
            resources.ApplyResources(this, "$this");
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ControlBox = false;
            this.Controls.Add(this.btnCancel);
            this.Controls.Add(this.btnSearchContinue);
            this.Controls.Add(this.btnSearch);
            this.Controls.Add(this.btnPrintAll);
            this.Controls.Add(this.btnRestoreSelection);
            this.Controls.Add(this.btnRestoreAll);
            this.Controls.Add(this.btnRestoreDefault);
            this.Controls.Add(this.btnClose);
            this.Controls.Add(this.tcCyberSecAssignments);
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "FORM_CyberSecurityAssignments";
            this.Load += new System.EventHandler(this.FORM_CyberSecurityAssignments_Load);
            this.tcCyberSecAssignments.ResumeLayout(false);
            this.tpMPObjectsTree.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.dgvMPAObjects)).EndInit();
            this.tpMPObjects.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.dgvCSAforParameters)).EndInit();
            this.contextMenuStrip1.ResumeLayout(false);
            this.tpP30Actions.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.dgvCSAforP30Actions)).EndInit();
            this.tpCSObjects.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.dgvCSObjetcs)).EndInit();
            this.tpOperObjects.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.dgvCSAforOperations)).EndInit();
            this.tpOperActions.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.dgvCSAforActions)).EndInit();
            this.ResumeLayout(false);

        }

        #endregion

        private System.Windows.Forms.TabControl tcCyberSecAssignments;
        private System.Windows.Forms.TabPage tpMPObjects;
        private System.Windows.Forms.TabPage tpOperObjects;
        private System.Windows.Forms.Button btnRestoreDefault;
        private System.Windows.Forms.Button btnClose;
        private System.Windows.Forms.TabPage tpOperActions;
        private System.Windows.Forms.TabPage tpCSObjects;
        private System.Windows.Forms.DataGridView dgvCSAforParameters;
        private System.Windows.Forms.DataGridView dgvCSAforOperations;
        private System.Windows.Forms.DataGridView dgvCSAforActions;
        private System.Windows.Forms.DataGridView dgvCSObjetcs;
        private System.Windows.Forms.DataGridViewTextBoxColumn tbcObjectID;
        private System.Windows.Forms.DataGridViewTextBoxColumn tbcObjectName;
        private System.Windows.Forms.Button btnRestoreAll;
        private System.Windows.Forms.Button btnRestoreSelection;
        private System.Windows.Forms.Button btnPrintAll;
        private System.Windows.Forms.SaveFileDialog saveFileDialog1;
        private System.Windows.Forms.ToolTip toolTipClose;
        private System.Windows.Forms.Button btnSearch;
        private System.Windows.Forms.Button btnSearchContinue;
        private System.Windows.Forms.ToolTip toolTipSearch;
        private System.Windows.Forms.ToolTip toolTipSearchCont;
        private System.Windows.Forms.ToolTip toolTipResetSel;
        private System.Windows.Forms.ToolTip toolTipResetAll;
        private System.Windows.Forms.ToolTip toolTipResetDefault;
        private System.Windows.Forms.ToolTip toolTipPrintAll;
        private System.Windows.Forms.ContextMenuStrip contextMenuStrip1;
        private System.Windows.Forms.ToolStripMenuItem searchToolStripMenuItem;
        private System.Windows.Forms.ToolStripMenuItem searchContinueToolStripMenuItem;
        private System.Windows.Forms.ToolTip toolTipLookUpTable;
        private System.Windows.Forms.TabPage tpMPObjectsTree;
        private System.Windows.Forms.DataGridView dgvMPAObjects;
        private System.Windows.Forms.TreeView tvDModTree;
        private System.Windows.Forms.Button btnCancel;
        private System.Windows.Forms.TabPage tpP30Actions;
        private System.Windows.Forms.DataGridView dgvCSAforP30Actions;
        private System.Windows.Forms.ToolTip toolTipMPAttribute;
        private System.Windows.Forms.DataGridViewTextBoxColumn tbcDescriptionAcsActn;
        private System.Windows.Forms.DataGridViewTextBoxColumn tbcP30ActnAcsActn;
        private System.Windows.Forms.DataGridViewTextBoxColumn tbcTlgrIDAcsActn;
        private System.Windows.Forms.DataGridViewTextBoxColumn tbcTlgrByte2AcsActn;
        private System.Windows.Forms.DataGridViewTextBoxColumn tbcFUNAcsActn;
        private System.Windows.Forms.DataGridViewTextBoxColumn tbcINFAcsActn;
        private System.Windows.Forms.DataGridViewComboBoxColumn cbcCsObjAcsActn;
        private System.Windows.Forms.DataGridViewTextBoxColumn tbcCSActAcsActn;
        private System.Windows.Forms.DataGridViewTextBoxColumn tbcP30ActionOperObj;
        private System.Windows.Forms.DataGridViewTextBoxColumn tbcASDUAction;
        private System.Windows.Forms.DataGridViewTextBoxColumn tbcCSAction;
        private System.Windows.Forms.DataGridViewTextBoxColumn tbcFunctionName;
        private System.Windows.Forms.DataGridViewTextBoxColumn tbcTlgrID;
        private System.Windows.Forms.DataGridViewTextBoxColumn tbcFUN;
        private System.Windows.Forms.DataGridViewTextBoxColumn tbcINF;
        private System.Windows.Forms.DataGridViewTextBoxColumn tbcP30Actn;
        private System.Windows.Forms.DataGridViewComboBoxColumn cbcCSObjectOper;
        private System.Windows.Forms.DataGridViewImageColumn tbcCspRowImagesMPTree;
        private System.Windows.Forms.DataGridViewTextBoxColumn tbcCspMPAddress;
        private System.Windows.Forms.DataGridViewTextBoxColumn tbcCspRefDescription;
        private System.Windows.Forms.DataGridViewTextBoxColumn tbcCspRegDescription;
        private System.Windows.Forms.DataGridViewComboBoxColumn cbcCspObjectMPTree;
        private System.Windows.Forms.DataGridViewTextBoxColumn tbcCspMPAttrib;
        private System.Windows.Forms.DataGridViewTextBoxColumn tbcCspMPIndexMPTree;
        private System.Windows.Forms.DataGridViewImageColumn tbcChangeImage;
        private System.Windows.Forms.DataGridViewTextBoxColumn tbcCspIndexList;
        private System.Windows.Forms.DataGridViewTextBoxColumn tbcCspMPAddrList;
        private System.Windows.Forms.DataGridViewTextBoxColumn tbcCspRefDescrptnList;
        private System.Windows.Forms.DataGridViewTextBoxColumn tbcCspRegDescrptnList;
        private System.Windows.Forms.DataGridViewComboBoxColumn cbcCspObjectMP;
        private System.Windows.Forms.DataGridViewTextBoxColumn tbcCspParamListMPAttrib;
    }
}
