namespace TORVATRA.Wizard.Pages.Others
{
    partial class ProgressPage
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

        #region Component Designer generated code

        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            System.Windows.Forms.DataGridViewCellStyle alternatingCellStyle = new System.Windows.Forms.DataGridViewCellStyle();
            System.Windows.Forms.DataGridViewCellStyle defaultCellStyle = new System.Windows.Forms.DataGridViewCellStyle();
            System.Windows.Forms.DataGridViewCellStyle rowsCellStyle = new System.Windows.Forms.DataGridViewCellStyle();
            this.mOperationInfoLabel = new System.Windows.Forms.Label();
            this.mStatusValueLabel = new System.Windows.Forms.Label();
            this.mStatusInfoLabel = new System.Windows.Forms.Label();
            this.mProgressBar = new System.Windows.Forms.ProgressBar();
            this.label1 = new System.Windows.Forms.Label();
            this.mTimeHeader = new System.Windows.Forms.ColumnHeader();
            this.mDetailsHeader = new System.Windows.Forms.ColumnHeader();
            this.tableLayoutPanel1 = new System.Windows.Forms.TableLayoutPanel();
            this.mHistoryDataGridView = new System.Windows.Forms.DataGridView();
            this.mDateTimeColumn = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.mMessageColumn = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.mAutoScrollCheckBox = new System.Windows.Forms.CheckBox();
            this.timerProgressAndStatus = new System.Windows.Forms.Timer(this.components);
            this.tableLayoutPanel1.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.mHistoryDataGridView)).BeginInit();
            this.SuspendLayout();
            // 
            // mOperationInfoLabel
            // 
            this.mOperationInfoLabel.AutoEllipsis = true;
            this.mOperationInfoLabel.AutoSize = true;
            this.mOperationInfoLabel.BackColor = System.Drawing.Color.Transparent;
            this.mOperationInfoLabel.Dock = System.Windows.Forms.DockStyle.Fill;
            this.mOperationInfoLabel.Font = new System.Drawing.Font("Tahoma", 14.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(238)));
            this.mOperationInfoLabel.Location = new System.Drawing.Point(23, 0);
            this.mOperationInfoLabel.Name = "mOperationInfoLabel";
            this.mOperationInfoLabel.Size = new System.Drawing.Size(586, 25);
            this.mOperationInfoLabel.TabIndex = 13;
            this.mOperationInfoLabel.Text = "Progress Report";
            this.mOperationInfoLabel.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
            // 
            // mStatusValueLabel
            // 
            this.mStatusValueLabel.AutoEllipsis = true;
            this.mStatusValueLabel.BackColor = System.Drawing.Color.Transparent;
            this.mStatusValueLabel.Dock = System.Windows.Forms.DockStyle.Fill;
            this.mStatusValueLabel.Font = new System.Drawing.Font("Tahoma", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.mStatusValueLabel.Location = new System.Drawing.Point(23, 309);
            this.mStatusValueLabel.Name = "mStatusValueLabel";
            this.mStatusValueLabel.Size = new System.Drawing.Size(586, 17);
            this.mStatusValueLabel.TabIndex = 12;
            this.mStatusValueLabel.Text = "status";
            this.mStatusValueLabel.UseMnemonic = false;
            // 
            // mStatusInfoLabel
            // 
            this.mStatusInfoLabel.AutoEllipsis = true;
            this.mStatusInfoLabel.BackColor = System.Drawing.Color.Transparent;
            this.mStatusInfoLabel.Dock = System.Windows.Forms.DockStyle.Fill;
            this.mStatusInfoLabel.Font = new System.Drawing.Font("Tahoma", 12F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(238)));
            this.mStatusInfoLabel.Location = new System.Drawing.Point(23, 288);
            this.mStatusInfoLabel.Name = "mStatusInfoLabel";
            this.mStatusInfoLabel.Size = new System.Drawing.Size(586, 21);
            this.mStatusInfoLabel.TabIndex = 11;
            this.mStatusInfoLabel.Text = "Status:";
            this.mStatusInfoLabel.UseMnemonic = false;
            // 
            // mProgressBar
            // 
            this.mProgressBar.Dock = System.Windows.Forms.DockStyle.Fill;
            this.mProgressBar.Location = new System.Drawing.Point(23, 329);
            this.mProgressBar.Name = "mProgressBar";
            this.mProgressBar.Size = new System.Drawing.Size(586, 23);
            this.mProgressBar.Step = 1;
            this.mProgressBar.TabIndex = 10;
            // 
            // label1
            // 
            this.label1.AutoSize = true;
            this.label1.Dock = System.Windows.Forms.DockStyle.Fill;
            this.label1.Font = new System.Drawing.Font("Tahoma", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(238)));
            this.label1.Location = new System.Drawing.Point(23, 32);
            this.label1.Name = "label1";
            this.label1.Size = new System.Drawing.Size(586, 17);
            this.label1.TabIndex = 15;
            this.label1.Text = "Operations log:";
            // 
            // mTimeHeader
            // 
            this.mTimeHeader.Text = "Time";
            // 
            // mDetailsHeader
            // 
            this.mDetailsHeader.Text = "Details";
            this.mDetailsHeader.Width = 314;
            // 
            // tableLayoutPanel1
            // 
            this.tableLayoutPanel1.ColumnCount = 3;
            this.tableLayoutPanel1.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20F));
            this.tableLayoutPanel1.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100F));
            this.tableLayoutPanel1.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20F));
            this.tableLayoutPanel1.Controls.Add(this.mOperationInfoLabel, 1, 0);
            this.tableLayoutPanel1.Controls.Add(this.mProgressBar, 1, 7);
            this.tableLayoutPanel1.Controls.Add(this.mStatusValueLabel, 1, 6);
            this.tableLayoutPanel1.Controls.Add(this.mStatusInfoLabel, 1, 5);
            this.tableLayoutPanel1.Controls.Add(this.label1, 1, 2);
            this.tableLayoutPanel1.Controls.Add(this.mHistoryDataGridView, 1, 3);
            this.tableLayoutPanel1.Controls.Add(this.mAutoScrollCheckBox, 1, 4);
            this.tableLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Fill;
            this.tableLayoutPanel1.Location = new System.Drawing.Point(0, 100);
            this.tableLayoutPanel1.Name = "tableLayoutPanel1";
            this.tableLayoutPanel1.RowCount = 9;
            this.tableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.tableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 7F));
            this.tableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.tableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100F));
            this.tableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.tableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.tableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.tableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.tableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20F));
            this.tableLayoutPanel1.Size = new System.Drawing.Size(632, 375);
            this.tableLayoutPanel1.TabIndex = 17;
            // 
            // mHistoryDataGridView
            // 
            this.mHistoryDataGridView.AllowUserToAddRows = false;
            this.mHistoryDataGridView.AllowUserToDeleteRows = false;
            this.mHistoryDataGridView.AllowUserToResizeColumns = false;
            this.mHistoryDataGridView.AllowUserToResizeRows = false;
            alternatingCellStyle.Alignment = System.Windows.Forms.DataGridViewContentAlignment.TopLeft;
            alternatingCellStyle.WrapMode = System.Windows.Forms.DataGridViewTriState.True;
            this.mHistoryDataGridView.AlternatingRowsDefaultCellStyle = alternatingCellStyle;
            this.mHistoryDataGridView.AutoSizeRowsMode = System.Windows.Forms.DataGridViewAutoSizeRowsMode.AllCells;
            this.mHistoryDataGridView.BackgroundColor = System.Drawing.SystemColors.Window;
            this.mHistoryDataGridView.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D;
            this.mHistoryDataGridView.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize;
            this.mHistoryDataGridView.ColumnHeadersVisible = false;
            this.mHistoryDataGridView.Columns.AddRange(new System.Windows.Forms.DataGridViewColumn[] {
            this.mDateTimeColumn,
            this.mMessageColumn});
            defaultCellStyle.Alignment = System.Windows.Forms.DataGridViewContentAlignment.TopLeft;
            defaultCellStyle.BackColor = System.Drawing.SystemColors.Window;
            defaultCellStyle.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(238)));
            defaultCellStyle.ForeColor = System.Drawing.SystemColors.ControlText;
            defaultCellStyle.SelectionBackColor = System.Drawing.SystemColors.Highlight;
            defaultCellStyle.SelectionForeColor = System.Drawing.SystemColors.HighlightText;
            defaultCellStyle.WrapMode = System.Windows.Forms.DataGridViewTriState.True;
            this.mHistoryDataGridView.DefaultCellStyle = defaultCellStyle;
            this.mHistoryDataGridView.Dock = System.Windows.Forms.DockStyle.Fill;
            this.mHistoryDataGridView.GridColor = System.Drawing.Color.White;
            this.mHistoryDataGridView.Location = new System.Drawing.Point(20, 49);
            this.mHistoryDataGridView.Margin = new System.Windows.Forms.Padding(0);
            this.mHistoryDataGridView.Name = "mHistoryDataGridView";
            this.mHistoryDataGridView.ReadOnly = true;
            this.mHistoryDataGridView.RowHeadersVisible = false;
            this.mHistoryDataGridView.RowHeadersWidth = 20;
            this.mHistoryDataGridView.RowHeadersWidthSizeMode = System.Windows.Forms.DataGridViewRowHeadersWidthSizeMode.DisableResizing;
            rowsCellStyle.WrapMode = System.Windows.Forms.DataGridViewTriState.True;
            this.mHistoryDataGridView.RowsDefaultCellStyle = rowsCellStyle;
            this.mHistoryDataGridView.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect;
            this.mHistoryDataGridView.Size = new System.Drawing.Size(592, 210);
            this.mHistoryDataGridView.StandardTab = true;
            this.mHistoryDataGridView.TabIndex = 4;
            // 
            // mDateTimeColumn
            // 
            this.mDateTimeColumn.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells;
            this.mDateTimeColumn.HeaderText = "Time";
            this.mDateTimeColumn.Name = "mDateTimeColumn";
            this.mDateTimeColumn.ReadOnly = true;
            this.mDateTimeColumn.Resizable = System.Windows.Forms.DataGridViewTriState.False;
            this.mDateTimeColumn.Width = 5;
            // 
            // mMessageColumn
            // 
            this.mMessageColumn.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill;
            this.mMessageColumn.HeaderText = "Message";
            this.mMessageColumn.Name = "mMessageColumn";
            this.mMessageColumn.ReadOnly = true;
            this.mMessageColumn.Resizable = System.Windows.Forms.DataGridViewTriState.False;
            // 
            // mAutoScrollCheckBox
            // 
            this.mAutoScrollCheckBox.Appearance = System.Windows.Forms.Appearance.Button;
            this.mAutoScrollCheckBox.AutoSize = true;
            this.mAutoScrollCheckBox.BackColor = System.Drawing.SystemColors.Control;
            this.mAutoScrollCheckBox.Checked = true;
            this.mAutoScrollCheckBox.CheckState = System.Windows.Forms.CheckState.Checked;
            this.mAutoScrollCheckBox.Image = global::TORVATRA.Properties.Resources.DataContainer_MoveNextHS;
            this.mAutoScrollCheckBox.Location = new System.Drawing.Point(23, 262);
            this.mAutoScrollCheckBox.Name = "mAutoScrollCheckBox";
            this.mAutoScrollCheckBox.Size = new System.Drawing.Size(85, 23);
            this.mAutoScrollCheckBox.TabIndex = 16;
            this.mAutoScrollCheckBox.Text = "Autoscroll";
            this.mAutoScrollCheckBox.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText;
            this.mAutoScrollCheckBox.UseVisualStyleBackColor = true;
            // 
            // timerProgressAndStatus
            // 
            this.timerProgressAndStatus.Enabled = true;
            this.timerProgressAndStatus.Interval = 40;
            this.timerProgressAndStatus.Tick += new System.EventHandler(this.timerProgressAndStatus_Tick);
            // 
            // ProgressPage
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.CancelEnabled = true;
            this.CancelVisible = true;
            this.Controls.Add(this.tableLayoutPanel1);
            this.Name = "ProgressPage";
            this.Size = new System.Drawing.Size(632, 475);
            this.tableLayoutPanel1.ResumeLayout(false);
            this.tableLayoutPanel1.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.mHistoryDataGridView)).EndInit();
            this.ResumeLayout(false);
            this.PerformLayout();

        }

        #endregion

        private System.Windows.Forms.Label mOperationInfoLabel;
        private System.Windows.Forms.Label mStatusValueLabel;
        private System.Windows.Forms.Label mStatusInfoLabel;
        private System.Windows.Forms.ProgressBar mProgressBar;
        private System.Windows.Forms.Label label1;
        private System.Windows.Forms.ColumnHeader mTimeHeader;
        private System.Windows.Forms.ColumnHeader mDetailsHeader;
        private System.Windows.Forms.TableLayoutPanel tableLayoutPanel1;
        private System.Windows.Forms.DataGridView mHistoryDataGridView;
        private System.Windows.Forms.DataGridViewTextBoxColumn mDateTimeColumn;
        private System.Windows.Forms.DataGridViewTextBoxColumn mMessageColumn;
        private System.Windows.Forms.CheckBox mAutoScrollCheckBox;
        private System.Windows.Forms.Timer timerProgressAndStatus;
    }
}
