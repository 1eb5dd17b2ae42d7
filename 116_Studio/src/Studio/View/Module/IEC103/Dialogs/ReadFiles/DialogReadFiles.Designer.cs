namespace Studio.View.Module.IEC103.Dialogs.ReadFiles
{
    partial class DialogReadFiles
    {
        private System.ComponentModel.IContainer components = null;

        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        private void InitializeComponent()
        {
            this.tableLayoutPanel1 = new System.Windows.Forms.TableLayoutPanel();
            this.mFileSelectionGB = new System.Windows.Forms.GroupBox();
            this.tableLayoutPanel3 = new System.Windows.Forms.TableLayoutPanel();
            this.mFaultRecordsRB = new System.Windows.Forms.RadioButton();
            this.mAllFilesRB = new System.Windows.Forms.RadioButton();
            this.mFormatForFaultRecordsGB = new System.Windows.Forms.GroupBox();
            this.tableLayoutPanel4 = new System.Windows.Forms.TableLayoutPanel();
            this.mComradeRB = new System.Windows.Forms.RadioButton();
            this.mSfdRB = new System.Windows.Forms.RadioButton();
            this.mFileFilterGB = new System.Windows.Forms.GroupBox();
            this.tableLayoutPanel6 = new System.Windows.Forms.TableLayoutPanel();
            this.mDateTB = new System.Windows.Forms.TextBox();
            this.mFileNameCB = new System.Windows.Forms.CheckBox();
            this.mFileNameTB = new System.Windows.Forms.TextBox();
            this.mDateCB = new System.Windows.Forms.CheckBox();
            this.mDailyLogGB = new System.Windows.Forms.GroupBox();
            this.tableLayoutPanel7 = new System.Windows.Forms.TableLayoutPanel();
            this.mExcelFormatRB = new System.Windows.Forms.RadioButton();
            this.mTextFormatRB = new System.Windows.Forms.RadioButton();
            this.mRefreshBtn = new System.Windows.Forms.Button();
            this.mCreateProtBtn = new System.Windows.Forms.Button();
            this.mDeleteFileBtn = new System.Windows.Forms.Button();
            this.mReadoutBtn = new System.Windows.Forms.Button();
            this.mCloseBtn = new System.Windows.Forms.Button();
            this.mDirectoriesLbl = new System.Windows.Forms.Label();
            this.mFilesDG = new System.Windows.Forms.DataGridView();
            this.FileName = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.Date = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.Time = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.tableLayoutPanel2 = new System.Windows.Forms.TableLayoutPanel();
            this.splitContainer1 = new System.Windows.Forms.SplitContainer();
            this.tableLayoutPanel8 = new System.Windows.Forms.TableLayoutPanel();
            this.mDirectoriesTV = new System.Windows.Forms.TreeView();
            this.tableLayoutPanel5 = new System.Windows.Forms.TableLayoutPanel();
            this.tableLayoutPanel1.SuspendLayout();
            this.mFileSelectionGB.SuspendLayout();
            this.tableLayoutPanel3.SuspendLayout();
            this.mFormatForFaultRecordsGB.SuspendLayout();
            this.tableLayoutPanel4.SuspendLayout();
            this.mFileFilterGB.SuspendLayout();
            this.tableLayoutPanel6.SuspendLayout();
            this.mDailyLogGB.SuspendLayout();
            this.tableLayoutPanel7.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.mFilesDG)).BeginInit();
            this.tableLayoutPanel2.SuspendLayout();
            this.splitContainer1.Panel1.SuspendLayout();
            this.splitContainer1.Panel2.SuspendLayout();
            this.splitContainer1.SuspendLayout();
            this.tableLayoutPanel8.SuspendLayout();
            this.SuspendLayout();
            // 
            // tableLayoutPanel1
            // 
            this.tableLayoutPanel1.ColumnCount = 4;
            this.tableLayoutPanel2.SetColumnSpan(this.tableLayoutPanel1, 4);
            this.tableLayoutPanel1.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 20F));
            this.tableLayoutPanel1.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 27F));
            this.tableLayoutPanel1.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 33F));
            this.tableLayoutPanel1.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 20F));
            this.tableLayoutPanel1.Controls.Add(this.mFileSelectionGB, 0, 0);
            this.tableLayoutPanel1.Controls.Add(this.mFormatForFaultRecordsGB, 1, 0);
            this.tableLayoutPanel1.Controls.Add(this.mFileFilterGB, 2, 0);
            this.tableLayoutPanel1.Controls.Add(this.mDailyLogGB, 3, 0);
            this.tableLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Fill;
            this.tableLayoutPanel1.Location = new System.Drawing.Point(10, 405);
            this.tableLayoutPanel1.Name = "tableLayoutPanel1";
            this.tableLayoutPanel1.RowCount = 1;
            this.tableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.tableLayoutPanel1.Size = new System.Drawing.Size(781, 97);
            this.tableLayoutPanel1.TabIndex = 6;
            // 
            // mFileSelectionGB
            // 
            this.mFileSelectionGB.AutoSize = true;
            this.mFileSelectionGB.Controls.Add(this.tableLayoutPanel3);
            this.mFileSelectionGB.Dock = System.Windows.Forms.DockStyle.Fill;
            this.mFileSelectionGB.Location = new System.Drawing.Point(3, 3);
            this.mFileSelectionGB.Name = "mFileSelectionGB";
            this.mFileSelectionGB.Size = new System.Drawing.Size(150, 91);
            this.mFileSelectionGB.TabIndex = 0;
            this.mFileSelectionGB.TabStop = false;
            this.mFileSelectionGB.Text = "File Selection";
            // 
            // tableLayoutPanel3
            // 
            this.tableLayoutPanel3.AutoSize = true;
            this.tableLayoutPanel3.ColumnCount = 1;
            this.tableLayoutPanel3.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle());
            this.tableLayoutPanel3.Controls.Add(this.mFaultRecordsRB, 0, 1);
            this.tableLayoutPanel3.Controls.Add(this.mAllFilesRB, 0, 0);
            this.tableLayoutPanel3.Dock = System.Windows.Forms.DockStyle.Fill;
            this.tableLayoutPanel3.Location = new System.Drawing.Point(3, 17);
            this.tableLayoutPanel3.Name = "tableLayoutPanel3";
            this.tableLayoutPanel3.RowCount = 2;
            this.tableLayoutPanel3.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.tableLayoutPanel3.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.tableLayoutPanel3.Size = new System.Drawing.Size(144, 71);
            this.tableLayoutPanel3.TabIndex = 2;
            // 
            // mFaultRecordsRB
            // 
            this.mFaultRecordsRB.AutoSize = true;
            this.mFaultRecordsRB.CheckAlign = System.Drawing.ContentAlignment.TopLeft;
            this.mFaultRecordsRB.Dock = System.Windows.Forms.DockStyle.Fill;
            this.mFaultRecordsRB.Location = new System.Drawing.Point(3, 26);
            this.mFaultRecordsRB.Name = "mFaultRecordsRB";
            this.mFaultRecordsRB.Size = new System.Drawing.Size(138, 42);
            this.mFaultRecordsRB.TabIndex = 1;
            this.mFaultRecordsRB.TabStop = true;
            this.mFaultRecordsRB.Text = "Fault Records";
            this.mFaultRecordsRB.TextAlign = System.Drawing.ContentAlignment.TopLeft;
            this.mFaultRecordsRB.UseVisualStyleBackColor = true;
            // 
            // mAllFilesRB
            // 
            this.mAllFilesRB.AutoSize = true;
            this.mAllFilesRB.Checked = true;
            this.mAllFilesRB.Dock = System.Windows.Forms.DockStyle.Fill;
            this.mAllFilesRB.Location = new System.Drawing.Point(3, 3);
            this.mAllFilesRB.Name = "mAllFilesRB";
            this.mAllFilesRB.Size = new System.Drawing.Size(138, 17);
            this.mAllFilesRB.TabIndex = 0;
            this.mAllFilesRB.TabStop = true;
            this.mAllFilesRB.Text = "All Files";
            this.mAllFilesRB.UseVisualStyleBackColor = true;
            // 
            // mFormatForFaultRecordsGB
            // 
            this.mFormatForFaultRecordsGB.Controls.Add(this.tableLayoutPanel4);
            this.mFormatForFaultRecordsGB.Dock = System.Windows.Forms.DockStyle.Fill;
            this.mFormatForFaultRecordsGB.Location = new System.Drawing.Point(159, 3);
            this.mFormatForFaultRecordsGB.Name = "mFormatForFaultRecordsGB";
            this.mFormatForFaultRecordsGB.Size = new System.Drawing.Size(204, 91);
            this.mFormatForFaultRecordsGB.TabIndex = 1;
            this.mFormatForFaultRecordsGB.TabStop = false;
            this.mFormatForFaultRecordsGB.Text = "Format for Fault Records";
            // 
            // tableLayoutPanel4
            // 
            this.tableLayoutPanel4.AutoSize = true;
            this.tableLayoutPanel4.ColumnCount = 1;
            this.tableLayoutPanel4.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle());
            this.tableLayoutPanel4.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20F));
            this.tableLayoutPanel4.Controls.Add(this.mComradeRB, 0, 1);
            this.tableLayoutPanel4.Controls.Add(this.mSfdRB, 0, 0);
            this.tableLayoutPanel4.Location = new System.Drawing.Point(3, 17);
            this.tableLayoutPanel4.Name = "tableLayoutPanel4";
            this.tableLayoutPanel4.RowCount = 2;
            this.tableLayoutPanel4.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.tableLayoutPanel4.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.tableLayoutPanel4.Size = new System.Drawing.Size(146, 71);
            this.tableLayoutPanel4.TabIndex = 2;
            // 
            // mComradeRB
            // 
            this.mComradeRB.AutoSize = true;
            this.mComradeRB.CheckAlign = System.Drawing.ContentAlignment.TopLeft;
            this.mComradeRB.Dock = System.Windows.Forms.DockStyle.Fill;
            this.mComradeRB.Location = new System.Drawing.Point(3, 26);
            this.mComradeRB.Name = "mComradeRB";
            this.mComradeRB.Size = new System.Drawing.Size(140, 42);
            this.mComradeRB.TabIndex = 1;
            this.mComradeRB.TabStop = true;
            this.mComradeRB.Text = "COMTRADE";
            this.mComradeRB.TextAlign = System.Drawing.ContentAlignment.TopLeft;
            this.mComradeRB.UseVisualStyleBackColor = true;
            // 
            // mSfdRB
            // 
            this.mSfdRB.AutoSize = true;
            this.mSfdRB.Checked = true;
            this.mSfdRB.Dock = System.Windows.Forms.DockStyle.Fill;
            this.mSfdRB.Location = new System.Drawing.Point(3, 3);
            this.mSfdRB.Name = "mSfdRB";
            this.mSfdRB.Size = new System.Drawing.Size(140, 17);
            this.mSfdRB.TabIndex = 0;
            this.mSfdRB.TabStop = true;
            this.mSfdRB.Text = "SFD";
            this.mSfdRB.UseVisualStyleBackColor = true;
            // 
            // mFileFilterGB
            // 
            this.mFileFilterGB.AutoSize = true;
            this.mFileFilterGB.Controls.Add(this.tableLayoutPanel6);
            this.mFileFilterGB.Dock = System.Windows.Forms.DockStyle.Fill;
            this.mFileFilterGB.Location = new System.Drawing.Point(369, 3);
            this.mFileFilterGB.Name = "mFileFilterGB";
            this.mFileFilterGB.Size = new System.Drawing.Size(251, 91);
            this.mFileFilterGB.TabIndex = 2;
            this.mFileFilterGB.TabStop = false;
            this.mFileFilterGB.Text = "File Filter";
            // 
            // tableLayoutPanel6
            // 
            this.tableLayoutPanel6.ColumnCount = 2;
            this.tableLayoutPanel6.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle());
            this.tableLayoutPanel6.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle());
            this.tableLayoutPanel6.Controls.Add(this.mDateTB, 1, 1);
            this.tableLayoutPanel6.Controls.Add(this.mFileNameCB, 0, 0);
            this.tableLayoutPanel6.Controls.Add(this.mFileNameTB, 1, 0);
            this.tableLayoutPanel6.Controls.Add(this.mDateCB, 0, 1);
            this.tableLayoutPanel6.Dock = System.Windows.Forms.DockStyle.Fill;
            this.tableLayoutPanel6.Location = new System.Drawing.Point(3, 17);
            this.tableLayoutPanel6.Name = "tableLayoutPanel6";
            this.tableLayoutPanel6.RowCount = 2;
            this.tableLayoutPanel6.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.tableLayoutPanel6.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.tableLayoutPanel6.Size = new System.Drawing.Size(245, 71);
            this.tableLayoutPanel6.TabIndex = 2;
            // 
            // mDateTB
            // 
            this.mDateTB.Dock = System.Windows.Forms.DockStyle.Fill;
            this.mDateTB.Enabled = false;
            this.mDateTB.Location = new System.Drawing.Point(81, 30);
            this.mDateTB.Name = "mDateTB";
            this.mDateTB.Size = new System.Drawing.Size(161, 21);
            this.mDateTB.TabIndex = 3;
            // 
            // mFileNameCB
            // 
            this.mFileNameCB.AutoSize = true;
            this.mFileNameCB.Dock = System.Windows.Forms.DockStyle.Fill;
            this.mFileNameCB.Location = new System.Drawing.Point(3, 3);
            this.mFileNameCB.Name = "mFileNameCB";
            this.mFileNameCB.Size = new System.Drawing.Size(72, 21);
            this.mFileNameCB.TabIndex = 0;
            this.mFileNameCB.Text = "File Name";
            this.mFileNameCB.UseVisualStyleBackColor = true;
            this.mFileNameCB.CheckedChanged += new System.EventHandler(this.OnFileNameCBCheckedChanged);
            // 
            // mFileNameTB
            // 
            this.mFileNameTB.Dock = System.Windows.Forms.DockStyle.Fill;
            this.mFileNameTB.Enabled = false;
            this.mFileNameTB.Location = new System.Drawing.Point(81, 3);
            this.mFileNameTB.Name = "mFileNameTB";
            this.mFileNameTB.Size = new System.Drawing.Size(161, 21);
            this.mFileNameTB.TabIndex = 2;
            // 
            // mDateCB
            // 
            this.mDateCB.Dock = System.Windows.Forms.DockStyle.Top;
            this.mDateCB.Location = new System.Drawing.Point(3, 30);
            this.mDateCB.Name = "mDateCB";
            this.mDateCB.Size = new System.Drawing.Size(72, 21);
            this.mDateCB.TabIndex = 1;
            this.mDateCB.Text = "Date";
            this.mDateCB.UseVisualStyleBackColor = true;
            this.mDateCB.CheckedChanged += new System.EventHandler(this.OnDateCBCheckedChanged);
            // 
            // mDailyLogGB
            // 
            this.mDailyLogGB.AutoSize = true;
            this.mDailyLogGB.Controls.Add(this.tableLayoutPanel7);
            this.mDailyLogGB.Dock = System.Windows.Forms.DockStyle.Fill;
            this.mDailyLogGB.Location = new System.Drawing.Point(626, 3);
            this.mDailyLogGB.Name = "mDailyLogGB";
            this.mDailyLogGB.Size = new System.Drawing.Size(152, 91);
            this.mDailyLogGB.TabIndex = 3;
            this.mDailyLogGB.TabStop = false;
            this.mDailyLogGB.Text = "Daily Log";
            // 
            // tableLayoutPanel7
            // 
            this.tableLayoutPanel7.ColumnCount = 1;
            this.tableLayoutPanel7.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle());
            this.tableLayoutPanel7.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20F));
            this.tableLayoutPanel7.Controls.Add(this.mExcelFormatRB, 0, 1);
            this.tableLayoutPanel7.Controls.Add(this.mTextFormatRB, 0, 0);
            this.tableLayoutPanel7.Dock = System.Windows.Forms.DockStyle.Fill;
            this.tableLayoutPanel7.Location = new System.Drawing.Point(3, 17);
            this.tableLayoutPanel7.Name = "tableLayoutPanel7";
            this.tableLayoutPanel7.RowCount = 2;
            this.tableLayoutPanel7.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.tableLayoutPanel7.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.tableLayoutPanel7.Size = new System.Drawing.Size(146, 71);
            this.tableLayoutPanel7.TabIndex = 2;
            // 
            // mExcelFormatRB
            // 
            this.mExcelFormatRB.AutoSize = true;
            this.mExcelFormatRB.CheckAlign = System.Drawing.ContentAlignment.TopLeft;
            this.mExcelFormatRB.Checked = true;
            this.mExcelFormatRB.Dock = System.Windows.Forms.DockStyle.Fill;
            this.mExcelFormatRB.Location = new System.Drawing.Point(3, 26);
            this.mExcelFormatRB.Name = "mExcelFormatRB";
            this.mExcelFormatRB.Size = new System.Drawing.Size(140, 42);
            this.mExcelFormatRB.TabIndex = 1;
            this.mExcelFormatRB.TabStop = true;
            this.mExcelFormatRB.Text = "Excel Format";
            this.mExcelFormatRB.TextAlign = System.Drawing.ContentAlignment.TopLeft;
            this.mExcelFormatRB.UseVisualStyleBackColor = true;
            // 
            // mTextFormatRB
            // 
            this.mTextFormatRB.AutoSize = true;
            this.mTextFormatRB.Dock = System.Windows.Forms.DockStyle.Fill;
            this.mTextFormatRB.Location = new System.Drawing.Point(3, 3);
            this.mTextFormatRB.Name = "mTextFormatRB";
            this.mTextFormatRB.Size = new System.Drawing.Size(140, 17);
            this.mTextFormatRB.TabIndex = 0;
            this.mTextFormatRB.TabStop = true;
            this.mTextFormatRB.Text = "Text Format";
            this.mTextFormatRB.UseVisualStyleBackColor = true;
            // 
            // mRefreshBtn
            // 
            this.mRefreshBtn.Dock = System.Windows.Forms.DockStyle.Fill;
            this.mRefreshBtn.Location = new System.Drawing.Point(690, 126);
            this.mRefreshBtn.Name = "mRefreshBtn";
            this.mRefreshBtn.Size = new System.Drawing.Size(101, 23);
            this.mRefreshBtn.TabIndex = 5;
            this.mRefreshBtn.Text = "Refresh";
            this.mRefreshBtn.UseVisualStyleBackColor = true;
            this.mRefreshBtn.Click += new System.EventHandler(this.OnRefreshBtnClick);
            // 
            // mCreateProtBtn
            // 
            this.mCreateProtBtn.Dock = System.Windows.Forms.DockStyle.Fill;
            this.mCreateProtBtn.Location = new System.Drawing.Point(690, 97);
            this.mCreateProtBtn.Name = "mCreateProtBtn";
            this.mCreateProtBtn.Size = new System.Drawing.Size(101, 23);
            this.mCreateProtBtn.TabIndex = 4;
            this.mCreateProtBtn.Text = "Create Prot.";
            this.mCreateProtBtn.UseVisualStyleBackColor = true;
            this.mCreateProtBtn.Click += new System.EventHandler(this.OnCreateProtBtnClick);
            // 
            // mDeleteFileBtn
            // 
            this.mDeleteFileBtn.Dock = System.Windows.Forms.DockStyle.Fill;
            this.mDeleteFileBtn.Enabled = false;
            this.mDeleteFileBtn.Location = new System.Drawing.Point(690, 68);
            this.mDeleteFileBtn.Name = "mDeleteFileBtn";
            this.mDeleteFileBtn.Size = new System.Drawing.Size(101, 23);
            this.mDeleteFileBtn.TabIndex = 3;
            this.mDeleteFileBtn.Text = "Delete File";
            this.mDeleteFileBtn.UseVisualStyleBackColor = true;
            this.mDeleteFileBtn.Click += new System.EventHandler(this.OnDeleteFileBtnClick);
            // 
            // mReadoutBtn
            // 
            this.mReadoutBtn.Dock = System.Windows.Forms.DockStyle.Fill;
            this.mReadoutBtn.Enabled = false;
            this.mReadoutBtn.Location = new System.Drawing.Point(690, 39);
            this.mReadoutBtn.Name = "mReadoutBtn";
            this.mReadoutBtn.Size = new System.Drawing.Size(101, 23);
            this.mReadoutBtn.TabIndex = 2;
            this.mReadoutBtn.Text = "Readout";
            this.mReadoutBtn.UseVisualStyleBackColor = true;
            this.mReadoutBtn.Click += new System.EventHandler(this.OnReadoutBtnClick);
            // 
            // mCloseBtn
            // 
            this.mCloseBtn.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            this.mCloseBtn.Dock = System.Windows.Forms.DockStyle.Fill;
            this.mCloseBtn.Location = new System.Drawing.Point(690, 10);
            this.mCloseBtn.Name = "mCloseBtn";
            this.mCloseBtn.Size = new System.Drawing.Size(101, 23);
            this.mCloseBtn.TabIndex = 1;
            this.mCloseBtn.Text = "Close";
            this.mCloseBtn.UseVisualStyleBackColor = true;
            // 
            // mDirectoriesLbl
            // 
            this.mDirectoriesLbl.AutoSize = true;
            this.mDirectoriesLbl.Dock = System.Windows.Forms.DockStyle.Fill;
            this.mDirectoriesLbl.Location = new System.Drawing.Point(0, 0);
            this.mDirectoriesLbl.Margin = new System.Windows.Forms.Padding(0, 0, 3, 0);
            this.mDirectoriesLbl.Name = "mDirectoriesLbl";
            this.mDirectoriesLbl.Size = new System.Drawing.Size(219, 21);
            this.mDirectoriesLbl.TabIndex = 0;
            this.mDirectoriesLbl.Text = "Directories:";
            this.mDirectoriesLbl.TextAlign = System.Drawing.ContentAlignment.BottomLeft;
            // 
            // mFilesDG
            // 
            this.mFilesDG.AllowUserToAddRows = false;
            this.mFilesDG.AllowUserToDeleteRows = false;
            this.mFilesDG.AllowUserToResizeRows = false;
            this.mFilesDG.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill;
            this.mFilesDG.BackgroundColor = System.Drawing.Color.White;
            this.mFilesDG.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D;
            this.mFilesDG.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize;
            this.mFilesDG.Columns.AddRange(new System.Windows.Forms.DataGridViewColumn[] {
            this.FileName,
            this.Date,
            this.Time});
            this.mFilesDG.Dock = System.Windows.Forms.DockStyle.Fill;
            this.mFilesDG.Location = new System.Drawing.Point(0, 0);
            this.mFilesDG.MultiSelect = false;
            this.mFilesDG.Name = "mFilesDG";
            this.mFilesDG.ReadOnly = true;
            this.mFilesDG.RowHeadersVisible = false;
            this.mFilesDG.ScrollBars = System.Windows.Forms.ScrollBars.Vertical;
            this.mFilesDG.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect;
            this.mFilesDG.Size = new System.Drawing.Size(441, 389);
            this.mFilesDG.TabIndex = 0;
            this.mFilesDG.CellFormatting += new System.Windows.Forms.DataGridViewCellFormattingEventHandler(this.OnFilesDGCellFormatting);
            this.mFilesDG.DataSourceChanged += new System.EventHandler(this.OnFilesDGDataSourceChanged);
            this.mFilesDG.SelectionChanged += new System.EventHandler(this.OnFilesDGSelectionChanged);
            // 
            // FileName
            // 
            this.FileName.DataPropertyName = "FileName";
            this.FileName.HeaderText = "File Name";
            this.FileName.Name = "FileName";
            this.FileName.ReadOnly = true;
            // 
            // Date
            // 
            this.Date.DataPropertyName = "Date";
            this.Date.HeaderText = "Date";
            this.Date.Name = "Date";
            this.Date.ReadOnly = true;
            // 
            // Time
            // 
            this.Time.DataPropertyName = "Time";
            this.Time.HeaderText = "Time";
            this.Time.Name = "Time";
            this.Time.ReadOnly = true;
            // 
            // tableLayoutPanel2
            // 
            this.tableLayoutPanel2.ColumnCount = 6;
            this.tableLayoutPanel2.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 7F));
            this.tableLayoutPanel2.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle());
            this.tableLayoutPanel2.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100F));
            this.tableLayoutPanel2.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 7F));
            this.tableLayoutPanel2.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle());
            this.tableLayoutPanel2.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 7F));
            this.tableLayoutPanel2.Controls.Add(this.mRefreshBtn, 4, 5);
            this.tableLayoutPanel2.Controls.Add(this.tableLayoutPanel1, 1, 7);
            this.tableLayoutPanel2.Controls.Add(this.mCreateProtBtn, 4, 4);
            this.tableLayoutPanel2.Controls.Add(this.mDeleteFileBtn, 4, 3);
            this.tableLayoutPanel2.Controls.Add(this.mReadoutBtn, 4, 2);
            this.tableLayoutPanel2.Controls.Add(this.mCloseBtn, 4, 1);
            this.tableLayoutPanel2.Controls.Add(this.splitContainer1, 1, 1);
            this.tableLayoutPanel2.Dock = System.Windows.Forms.DockStyle.Fill;
            this.tableLayoutPanel2.Location = new System.Drawing.Point(0, 0);
            this.tableLayoutPanel2.Name = "tableLayoutPanel2";
            this.tableLayoutPanel2.RowCount = 9;
            this.tableLayoutPanel2.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 7F));
            this.tableLayoutPanel2.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.tableLayoutPanel2.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.tableLayoutPanel2.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.tableLayoutPanel2.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.tableLayoutPanel2.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.tableLayoutPanel2.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100F));
            this.tableLayoutPanel2.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.tableLayoutPanel2.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 7F));
            this.tableLayoutPanel2.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20F));
            this.tableLayoutPanel2.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20F));
            this.tableLayoutPanel2.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20F));
            this.tableLayoutPanel2.Size = new System.Drawing.Size(801, 512);
            this.tableLayoutPanel2.TabIndex = 1;
            // 
            // splitContainer1
            // 
            this.tableLayoutPanel2.SetColumnSpan(this.splitContainer1, 2);
            this.splitContainer1.Dock = System.Windows.Forms.DockStyle.Fill;
            this.splitContainer1.Location = new System.Drawing.Point(10, 10);
            this.splitContainer1.Name = "splitContainer1";
            // 
            // splitContainer1.Panel1
            // 
            this.splitContainer1.Panel1.Controls.Add(this.tableLayoutPanel8);
            // 
            // splitContainer1.Panel2
            // 
            this.splitContainer1.Panel2.Controls.Add(this.mFilesDG);
            this.tableLayoutPanel2.SetRowSpan(this.splitContainer1, 6);
            this.splitContainer1.Size = new System.Drawing.Size(667, 389);
            this.splitContainer1.SplitterDistance = 222;
            this.splitContainer1.TabIndex = 7;
            // 
            // tableLayoutPanel8
            // 
            this.tableLayoutPanel8.ColumnCount = 1;
            this.tableLayoutPanel8.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle());
            this.tableLayoutPanel8.Controls.Add(this.mDirectoriesLbl, 0, 0);
            this.tableLayoutPanel8.Controls.Add(this.mDirectoriesTV, 0, 1);
            this.tableLayoutPanel8.Dock = System.Windows.Forms.DockStyle.Fill;
            this.tableLayoutPanel8.Location = new System.Drawing.Point(0, 0);
            this.tableLayoutPanel8.Name = "tableLayoutPanel8";
            this.tableLayoutPanel8.RowCount = 2;
            this.tableLayoutPanel8.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 21F));
            this.tableLayoutPanel8.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.tableLayoutPanel8.Size = new System.Drawing.Size(222, 389);
            this.tableLayoutPanel8.TabIndex = 2;
            // 
            // mDirectoriesTV
            // 
            this.mDirectoriesTV.Dock = System.Windows.Forms.DockStyle.Fill;
            this.mDirectoriesTV.Location = new System.Drawing.Point(0, 21);
            this.mDirectoriesTV.Margin = new System.Windows.Forms.Padding(0);
            this.mDirectoriesTV.Name = "mDirectoriesTV";
            this.mDirectoriesTV.Size = new System.Drawing.Size(222, 374);
            this.mDirectoriesTV.TabIndex = 1;
            this.mDirectoriesTV.BeforeCollapse += new System.Windows.Forms.TreeViewCancelEventHandler(this.OnDirectoriesTVBeforeCollapse);
            this.mDirectoriesTV.AfterSelect += new System.Windows.Forms.TreeViewEventHandler(this.OnDirectoriesTVAfterSelect);
            // 
            // tableLayoutPanel5
            // 
            this.tableLayoutPanel5.ColumnCount = 1;
            this.tableLayoutPanel5.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle());
            this.tableLayoutPanel5.Location = new System.Drawing.Point(0, 0);
            this.tableLayoutPanel5.Name = "tableLayoutPanel5";
            this.tableLayoutPanel5.RowCount = 2;
            this.tableLayoutPanel5.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20F));
            this.tableLayoutPanel5.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20F));
            this.tableLayoutPanel5.Size = new System.Drawing.Size(200, 100);
            this.tableLayoutPanel5.TabIndex = 0;
            // 
            // DialogReadFiles
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(96F, 96F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi;
            this.CancelButton = this.mCloseBtn;
            this.ClientSize = new System.Drawing.Size(801, 512);
            this.Controls.Add(this.tableLayoutPanel2);
            this.Font = new System.Drawing.Font("Tahoma", 8.25F);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "DialogReadFiles";
            this.ShowIcon = false;
            this.ShowInTaskbar = false;
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
            this.Text = "Read Files";
            this.Load += new System.EventHandler(this.OnLoad);
            this.tableLayoutPanel1.ResumeLayout(false);
            this.tableLayoutPanel1.PerformLayout();
            this.mFileSelectionGB.ResumeLayout(false);
            this.mFileSelectionGB.PerformLayout();
            this.tableLayoutPanel3.ResumeLayout(false);
            this.tableLayoutPanel3.PerformLayout();
            this.mFormatForFaultRecordsGB.ResumeLayout(false);
            this.mFormatForFaultRecordsGB.PerformLayout();
            this.tableLayoutPanel4.ResumeLayout(false);
            this.tableLayoutPanel4.PerformLayout();
            this.mFileFilterGB.ResumeLayout(false);
            this.tableLayoutPanel6.ResumeLayout(false);
            this.tableLayoutPanel6.PerformLayout();
            this.mDailyLogGB.ResumeLayout(false);
            this.tableLayoutPanel7.ResumeLayout(false);
            this.tableLayoutPanel7.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.mFilesDG)).EndInit();
            this.tableLayoutPanel2.ResumeLayout(false);
            this.splitContainer1.Panel1.ResumeLayout(false);
            this.splitContainer1.Panel2.ResumeLayout(false);
            this.splitContainer1.ResumeLayout(false);
            this.tableLayoutPanel8.ResumeLayout(false);
            this.tableLayoutPanel8.PerformLayout();
            this.ResumeLayout(false);
        }

        private System.Windows.Forms.TableLayoutPanel tableLayoutPanel1;
        private System.Windows.Forms.Button mRefreshBtn;
        private System.Windows.Forms.Button mCreateProtBtn;
        private System.Windows.Forms.Button mDeleteFileBtn;
        private System.Windows.Forms.Button mReadoutBtn;
        private System.Windows.Forms.Button mCloseBtn;
        private System.Windows.Forms.GroupBox mFileSelectionGB;
        private System.Windows.Forms.GroupBox mFormatForFaultRecordsGB;
        private System.Windows.Forms.GroupBox mFileFilterGB;
        private System.Windows.Forms.GroupBox mDailyLogGB;
        private System.Windows.Forms.Label mDirectoriesLbl;
        private System.Windows.Forms.DataGridView mFilesDG;
        private System.Windows.Forms.RadioButton mFaultRecordsRB;
        private System.Windows.Forms.RadioButton mAllFilesRB;
        private System.Windows.Forms.RadioButton mComradeRB;
        private System.Windows.Forms.RadioButton mSfdRB;
        private System.Windows.Forms.TextBox mDateTB;
        private System.Windows.Forms.TextBox mFileNameTB;
        private System.Windows.Forms.CheckBox mDateCB;
        private System.Windows.Forms.CheckBox mFileNameCB;
        private System.Windows.Forms.RadioButton mExcelFormatRB;
        private System.Windows.Forms.RadioButton mTextFormatRB;
        private System.Windows.Forms.TableLayoutPanel tableLayoutPanel2;
        private System.Windows.Forms.TableLayoutPanel tableLayoutPanel3;
        private System.Windows.Forms.TableLayoutPanel tableLayoutPanel4;
        private System.Windows.Forms.TableLayoutPanel tableLayoutPanel6;
        private System.Windows.Forms.TableLayoutPanel tableLayoutPanel7;
        private System.Windows.Forms.TableLayoutPanel tableLayoutPanel5;
        private System.Windows.Forms.SplitContainer splitContainer1;
        private System.Windows.Forms.TableLayoutPanel tableLayoutPanel8;
        private System.Windows.Forms.TreeView mDirectoriesTV;
        private System.Windows.Forms.DataGridViewTextBoxColumn FileName;
        private System.Windows.Forms.DataGridViewTextBoxColumn Date;
        private System.Windows.Forms.DataGridViewTextBoxColumn Time;
    }
}
