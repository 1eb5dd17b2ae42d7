using System;
using System.Windows.Forms;
using Melrovex;
using Melrovex.Globalization;
using Studio.View.Panel.Log.Properties;
using Studio.View.Library;

namespace Studio.View.Panel.Log
{
    public partial class LogPanel
    {
        /// <summary> 
        /// Required designer variable.
        /// </summary>
        private System.ComponentModel.IContainer components = null;

        private ToolStrip mToolStrip;

        private ToolStripButton mTSBError;

        private ToolStripButton mTSBWarning;

        private ToolStripButton mTSBMessage;

        private ToolStripButton mTSBClear;

        private ToolStripSeparator mTSS0;

        private ToolStripSeparator mTSS1;

        private ToolStripSeparator mTSS2;

        private ImageList mImageListSmall;

        private ToolStripButton mTSBRefresh;

        private ToolStripButton mTSBUp;

        private ToolStripButton mTSBDown;

        private ToolStripSeparator toolStripSeparator2;

        private ToolStripButton mTSBCopy;

        private ToolStripSeparator toolStripSeparator1;

        private DataGridView mDataGridView;

        private ToolStripDropDownButton mOptionsDropDownButton;

        private ToolStripMenuItem mWrapTSMI;

        private ToolStripSeparator toolStripSeparator3;

        private DataGridViewImageColumn mIconColumn;

        private DataGridViewTextBoxColumn mLevelColumn;

        private DataGridViewTextBoxColumn DateColumn;

        private DataGridViewTextBoxColumn DescriptionColumn;

        #region Component Designer generated code

        /// <summary> 
        /// Required method for Designer support - do not modify 
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            components = new System.ComponentModel.Container();
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(LogPanel));
            System.Windows.Forms.DataGridViewCellStyle dataGridViewCellStyle1 = new System.Windows.Forms.DataGridViewCellStyle();
            System.Windows.Forms.DataGridViewCellStyle dataGridViewCellStyle2 = new System.Windows.Forms.DataGridViewCellStyle();
            System.Windows.Forms.DataGridViewCellStyle dataGridViewCellStyle3 = new System.Windows.Forms.DataGridViewCellStyle();
            System.Windows.Forms.DataGridViewCellStyle dataGridViewCellStyle4 = new System.Windows.Forms.DataGridViewCellStyle();
            System.Windows.Forms.DataGridViewCellStyle dataGridViewCellStyle5 = new System.Windows.Forms.DataGridViewCellStyle();
            this.mToolStrip = new System.Windows.Forms.ToolStrip();
            this.mTSBUp = new System.Windows.Forms.ToolStripButton();
            this.mTSBDown = new System.Windows.Forms.ToolStripButton();
            this.toolStripSeparator2 = new System.Windows.Forms.ToolStripSeparator();
            this.mTSBCopy = new System.Windows.Forms.ToolStripButton();
            this.toolStripSeparator1 = new System.Windows.Forms.ToolStripSeparator();
            this.mTSBError = new System.Windows.Forms.ToolStripButton();
            this.mTSS1 = new System.Windows.Forms.ToolStripSeparator();
            this.mTSBWarning = new System.Windows.Forms.ToolStripButton();
            this.mTSS2 = new System.Windows.Forms.ToolStripSeparator();
            this.mTSBMessage = new System.Windows.Forms.ToolStripButton();
            this.mTSS0 = new System.Windows.Forms.ToolStripSeparator();
            this.mTSBRefresh = new System.Windows.Forms.ToolStripButton();
            this.mTSBClear = new System.Windows.Forms.ToolStripButton();
            this.toolStripSeparator3 = new System.Windows.Forms.ToolStripSeparator();
            this.mOptionsDropDownButton = new System.Windows.Forms.ToolStripDropDownButton();
            this.mWrapTSMI = new System.Windows.Forms.ToolStripMenuItem();
            this.mImageListSmall = new System.Windows.Forms.ImageList(this.components);
            this.mDataGridView = new System.Windows.Forms.DataGridView();
            this.mIconColumn = new System.Windows.Forms.DataGridViewImageColumn();
            this.mLevelColumn = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.DateColumn = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.DescriptionColumn = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.mToolStrip.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.mDataGridView)).BeginInit();
            this.SuspendLayout();
            // 
            // mToolStrip
            // 
            this.mToolStrip.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden;
            this.mToolStrip.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.mTSBUp,
            this.mTSBDown,
            this.toolStripSeparator2,
            this.mTSBCopy,
            this.toolStripSeparator1,
            this.mTSBError,
            this.mTSS1,
            this.mTSBWarning,
            this.mTSS2,
            this.mTSBMessage,
            this.mTSS0,
            this.mTSBRefresh,
            this.mTSBClear,
            this.toolStripSeparator3,
            this.mOptionsDropDownButton});
            this.mToolStrip.Location = new System.Drawing.Point(0, 0);
            this.mToolStrip.Name = "mToolStrip";
            this.mToolStrip.Padding = new System.Windows.Forms.Padding(2, 0, 1, 0);
            this.mToolStrip.Size = new System.Drawing.Size(809, 25);
            this.mToolStrip.TabIndex = 0;
            this.mToolStrip.Text = "mToolStrip";
            // 
            // mTSBUp
            // 
            this.mTSBUp.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
            this.mTSBUp.Enabled = false;
            this.mTSBUp.Image = global::Studio.View.Panel.Log.Properties.Resources.FillUpHS;
            this.mTSBUp.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.mTSBUp.Name = "mTSBUp";
            this.mTSBUp.Size = new System.Drawing.Size(23, 22);
            this.mTSBUp.Text = "Show previous entry";
            this.mTSBUp.Click += new System.EventHandler(this.OnUpClick);
            // 
            // mTSBDown
            // 
            this.mTSBDown.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
            this.mTSBDown.Enabled = false;
            this.mTSBDown.Image = global::Studio.View.Panel.Log.Properties.Resources.FillDownHS;
            this.mTSBDown.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.mTSBDown.Name = "mTSBDown";
            this.mTSBDown.Size = new System.Drawing.Size(23, 22);
            this.mTSBDown.Text = "Show next entry";
            this.mTSBDown.Click += new System.EventHandler(this.OnDownClick);
            // 
            // toolStripSeparator2
            // 
            this.toolStripSeparator2.Name = "toolStripSeparator2";
            this.toolStripSeparator2.Size = new System.Drawing.Size(6, 25);
            // 
            // mTSBCopy
            // 
            this.mTSBCopy.Enabled = false;
            this.mTSBCopy.Image = global::Studio.View.Panel.Log.Properties.Resources.CopyHS;
            this.mTSBCopy.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.mTSBCopy.Name = "mTSBCopy";
            this.mTSBCopy.Size = new System.Drawing.Size(55, 22);
            this.mTSBCopy.Text = "Copy";
            this.mTSBCopy.ToolTipText = "Copy entry details to clipboard";
            this.mTSBCopy.Click += new System.EventHandler(this.OnCopyClick);
            // 
            // toolStripSeparator1
            // 
            this.toolStripSeparator1.Name = "toolStripSeparator1";
            this.toolStripSeparator1.Size = new System.Drawing.Size(6, 25);
            // 
            // mTSBError
            // 
            this.mTSBError.Checked = true;
            this.mTSBError.CheckOnClick = true;
            this.mTSBError.CheckState = System.Windows.Forms.CheckState.Checked;
            this.mTSBError.Image = ((System.Drawing.Image)(resources.GetObject("mTSBError.Image")));
            this.mTSBError.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None;
            this.mTSBError.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.mTSBError.Name = "mTSBError";
            this.mTSBError.Size = new System.Drawing.Size(58, 22);
            this.mTSBError.Text = "Errors";
            this.mTSBError.ToolTipText = "Show/Hide Errors";
            this.mTSBError.Click += new System.EventHandler(this.OnErrorClick);
            // 
            // mTSS1
            // 
            this.mTSS1.Name = "mTSS1";
            this.mTSS1.Size = new System.Drawing.Size(6, 25);
            // 
            // mTSBWarning
            // 
            this.mTSBWarning.Checked = true;
            this.mTSBWarning.CheckOnClick = true;
            this.mTSBWarning.CheckState = System.Windows.Forms.CheckState.Checked;
            this.mTSBWarning.Image = ((System.Drawing.Image)(resources.GetObject("mTSBWarning.Image")));
            this.mTSBWarning.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None;
            this.mTSBWarning.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.mTSBWarning.Name = "mTSBWarning";
            this.mTSBWarning.Size = new System.Drawing.Size(77, 22);
            this.mTSBWarning.Text = "Warnings";
            this.mTSBWarning.ToolTipText = "Show/Hide Warnings";
            this.mTSBWarning.Click += new System.EventHandler(this.OnWarningClick);
            // 
            // mTSS2
            // 
            this.mTSS2.Name = "mTSS2";
            this.mTSS2.Size = new System.Drawing.Size(6, 25);
            // 
            // mTSBMessage
            // 
            this.mTSBMessage.Checked = true;
            this.mTSBMessage.CheckOnClick = true;
            this.mTSBMessage.CheckState = System.Windows.Forms.CheckState.Checked;
            this.mTSBMessage.Image = ((System.Drawing.Image)(resources.GetObject("mTSBMessage.Image")));
            this.mTSBMessage.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None;
            this.mTSBMessage.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.mTSBMessage.Name = "mTSBMessage";
            this.mTSBMessage.Size = new System.Drawing.Size(78, 22);
            this.mTSBMessage.Text = "Messages";
            this.mTSBMessage.ToolTipText = "Show/Hide Messages";
            this.mTSBMessage.Click += new System.EventHandler(this.OnInformationClick);
            // 
            // mTSS0
            // 
            this.mTSS0.Name = "mTSS0";
            this.mTSS0.Size = new System.Drawing.Size(6, 25);
            // 
            // mTSBRefresh
            // 
            this.mTSBRefresh.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
            this.mTSBRefresh.Image = ((System.Drawing.Image)(resources.GetObject("mTSBRefresh.Image")));
            this.mTSBRefresh.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.mTSBRefresh.Name = "mTSBRefresh";
            this.mTSBRefresh.Size = new System.Drawing.Size(23, 22);
            this.mTSBRefresh.Text = "Refresh";
            this.mTSBRefresh.ToolTipText = "Refresh list";
            this.mTSBRefresh.Click += new System.EventHandler(this.OnRefreshClick);
            // 
            // mTSBClear
            // 
            this.mTSBClear.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
            this.mTSBClear.Image = ((System.Drawing.Image)(resources.GetObject("mTSBClear.Image")));
            this.mTSBClear.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.mTSBClear.Name = "mTSBClear";
            this.mTSBClear.Size = new System.Drawing.Size(23, 22);
            this.mTSBClear.Text = "Clear";
            this.mTSBClear.ToolTipText = "Clear event list";
            this.mTSBClear.Click += new System.EventHandler(this.OnClearClick);
            // 
            // toolStripSeparator3
            // 
            this.toolStripSeparator3.Name = "toolStripSeparator3";
            this.toolStripSeparator3.Size = new System.Drawing.Size(6, 25);
            // 
            // mOptionsDropDownButton
            // 
            this.mOptionsDropDownButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
            this.mOptionsDropDownButton.DropDownItems.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.mWrapTSMI});
            this.mOptionsDropDownButton.Image = global::Studio.View.Panel.Log.Properties.Resources.PanelEvents;
            this.mOptionsDropDownButton.ImageTransparentColor = System.Drawing.Color.Black;
            this.mOptionsDropDownButton.Name = "mOptionsDropDownButton";
            this.mOptionsDropDownButton.Size = new System.Drawing.Size(29, 22);
            this.mOptionsDropDownButton.Text = "Options";
            this.mOptionsDropDownButton.ToolTipText = "Options";
            // 
            // mWrapTSMI
            // 
            this.mWrapTSMI.CheckOnClick = true;
            this.mWrapTSMI.Name = "mWrapTSMI";
            this.mWrapTSMI.Size = new System.Drawing.Size(157, 22);
            this.mWrapTSMI.Text = "Wrap messages";
            this.mWrapTSMI.Click += new System.EventHandler(this.OnWrapClick);
            // 
            // mImageListSmall
            // 
            this.mImageListSmall.ImageStream = ((System.Windows.Forms.ImageListStreamer)(resources.GetObject("mImageListSmall.ImageStream")));
            this.mImageListSmall.TransparentColor = System.Drawing.Color.Fuchsia;
            this.mImageListSmall.Images.SetKeyName(0, "Title.bmp");
            this.mImageListSmall.Images.SetKeyName(1, "Warning.bmp");
            this.mImageListSmall.Images.SetKeyName(2, "Critical.bmp");
            // 
            // mDataGridView
            // 
            this.mDataGridView.AllowUserToAddRows = false;
            this.mDataGridView.AllowUserToDeleteRows = false;
            this.mDataGridView.AllowUserToResizeColumns = false;
            this.mDataGridView.AllowUserToResizeRows = false;
            this.mDataGridView.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.AllCells;
            this.mDataGridView.AutoSizeRowsMode = System.Windows.Forms.DataGridViewAutoSizeRowsMode.AllCells;
            this.mDataGridView.BackgroundColor = System.Drawing.SystemColors.Window;
            this.mDataGridView.BorderStyle = System.Windows.Forms.BorderStyle.None;
            this.mDataGridView.ColumnHeadersBorderStyle = System.Windows.Forms.DataGridViewHeaderBorderStyle.None;
            this.mDataGridView.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.DisableResizing;
            this.mDataGridView.Columns.AddRange(new System.Windows.Forms.DataGridViewColumn[] {
            this.mIconColumn,
            this.mLevelColumn,
            this.DateColumn,
            this.DescriptionColumn});
            dataGridViewCellStyle1.Alignment = System.Windows.Forms.DataGridViewContentAlignment.TopLeft;
            dataGridViewCellStyle1.BackColor = System.Drawing.SystemColors.Window;
            dataGridViewCellStyle1.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(238)));
            dataGridViewCellStyle1.ForeColor = System.Drawing.SystemColors.ControlText;
            dataGridViewCellStyle1.SelectionBackColor = System.Drawing.SystemColors.Highlight;
            dataGridViewCellStyle1.SelectionForeColor = System.Drawing.SystemColors.HighlightText;
            dataGridViewCellStyle1.WrapMode = System.Windows.Forms.DataGridViewTriState.False;
            this.mDataGridView.DefaultCellStyle = dataGridViewCellStyle1;
            this.mDataGridView.Dock = System.Windows.Forms.DockStyle.Fill;
            this.mDataGridView.GridColor = System.Drawing.SystemColors.Control;
            this.mDataGridView.Location = new System.Drawing.Point(0, 25);
            this.mDataGridView.Name = "mDataGridView";
            this.mDataGridView.ReadOnly = true;
            this.mDataGridView.RowHeadersVisible = false;
            this.mDataGridView.RowHeadersWidthSizeMode = System.Windows.Forms.DataGridViewRowHeadersWidthSizeMode.DisableResizing;
            dataGridViewCellStyle2.WrapMode = System.Windows.Forms.DataGridViewTriState.True;
            this.mDataGridView.RowsDefaultCellStyle = dataGridViewCellStyle2;
            this.mDataGridView.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect;
            this.mDataGridView.Size = new System.Drawing.Size(809, 206);
            this.mDataGridView.StandardTab = true;
            this.mDataGridView.TabIndex = 2;
            this.mDataGridView.CellDoubleClick += new System.Windows.Forms.DataGridViewCellEventHandler(this.mDataGridView_CellDoubleClick);
            this.mDataGridView.SelectionChanged += new System.EventHandler(this.OnSelectionChanged);
            // 
            // mIconColumn
            // 
            dataGridViewCellStyle3.Alignment = System.Windows.Forms.DataGridViewContentAlignment.TopLeft;
            dataGridViewCellStyle3.NullValue = ((object)(resources.GetObject("dataGridViewCellStyle1.NullValue")));
            this.mIconColumn.DefaultCellStyle = dataGridViewCellStyle3;
            this.mIconColumn.Description = "Level";
            this.mIconColumn.FillWeight = 24F;
            this.mIconColumn.HeaderText = "";
            this.mIconColumn.MinimumWidth = 24;
            this.mIconColumn.Name = "mIconColumn";
            this.mIconColumn.ReadOnly = true;
            this.mIconColumn.Resizable = System.Windows.Forms.DataGridViewTriState.False;
            this.mIconColumn.Width = 24;
            // 
            // mLevelColumn
            // 
            this.mLevelColumn.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells;
            this.mLevelColumn.HeaderText = "Level";
            this.mLevelColumn.Name = "mLevelColumn";
            this.mLevelColumn.ReadOnly = true;
            this.mLevelColumn.Width = 57;
            // 
            // DateColumn
            // 
            this.DateColumn.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells;
            dataGridViewCellStyle4.Alignment = System.Windows.Forms.DataGridViewContentAlignment.TopLeft;
            this.DateColumn.DefaultCellStyle = dataGridViewCellStyle4;
            this.DateColumn.HeaderText = "Date and Time";
            this.DateColumn.MinimumWidth = 100;
            this.DateColumn.Name = "DateColumn";
            this.DateColumn.ReadOnly = true;
            this.DateColumn.Resizable = System.Windows.Forms.DataGridViewTriState.False;
            this.DateColumn.Width = 104;
            // 
            // DescriptionColumn
            // 
            this.DescriptionColumn.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill;
            dataGridViewCellStyle5.Alignment = System.Windows.Forms.DataGridViewContentAlignment.TopLeft;
            this.DescriptionColumn.DefaultCellStyle = dataGridViewCellStyle5;
            this.DescriptionColumn.HeaderText = "Message";
            this.DescriptionColumn.Name = "DescriptionColumn";
            this.DescriptionColumn.ReadOnly = true;
            this.DescriptionColumn.Resizable = System.Windows.Forms.DataGridViewTriState.False;
            // 
            // LogPanel
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 15F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(809, 231);
            this.Controls.Add(this.mDataGridView);
            this.Controls.Add(this.mToolStrip);
            this.DockAreas = ((WinFormsUI.Docking.DockAreas)((((WinFormsUI.Docking.DockAreas.Float | WinFormsUI.Docking.DockAreas.DockTop) 
            | WinFormsUI.Docking.DockAreas.DockBottom) 
            | WinFormsUI.Docking.DockAreas.Document)));
            this.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(238)));
            this.HideOnClose = true;
            this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
            this.Name = "LogPanel";
            this.ShowHint = WinFormsUI.Docking.DockState.DockBottomAutoHide;
            this.TabText = "Studio Log";
            this.Text = "Studio Log";
            this.mToolStrip.ResumeLayout(false);
            this.mToolStrip.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.mDataGridView)).EndInit();
            this.ResumeLayout(false);
            this.PerformLayout();

        }

        #endregion
    }
}
