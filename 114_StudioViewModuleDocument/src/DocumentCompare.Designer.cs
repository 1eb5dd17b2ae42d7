namespace Studio.View.Module.Document
{
    partial class DocumentCompare
    {
        private System.ComponentModel.IContainer components;

        protected override void Dispose(bool disposing)
        {
            try
            {
                if (disposing && components != null)
                {
                    components.Dispose();
                }
                if (disposing && mPresenter != null)
                {
                    mPresenter.Dispose();
                }
            }
            catch (System.Exception)
            {
            }
            finally
            {
                try
                {
                    base.Dispose(disposing);
                }
                catch (System.Exception)
                {
                }
            }
        }

        #region Windows Form Designer generated code

        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(DocumentCompare));
            this.mProgressPanel = new Studio.View.Controls.UCProgressPanel();
            this.mSmallImages = new System.Windows.Forms.ImageList(this.components);
            this.mToolStripCmds = new System.Windows.Forms.ToolStrip();
            this.mViewFilterDDB = new System.Windows.Forms.ToolStripDropDownButton();
            this.mTSBConflict = new System.Windows.Forms.ToolStripMenuItem();
            this.mTSBEqual = new System.Windows.Forms.ToolStripMenuItem();
            this.mTSBLeftOnly = new System.Windows.Forms.ToolStripMenuItem();
            this.mTSBRightOnly = new System.Windows.Forms.ToolStripMenuItem();
            this.toolStripMenuItem1 = new System.Windows.Forms.ToolStripSeparator();
            this.mTSBVisibleOnly = new System.Windows.Forms.ToolStripMenuItem();
            this.toolStripSeparator1 = new System.Windows.Forms.ToolStripSeparator();
            this.mColumnsFilter = new System.Windows.Forms.ToolStripDropDownButton();
            this.mTypeColTSMI = new System.Windows.Forms.ToolStripMenuItem();
            this.mAddresColTSMI = new System.Windows.Forms.ToolStripMenuItem();
            this.mGroupNameColTSMI = new System.Windows.Forms.ToolStripMenuItem();
            this.toolStripSeparator2 = new System.Windows.Forms.ToolStripSeparator();
            this.mFile1TSMI = new System.Windows.Forms.ToolStripMenuItem();
            this.mF1TextTSMI = new System.Windows.Forms.ToolStripMenuItem();
            this.mF1StateTSMI = new System.Windows.Forms.ToolStripMenuItem();
            this.mF1ValueTSMI = new System.Windows.Forms.ToolStripMenuItem();
            this.mFile2TSMI = new System.Windows.Forms.ToolStripMenuItem();
            this.mF2TextTSMI = new System.Windows.Forms.ToolStripMenuItem();
            this.mF2StateTSMI = new System.Windows.Forms.ToolStripMenuItem();
            this.mF2ValueTSMI = new System.Windows.Forms.ToolStripMenuItem();
            this.toolStripSeparator5 = new System.Windows.Forms.ToolStripSeparator();
            this.mReloadTSB = new System.Windows.Forms.ToolStripButton();
            this.mPrintTSB = new System.Windows.Forms.ToolStripButton();
            this.mCopyToClipboardButton = new System.Windows.Forms.ToolStripButton();
            this.mToolTip = new System.Windows.Forms.ToolTip(this.components);
            this.mListView = new Melrovex.Controls.DGVListControl();
            this.mTextBoxFile2 = new System.Windows.Forms.TextBox();
            this.mLabelFile2 = new System.Windows.Forms.Label();
            this.mTextBoxFile1 = new System.Windows.Forms.TextBox();
            this.mLabelFile1 = new System.Windows.Forms.Label();
            this.mTableLayoutPanel = new System.Windows.Forms.TableLayoutPanel();
            this.mNoDataSplitter = new System.Windows.Forms.SplitContainer();
            this.mInformationLabel = new Studio.View.Controls.UCInformationControl();
            this.mIconDGVC = new System.Windows.Forms.DataGridViewImageColumn();
            this.mAddressDGVC = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.mGroupNameDGVC = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.mF1TextDGVC = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.mF1StateDGVC = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.mF1ValueDGVC = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.mF2ValueDGVC = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.mF2StateDGVC = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.mF2TextDGVC = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.mToolStripCmds.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.mListView)).BeginInit();
            this.mTableLayoutPanel.SuspendLayout();
            this.mNoDataSplitter.Panel1.SuspendLayout();
            this.mNoDataSplitter.Panel2.SuspendLayout();
            this.mNoDataSplitter.SuspendLayout();
            this.SuspendLayout();
            // 
            // mProgressPanel
            // 
            this.mProgressPanel.BackColor = System.Drawing.Color.Transparent;
            this.mProgressPanel.Dock = System.Windows.Forms.DockStyle.Fill;
            this.mProgressPanel.Label = "Loading";
            this.mProgressPanel.Location = new System.Drawing.Point(0, 25);
            this.mProgressPanel.Maximum = 100;
            this.mProgressPanel.Name = "mProgressPanel";
            this.mProgressPanel.Size = new System.Drawing.Size(769, 384);
            this.mProgressPanel.Style = System.Windows.Forms.ProgressBarStyle.Marquee;
            this.mProgressPanel.TabIndex = 2;
            this.mProgressPanel.Value = 0;
            this.mProgressPanel.Visible = false;
            // 
            // mSmallImages
            // 
            this.mSmallImages.ColorDepth = System.Windows.Forms.ColorDepth.Depth32Bit;
            this.mSmallImages.ImageSize = new System.Drawing.Size(16, 16);
            this.mSmallImages.TransparentColor = System.Drawing.Color.White;
            // 
            // mToolStripCmds
            // 
            this.mToolStripCmds.AllowMerge = false;
            this.mToolStripCmds.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden;
            this.mToolStripCmds.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.mViewFilterDDB,
            this.toolStripSeparator1,
            this.mColumnsFilter,
            this.toolStripSeparator5,
            this.mReloadTSB,
            this.mPrintTSB,
            this.mCopyToClipboardButton});
            this.mToolStripCmds.Location = new System.Drawing.Point(0, 0);
            this.mToolStripCmds.Name = "mToolStripCmds";
            this.mToolStripCmds.Padding = new System.Windows.Forms.Padding(2, 0, 1, 0);
            this.mToolStripCmds.Size = new System.Drawing.Size(769, 25);
            this.mToolStripCmds.Stretch = true;
            this.mToolStripCmds.TabIndex = 3;
            this.mToolStripCmds.Text = "Comparer Commands";
            // 
            // mViewFilterDDB
            // 
            this.mViewFilterDDB.DropDownItems.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.mTSBConflict,
            this.mTSBEqual,
            this.mTSBLeftOnly,
            this.mTSBRightOnly,
            this.toolStripMenuItem1,
            this.mTSBVisibleOnly});
            this.mViewFilterDDB.Image = Studio.View.Module.Document.Properties.Resources.Filter2HS;
            this.mViewFilterDDB.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.mViewFilterDDB.Name = "mViewFilterDDB";
            this.mViewFilterDDB.Size = new System.Drawing.Size(58, 22);
            this.mViewFilterDDB.Text = "View";
            // 
            // mTSBConflict
            // 
            this.mTSBConflict.CheckOnClick = true;
            this.mTSBConflict.Name = "mTSBConflict";
            this.mTSBConflict.Size = new System.Drawing.Size(158, 22);
            this.mTSBConflict.Text = "Different";
            this.mTSBConflict.Click += new System.EventHandler(this.OnFilterButtonClick);
            // 
            // mTSBEqual
            // 
            this.mTSBEqual.CheckOnClick = true;
            this.mTSBEqual.Name = "mTSBEqual";
            this.mTSBEqual.Size = new System.Drawing.Size(158, 22);
            this.mTSBEqual.Text = "Equal";
            this.mTSBEqual.Click += new System.EventHandler(this.OnFilterButtonClick);
            // 
            // mTSBLeftOnly
            // 
            this.mTSBLeftOnly.CheckOnClick = true;
            this.mTSBLeftOnly.Name = "mTSBLeftOnly";
            this.mTSBLeftOnly.Size = new System.Drawing.Size(158, 22);
            this.mTSBLeftOnly.Text = "Left only";
            this.mTSBLeftOnly.Click += new System.EventHandler(this.OnFilterButtonClick);
            // 
            // mTSBRightOnly
            // 
            this.mTSBRightOnly.CheckOnClick = true;
            this.mTSBRightOnly.Name = "mTSBRightOnly";
            this.mTSBRightOnly.Size = new System.Drawing.Size(158, 22);
            this.mTSBRightOnly.Text = "Right only";
            this.mTSBRightOnly.Click += new System.EventHandler(this.OnFilterButtonClick);
            // 
            // toolStripMenuItem1
            // 
            this.toolStripMenuItem1.Name = "toolStripMenuItem1";
            this.toolStripMenuItem1.Size = new System.Drawing.Size(155, 6);
            this.toolStripMenuItem1.Visible = false;
            // 
            // mTSBVisibleOnly
            // 
            this.mTSBVisibleOnly.CheckOnClick = true;
            this.mTSBVisibleOnly.Enabled = false;
            this.mTSBVisibleOnly.Name = "mTSBVisibleOnly";
            this.mTSBVisibleOnly.Size = new System.Drawing.Size(158, 22);
            this.mTSBVisibleOnly.Text = "Show hidden cells";
            this.mTSBVisibleOnly.Visible = false;
            this.mTSBVisibleOnly.Click += new System.EventHandler(this.OnFilterButtonClick);
            // 
            // toolStripSeparator1
            // 
            this.toolStripSeparator1.Name = "toolStripSeparator1";
            this.toolStripSeparator1.Size = new System.Drawing.Size(6, 25);
            // 
            // mColumnsFilter
            // 
            this.mColumnsFilter.DropDownItems.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.mTypeColTSMI,
            this.mAddresColTSMI,
            this.mGroupNameColTSMI,
            this.toolStripSeparator2,
            this.mFile1TSMI,
            this.mFile2TSMI});
            this.mColumnsFilter.Image = Studio.View.Module.Document.Properties.Resources.Filter2HS;
            this.mColumnsFilter.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.mColumnsFilter.Name = "mColumnsFilter";
            this.mColumnsFilter.Size = new System.Drawing.Size(76, 22);
            this.mColumnsFilter.Text = "Columns";
            // 
            // mTypeColTSMI
            // 
            this.mTypeColTSMI.Checked = true;
            this.mTypeColTSMI.CheckOnClick = true;
            this.mTypeColTSMI.CheckState = System.Windows.Forms.CheckState.Checked;
            this.mTypeColTSMI.Name = "mTypeColTSMI";
            this.mTypeColTSMI.Size = new System.Drawing.Size(113, 22);
            this.mTypeColTSMI.Text = "Type";
            this.mTypeColTSMI.Click += new System.EventHandler(this.OnColumnFilterClick);
            // 
            // mAddresColTSMI
            // 
            this.mAddresColTSMI.Checked = true;
            this.mAddresColTSMI.CheckOnClick = true;
            this.mAddresColTSMI.CheckState = System.Windows.Forms.CheckState.Checked;
            this.mAddresColTSMI.Name = "mAddresColTSMI";
            this.mAddresColTSMI.Size = new System.Drawing.Size(113, 22);
            this.mAddresColTSMI.Text = "Address";
            this.mAddresColTSMI.Click += new System.EventHandler(this.OnColumnFilterClick);
            // 
            // mGroupNameColTSMI
            // 
            this.mGroupNameColTSMI.Checked = true;
            this.mGroupNameColTSMI.CheckOnClick = true;
            this.mGroupNameColTSMI.CheckState = System.Windows.Forms.CheckState.Checked;
            this.mGroupNameColTSMI.Name = "mGroupNameColTSMI";
            this.mGroupNameColTSMI.Size = new System.Drawing.Size(113, 22);
            this.mGroupNameColTSMI.Text = "Function group";
            this.mGroupNameColTSMI.Click += new System.EventHandler(this.OnColumnFilterClick);
            // 
            // toolStripSeparator2
            // 
            this.toolStripSeparator2.Name = "toolStripSeparator2";
            this.toolStripSeparator2.Size = new System.Drawing.Size(110, 6);
            // 
            // mFile1TSMI
            // 
            this.mFile1TSMI.DropDownItems.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.mF1TextTSMI,
            this.mF1StateTSMI,
            this.mF1ValueTSMI});
            this.mFile1TSMI.Name = "mFile1TSMI";
            this.mFile1TSMI.Size = new System.Drawing.Size(113, 22);
            this.mFile1TSMI.Text = "File 1";
            // 
            // mF1TextTSMI
            // 
            this.mF1TextTSMI.Checked = true;
            this.mF1TextTSMI.CheckOnClick = true;
            this.mF1TextTSMI.CheckState = System.Windows.Forms.CheckState.Checked;
            this.mF1TextTSMI.Name = "mF1TextTSMI";
            this.mF1TextTSMI.Size = new System.Drawing.Size(100, 22);
            this.mF1TextTSMI.Text = "Text";
            this.mF1TextTSMI.Click += new System.EventHandler(this.OnColumnFilterClick);
            // 
            // mF1StateTSMI
            // 
            this.mF1StateTSMI.CheckOnClick = true;
            this.mF1StateTSMI.Name = "mF1StateTSMI";
            this.mF1StateTSMI.Size = new System.Drawing.Size(100, 22);
            this.mF1StateTSMI.Text = "State";
            this.mF1StateTSMI.Click += new System.EventHandler(this.OnColumnFilterClick);
            // 
            // mF1ValueTSMI
            // 
            this.mF1ValueTSMI.Checked = true;
            this.mF1ValueTSMI.CheckOnClick = true;
            this.mF1ValueTSMI.CheckState = System.Windows.Forms.CheckState.Checked;
            this.mF1ValueTSMI.Name = "mF1ValueTSMI";
            this.mF1ValueTSMI.Size = new System.Drawing.Size(100, 22);
            this.mF1ValueTSMI.Text = "Value";
            this.mF1ValueTSMI.Click += new System.EventHandler(this.OnColumnFilterClick);
            // 
            // mFile2TSMI
            // 
            this.mFile2TSMI.DropDownItems.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.mF2TextTSMI,
            this.mF2StateTSMI,
            this.mF2ValueTSMI});
            this.mFile2TSMI.Name = "mFile2TSMI";
            this.mFile2TSMI.Size = new System.Drawing.Size(113, 22);
            this.mFile2TSMI.Text = "File 2";
            // 
            // mF2TextTSMI
            // 
            this.mF2TextTSMI.CheckOnClick = true;
            this.mF2TextTSMI.Name = "mF2TextTSMI";
            this.mF2TextTSMI.Size = new System.Drawing.Size(100, 22);
            this.mF2TextTSMI.Text = "Text";
            this.mF2TextTSMI.Click += new System.EventHandler(this.OnColumnFilterClick);
            // 
            // mF2StateTSMI
            // 
            this.mF2StateTSMI.CheckOnClick = true;
            this.mF2StateTSMI.Name = "mF2StateTSMI";
            this.mF2StateTSMI.Size = new System.Drawing.Size(100, 22);
            this.mF2StateTSMI.Text = "State";
            this.mF2StateTSMI.Click += new System.EventHandler(this.OnColumnFilterClick);
            // 
            // mF2ValueTSMI
            // 
            this.mF2ValueTSMI.Checked = true;
            this.mF2ValueTSMI.CheckOnClick = true;
            this.mF2ValueTSMI.CheckState = System.Windows.Forms.CheckState.Checked;
            this.mF2ValueTSMI.Name = "mF2ValueTSMI";
            this.mF2ValueTSMI.Size = new System.Drawing.Size(100, 22);
            this.mF2ValueTSMI.Text = "Value";
            this.mF2ValueTSMI.Click += new System.EventHandler(this.OnColumnFilterClick);
            // 
            // toolStripSeparator5
            // 
            this.toolStripSeparator5.Name = "toolStripSeparator5";
            this.toolStripSeparator5.Size = new System.Drawing.Size(6, 25);
            // 
            // mReloadTSB
            // 
            this.mReloadTSB.Image = Studio.View.Module.Document.Properties.Resources.RefreshDocViewHS;
            this.mReloadTSB.ImageTransparentColor = System.Drawing.Color.White;
            this.mReloadTSB.Name = "mReloadTSB";
            this.mReloadTSB.Size = new System.Drawing.Size(70, 22);
            this.mReloadTSB.Text = "Compare";
            this.mReloadTSB.Visible = false;
            this.mReloadTSB.Click += new System.EventHandler(this.OnReloadButtonClick);
            // 
            // mPrintTSB
            // 
            this.mPrintTSB.Image = Studio.View.Module.Document.Properties.Resources.PanelPrinter;
            this.mPrintTSB.ImageTransparentColor = System.Drawing.Color.Black;
            this.mPrintTSB.Name = "mPrintTSB";
            this.mPrintTSB.Size = new System.Drawing.Size(49, 22);
            this.mPrintTSB.Text = "Print";
            // 
            // mCopyToClipboardButton
            // 
            this.mCopyToClipboardButton.Enabled = false;
            this.mCopyToClipboardButton.Image = Studio.View.Module.Document.Properties.Resources.CopyHS;
            this.mCopyToClipboardButton.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.mCopyToClipboardButton.Name = "mCopyToClipboardButton";
            this.mCopyToClipboardButton.Size = new System.Drawing.Size(52, 22);
            this.mCopyToClipboardButton.Text = "Copy";
            this.mCopyToClipboardButton.Click += new System.EventHandler(this.OnCopyToClipboard);
            // 
            // mToolTip
            // 
            this.mToolTip.AutomaticDelay = 0;
            this.mToolTip.UseAnimation = false;
            // 
            // mListView
            // 
            this.mListView.AllowUserToAddRows = false;
            this.mListView.AllowUserToDeleteRows = false;
            this.mListView.AllowUserToResizeRows = false;
            this.mListView.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.AllCells;
            this.mListView.BackgroundColor = System.Drawing.Color.White;
            this.mListView.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D;
            this.mListView.CellFonts = null;
            this.mListView.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.DisableResizing;
            this.mListView.Columns.AddRange(new System.Windows.Forms.DataGridViewColumn[] {
            this.mIconDGVC,
            this.mAddressDGVC,
            this.mGroupNameDGVC,
            this.mF1TextDGVC,
            this.mF1StateDGVC,
            this.mF1ValueDGVC,
            this.mF2ValueDGVC,
            this.mF2StateDGVC,
            this.mF2TextDGVC});
            this.mListView.Dock = System.Windows.Forms.DockStyle.Fill;
            this.mListView.GridColor = System.Drawing.SystemColors.ControlLight;
            this.mListView.Location = new System.Drawing.Point(0, 0);
            this.mListView.Name = "mListView";
            this.mListView.ReadOnly = true;
            this.mListView.RowHeadersVisible = false;
            this.mListView.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect;
            this.mListView.Size = new System.Drawing.Size(763, 201);
            this.mListView.TabIndex = 0;
            this.mListView.CellDoubleClick += new System.Windows.Forms.DataGridViewCellEventHandler(this.mListView_CellDoubleClick);
            this.mListView.KeyDown += new System.Windows.Forms.KeyEventHandler(this.mListView_KeyDown);
            this.mListView.SelectionChanged += new System.EventHandler(this.mListView_SelectionChanged);
            // 
            // mTextBoxFile2
            // 
            this.mTextBoxFile2.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left)
            | System.Windows.Forms.AnchorStyles.Right)));
            this.mTextBoxFile2.BackColor = System.Drawing.SystemColors.Window;
            this.mTextBoxFile2.Location = new System.Drawing.Point(432, 3);
            this.mTextBoxFile2.Name = "mTextBoxFile2";
            this.mTextBoxFile2.ReadOnly = true;
            this.mTextBoxFile2.Size = new System.Drawing.Size(334, 21);
            this.mTextBoxFile2.TabIndex = 3;
            // 
            // mLabelFile2
            // 
            this.mLabelFile2.Anchor = System.Windows.Forms.AnchorStyles.Left;
            this.mLabelFile2.AutoSize = true;
            this.mLabelFile2.Location = new System.Drawing.Point(390, 7);
            this.mLabelFile2.Margin = new System.Windows.Forms.Padding(6, 0, 3, 0);
            this.mLabelFile2.Name = "mLabelFile2";
            this.mLabelFile2.Size = new System.Drawing.Size(36, 13);
            this.mLabelFile2.TabIndex = 2;
            this.mLabelFile2.Text = "File 2:";
            this.mLabelFile2.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
            // 
            // mTextBoxFile1
            // 
            this.mTextBoxFile1.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Left | System.Windows.Forms.AnchorStyles.Right)));
            this.mTextBoxFile1.BackColor = System.Drawing.SystemColors.Window;
            this.mTextBoxFile1.Location = new System.Drawing.Point(48, 3);
            this.mTextBoxFile1.Name = "mTextBoxFile1";
            this.mTextBoxFile1.ReadOnly = true;
            this.mTextBoxFile1.Size = new System.Drawing.Size(333, 21);
            this.mTextBoxFile1.TabIndex = 1;
            // 
            // mLabelFile1
            // 
            this.mLabelFile1.Anchor = System.Windows.Forms.AnchorStyles.Left;
            this.mLabelFile1.AutoSize = true;
            this.mLabelFile1.Location = new System.Drawing.Point(6, 7);
            this.mLabelFile1.Margin = new System.Windows.Forms.Padding(6, 0, 3, 0);
            this.mLabelFile1.Name = "mLabelFile1";
            this.mLabelFile1.Size = new System.Drawing.Size(36, 13);
            this.mLabelFile1.TabIndex = 0;
            this.mLabelFile1.Text = "File 1:";
            this.mLabelFile1.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
            // 
            // mTableLayoutPanel
            // 
            this.mTableLayoutPanel.ColumnCount = 4;
            this.mTableLayoutPanel.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle());
            this.mTableLayoutPanel.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50F));
            this.mTableLayoutPanel.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle());
            this.mTableLayoutPanel.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50F));
            this.mTableLayoutPanel.Controls.Add(this.mTextBoxFile2, 3, 0);
            this.mTableLayoutPanel.Controls.Add(this.mLabelFile1, 0, 0);
            this.mTableLayoutPanel.Controls.Add(this.mLabelFile2, 2, 0);
            this.mTableLayoutPanel.Controls.Add(this.mTextBoxFile1, 1, 0);
            this.mTableLayoutPanel.Controls.Add(this.mNoDataSplitter, 0, 1);
            this.mTableLayoutPanel.Dock = System.Windows.Forms.DockStyle.Fill;
            this.mTableLayoutPanel.Location = new System.Drawing.Point(0, 25);
            this.mTableLayoutPanel.Name = "mTableLayoutPanel";
            this.mTableLayoutPanel.RowCount = 2;
            this.mTableLayoutPanel.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.mTableLayoutPanel.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100F));
            this.mTableLayoutPanel.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20F));
            this.mTableLayoutPanel.Size = new System.Drawing.Size(769, 384);
            this.mTableLayoutPanel.TabIndex = 6;
            this.mTableLayoutPanel.SetColumnSpan(this.mNoDataSplitter, 4);
            // 
            // mNoDataSplitter
            // 
            this.mNoDataSplitter.Dock = System.Windows.Forms.DockStyle.Fill;
            this.mNoDataSplitter.IsSplitterFixed = true;
            this.mNoDataSplitter.Location = new System.Drawing.Point(3, 30);
            this.mNoDataSplitter.Name = "mNoDataSplitter";
            this.mNoDataSplitter.Orientation = System.Windows.Forms.Orientation.Horizontal;
            this.mNoDataSplitter.Panel1.Controls.Add(this.mInformationLabel);
            this.mNoDataSplitter.Panel2.Controls.Add(this.mListView);
            this.mNoDataSplitter.Size = new System.Drawing.Size(763, 351);
            this.mNoDataSplitter.SplitterDistance = 149;
            this.mNoDataSplitter.SplitterWidth = 1;
            this.mNoDataSplitter.TabIndex = 5;
            // 
            // mInformationLabel
            // 
            this.mInformationLabel.BackColor = System.Drawing.Color.White;
            this.mInformationLabel.Dock = System.Windows.Forms.DockStyle.Fill;
            this.mInformationLabel.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(238)));
            this.mInformationLabel.Location = new System.Drawing.Point(0, 0);
            this.mInformationLabel.Name = "mInformationLabel";
            this.mInformationLabel.Size = new System.Drawing.Size(763, 149);
            this.mInformationLabel.TabIndex = 4;
            // 
            // mIconDGVC
            // 
            this.mIconDGVC.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells;
            this.mIconDGVC.HeaderText = " Type";
            this.mIconDGVC.Name = "mIconDGVC";
            this.mIconDGVC.ReadOnly = true;
            this.mIconDGVC.Width = 40;
            // 
            // mAddressDGVC
            // 
            this.mAddressDGVC.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells;
            this.mAddressDGVC.HeaderText = "Address";
            this.mAddressDGVC.Name = "mAddressDGVC";
            this.mAddressDGVC.ReadOnly = true;
            this.mAddressDGVC.Width = 71;
            // 
            // mGroupNameDGVC
            // 
            this.mGroupNameDGVC.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells;
            this.mGroupNameDGVC.HeaderText = "Function group";
            this.mGroupNameDGVC.Name = "mGroupNameDGVC";
            this.mGroupNameDGVC.ReadOnly = true;
            this.mGroupNameDGVC.Width = 105;
            // 
            // mF1TextDGVC
            // 
            this.mF1TextDGVC.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells;
            this.mF1TextDGVC.HeaderText = "File 1 Text";
            this.mF1TextDGVC.Name = "mF1TextDGVC";
            this.mF1TextDGVC.ReadOnly = true;
            this.mF1TextDGVC.Width = 82;
            // 
            // mF1StateDGVC
            // 
            this.mF1StateDGVC.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells;
            this.mF1StateDGVC.HeaderText = "File 1 State";
            this.mF1StateDGVC.Name = "mF1StateDGVC";
            this.mF1StateDGVC.ReadOnly = true;
            this.mF1StateDGVC.Width = 86;
            // 
            // mF1ValueDGVC
            // 
            this.mF1ValueDGVC.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells;
            this.mF1ValueDGVC.HeaderText = "File 1 Value";
            this.mF1ValueDGVC.Name = "mF1ValueDGVC";
            this.mF1ValueDGVC.ReadOnly = true;
            this.mF1ValueDGVC.Width = 86;
            // 
            // mF2ValueDGVC
            // 
            this.mF2ValueDGVC.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells;
            this.mF2ValueDGVC.HeaderText = "File 2 Value";
            this.mF2ValueDGVC.Name = "mF2ValueDGVC";
            this.mF2ValueDGVC.ReadOnly = true;
            this.mF2ValueDGVC.Width = 86;
            // 
            // mF2StateDGVC
            // 
            this.mF2StateDGVC.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells;
            this.mF2StateDGVC.HeaderText = "File 2 State";
            this.mF2StateDGVC.Name = "mF2StateDGVC";
            this.mF2StateDGVC.ReadOnly = true;
            this.mF2StateDGVC.Width = 86;
            // 
            // mF2TextDGVC
            // 
            this.mF2TextDGVC.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells;
            this.mF2TextDGVC.HeaderText = "File 2 Text";
            this.mF2TextDGVC.Name = "mF2TextDGVC";
            this.mF2TextDGVC.ReadOnly = true;
            this.mF2TextDGVC.Width = 82;
            // 
            // DocumentCompare
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(769, 409);
            this.Controls.Add(this.mTableLayoutPanel);
            this.Controls.Add(this.mProgressPanel);
            this.Controls.Add(this.mToolStripCmds);
            this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
            this.Name = "DocumentCompare";
            this.mToolStripCmds.ResumeLayout(false);
            this.mToolStripCmds.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.mListView)).EndInit();
            this.mTableLayoutPanel.ResumeLayout(false);
            this.mTableLayoutPanel.PerformLayout();
            this.mNoDataSplitter.Panel1.ResumeLayout(false);
            this.mNoDataSplitter.Panel2.ResumeLayout(false);
            this.mNoDataSplitter.ResumeLayout(false);
            this.ResumeLayout(false);
            this.PerformLayout();
        }

        #endregion

        private Studio.View.Controls.UCProgressPanel mProgressPanel;
        private System.Windows.Forms.ImageList mSmallImages;
        private System.Windows.Forms.ToolStrip mToolStripCmds;
        private System.Windows.Forms.ToolTip mToolTip;
        private System.Windows.Forms.ToolStripButton mPrintTSB;
        private System.Windows.Forms.ToolStripButton mReloadTSB;
        private Melrovex.Controls.DGVListControl mListView;
        private System.Windows.Forms.TextBox mTextBoxFile2;
        private System.Windows.Forms.Label mLabelFile2;
        private System.Windows.Forms.TextBox mTextBoxFile1;
        private System.Windows.Forms.Label mLabelFile1;
        private System.Windows.Forms.TableLayoutPanel mTableLayoutPanel;
        private System.Windows.Forms.ToolStripButton mCopyToClipboardButton;
        private Studio.View.Controls.UCInformationControl mInformationLabel;
        private System.Windows.Forms.SplitContainer mNoDataSplitter;
        private System.Windows.Forms.ToolStripSeparator toolStripSeparator5;
        private System.Windows.Forms.ToolStripDropDownButton mViewFilterDDB;
        private System.Windows.Forms.ToolStripMenuItem mTSBConflict;
        private System.Windows.Forms.ToolStripMenuItem mTSBEqual;
        private System.Windows.Forms.ToolStripMenuItem mTSBLeftOnly;
        private System.Windows.Forms.ToolStripMenuItem mTSBRightOnly;
        private System.Windows.Forms.ToolStripSeparator toolStripMenuItem1;
        private System.Windows.Forms.ToolStripMenuItem mTSBVisibleOnly;
        private System.Windows.Forms.ToolStripDropDownButton mColumnsFilter;
        private System.Windows.Forms.ToolStripSeparator toolStripSeparator1;
        private System.Windows.Forms.ToolStripMenuItem mTypeColTSMI;
        private System.Windows.Forms.ToolStripMenuItem mAddresColTSMI;
        private System.Windows.Forms.ToolStripMenuItem mGroupNameColTSMI;
        private System.Windows.Forms.ToolStripSeparator toolStripSeparator2;
        private System.Windows.Forms.ToolStripMenuItem mFile1TSMI;
        private System.Windows.Forms.ToolStripMenuItem mF1TextTSMI;
        private System.Windows.Forms.ToolStripMenuItem mF1StateTSMI;
        private System.Windows.Forms.ToolStripMenuItem mF1ValueTSMI;
        private System.Windows.Forms.ToolStripMenuItem mFile2TSMI;
        private System.Windows.Forms.ToolStripMenuItem mF2TextTSMI;
        private System.Windows.Forms.ToolStripMenuItem mF2StateTSMI;
        private System.Windows.Forms.ToolStripMenuItem mF2ValueTSMI;
        private System.Windows.Forms.DataGridViewImageColumn mIconDGVC;
        private System.Windows.Forms.DataGridViewTextBoxColumn mAddressDGVC;
        private System.Windows.Forms.DataGridViewTextBoxColumn mGroupNameDGVC;
        private System.Windows.Forms.DataGridViewTextBoxColumn mF1TextDGVC;
        private System.Windows.Forms.DataGridViewTextBoxColumn mF1StateDGVC;
        private System.Windows.Forms.DataGridViewTextBoxColumn mF1ValueDGVC;
        private System.Windows.Forms.DataGridViewTextBoxColumn mF2ValueDGVC;
        private System.Windows.Forms.DataGridViewTextBoxColumn mF2StateDGVC;
        private System.Windows.Forms.DataGridViewTextBoxColumn mF2TextDGVC;
    }
}
