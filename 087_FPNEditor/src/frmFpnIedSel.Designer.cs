using System.Drawing;
using System;

namespace FPN_Editor
{
	// NOTE: The following procedure is required by the Windows Form Designer
	// It can be modified using the Windows Form Designer.  
	// Do not modify it using the code editor.
	[Microsoft.VisualBasic.CompilerServices.DesignerGenerated()]
	public partial class frmFpnIedSel : System.Windows.Forms.Form
	{
		//Form overrides dispose to clean up the component list.
		[System.Diagnostics.DebuggerNonUserCode()]
		protected override void Dispose(bool disposing)
		{
			try {
				if (disposing && components != null) {
					components.Dispose();
				}
			} finally {
				base.Dispose(disposing);
			}
		}
		//Required by the Windows Form Designer
		private System.ComponentModel.IContainer components;

		//NOTE: The following procedure is required by the Windows Form Designer
		//It can be modified using the Windows Form Designer.  
		//Do not modify it using the code editor.
		[System.Diagnostics.DebuggerStepThrough()]
		private void InitializeComponent()
		{
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(frmFpnIedSel));
            _MapBtn = new System.Windows.Forms.Button();
            _VirtIEDComboBox = new System.Windows.Forms.ComboBox();
            _BrowseSCDBtn = new System.Windows.Forms.Button();
            _txtBrowseICD = new System.Windows.Forms.TextBox();
            _BrowseICDBtn = new System.Windows.Forms.Button();
            VirtIedLbl = new System.Windows.Forms.Label();
            Label1 = new System.Windows.Forms.Label();
            _CompareBtn = new System.Windows.Forms.Button();
            pnlDetail = new System.Windows.Forms.Panel();
            GroupBox1 = new System.Windows.Forms.GroupBox();
            _CancelBtn1 = new System.Windows.Forms.Button();
            _BoxCompactivityChckbx = new System.Windows.Forms.CheckBox();
            _CancelBtn = new System.Windows.Forms.Button();
            _OkBtn = new System.Windows.Forms.Button();
            pnlPhysicalIED = new System.Windows.Forms.Panel();
            pnlVirtualIED = new System.Windows.Forms.Panel();
            GCollapsableGroupBoxUnsupportedLnClass = new gCollapsableGroupBox.gCollapsableGroupBox();
            lstUnsupportedLnClasses = new System.Windows.Forms.ListBox();
            GCollapsableGroupBoxIncompatibleLnClass = new gCollapsableGroupBox.gCollapsableGroupBox();
            grdIncompatibleClasses = new System.Windows.Forms.DataGridView();
            DataGridViewTextBoxColumn1 = new System.Windows.Forms.DataGridViewTextBoxColumn();
            DataGridViewTextBoxColumn2 = new System.Windows.Forms.DataGridViewTextBoxColumn();
            DataGridViewTextBoxColumn3 = new System.Windows.Forms.DataGridViewTextBoxColumn();
            pnlDetail.SuspendLayout();
            GroupBox1.SuspendLayout();
            pnlPhysicalIED.SuspendLayout();
            pnlVirtualIED.SuspendLayout();
            GCollapsableGroupBoxUnsupportedLnClass.SuspendLayout();
            GCollapsableGroupBoxIncompatibleLnClass.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)grdIncompatibleClasses).BeginInit();
            this.SuspendLayout();
            // 
            // MapBtn
            // 
            _MapBtn.Anchor = System.Windows.Forms.AnchorStyles.None;
            _MapBtn.DialogResult = System.Windows.Forms.DialogResult.OK;
            _MapBtn.Location = new System.Drawing.Point(247, 195);
            _MapBtn.Margin = new System.Windows.Forms.Padding(3, 10, 3, 3);
            _MapBtn.Name = "_MapBtn";
            _MapBtn.Size = new System.Drawing.Size(91, 23);
            _MapBtn.TabIndex = 2;
            _MapBtn.Text = "Map IEDs";
            _MapBtn.Click += new System.EventHandler(MapBtn_Click);
            // 
            // VirtIEDComboBox
            // 
            _VirtIEDComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            _VirtIEDComboBox.FormattingEnabled = true;
            _VirtIEDComboBox.Location = new System.Drawing.Point(6, 24);
            _VirtIEDComboBox.Name = "_VirtIEDComboBox";
            _VirtIEDComboBox.Size = new System.Drawing.Size(422, 21);
            _VirtIEDComboBox.TabIndex = 1;
            _VirtIEDComboBox.SelectedIndexChanged += new System.EventHandler(VirtIEDComboBox_SelectedIndexChanged);
            // 
            // BrowseSCDBtn
            // 
            _BrowseSCDBtn.Location = new System.Drawing.Point(441, 22);
            _BrowseSCDBtn.Name = "_BrowseSCDBtn";
            _BrowseSCDBtn.Size = new System.Drawing.Size(91, 23);
            _BrowseSCDBtn.TabIndex = 0;
            _BrowseSCDBtn.Text = "Browse SCD";
            _BrowseSCDBtn.UseVisualStyleBackColor = true;
            _BrowseSCDBtn.Click += new System.EventHandler(BrowseSCDBtn_Click);
            // 
            // txtBrowseICD
            // 
            _txtBrowseICD.Location = new System.Drawing.Point(6, 27);
            _txtBrowseICD.Name = "_txtBrowseICD";
            _txtBrowseICD.ReadOnly = true;
            _txtBrowseICD.Size = new System.Drawing.Size(422, 20);
            _txtBrowseICD.TabIndex = 3;
            _txtBrowseICD.TextChanged += new System.EventHandler(txtBrowseICD_TextChanged);
            // 
            // BrowseICDBtn
            // 
            _BrowseICDBtn.Location = new System.Drawing.Point(441, 27);
            _BrowseICDBtn.Name = "_BrowseICDBtn";
            _BrowseICDBtn.Size = new System.Drawing.Size(91, 23);
            _BrowseICDBtn.TabIndex = 1;
            _BrowseICDBtn.Text = "Browse ICD";
            _BrowseICDBtn.UseVisualStyleBackColor = true;
            _BrowseICDBtn.Click += new System.EventHandler(BrowseICDBtn_Click);
            // 
            // VirtIedLbl
            // 
            VirtIedLbl.AutoSize = true;
            VirtIedLbl.Location = new System.Drawing.Point(3, 9);
            VirtIedLbl.Name = "VirtIedLbl";
            VirtIedLbl.Size = new System.Drawing.Size(93, 13);
            VirtIedLbl.TabIndex = 5;
            VirtIedLbl.Text = "Select Virtual IED:";
            // 
            // Label1
            // 
            Label1.AutoSize = true;
            Label1.Location = new System.Drawing.Point(6, 13);
            Label1.Name = "Label1";
            Label1.Size = new System.Drawing.Size(103, 13);
            Label1.TabIndex = 6;
            Label1.Text = "Select Physical IED:";
            // 
            // CompareBtn
            // 
            _CompareBtn.Location = new System.Drawing.Point(341, 325);
            _CompareBtn.Margin = new System.Windows.Forms.Padding(3, 10, 3, 3);
            _CompareBtn.Name = "_CompareBtn";
            _CompareBtn.Size = new System.Drawing.Size(91, 23);
            _CompareBtn.TabIndex = 3;
            _CompareBtn.Text = "Compare IEDs";
            _CompareBtn.UseVisualStyleBackColor = true;
            _CompareBtn.Click += new System.EventHandler(CompareBtn_Click);
            // 
            // pnlDetail
            // 
            pnlDetail.Controls.Add(GroupBox1);
            pnlDetail.Location = new System.Drawing.Point(6, 151);
            pnlDetail.Name = "pnlDetail";
            pnlDetail.Size = new System.Drawing.Size(559, 53);
            pnlDetail.TabIndex = 7;
            // 
            // GroupBox1
            // 
            GroupBox1.Controls.Add(GCollapsableGroupBoxUnsupportedLnClass);
            GroupBox1.Controls.Add(_CancelBtn1);
            GroupBox1.Controls.Add(_MapBtn);
            GroupBox1.Controls.Add(_CompareBtn);
            GroupBox1.Controls.Add(GCollapsableGroupBoxIncompatibleLnClass);
            GroupBox1.Location = new System.Drawing.Point(0, 12);
            GroupBox1.Name = "GroupBox1";
            GroupBox1.Size = new System.Drawing.Size(551, 100);
            GroupBox1.TabIndex = 3;
            GroupBox1.TabStop = false;
            GroupBox1.Text = "IED Compatibility Check - Report";
            // 
            // CancelBtn1
            // 
            _CancelBtn1.Location = new System.Drawing.Point(438, 325);
            _CancelBtn1.Margin = new System.Windows.Forms.Padding(3, 10, 3, 3);
            _CancelBtn1.Name = "_CancelBtn1";
            _CancelBtn1.Size = new System.Drawing.Size(75, 23);
            _CancelBtn1.TabIndex = 16;
            _CancelBtn1.Text = "Cancel";
            _CancelBtn1.UseVisualStyleBackColor = true;
            _CancelBtn1.Click += new System.EventHandler(CancelBtn_Click);
            // 
            // BoxCompactivityChckbx
            // 
            _BoxCompactivityChckbx.AutoSize = true;
            _BoxCompactivityChckbx.Location = new System.Drawing.Point(9, 131);
            _BoxCompactivityChckbx.Margin = new System.Windows.Forms.Padding(0, 3, 3, 3);
            _BoxCompactivityChckbx.Name = "_BoxCompactivityChckbx";
            _BoxCompactivityChckbx.Size = new System.Drawing.Size(142, 17);
            _BoxCompactivityChckbx.TabIndex = 2;
            _BoxCompactivityChckbx.Text = "Check IED Compatibility ";
            _BoxCompactivityChckbx.UseVisualStyleBackColor = true;
            _BoxCompactivityChckbx.CheckedChanged += new System.EventHandler(BoxCompactivityChckbx_CheckedChanged);
            // 
            // CancelBtn
            // 
            _CancelBtn.Location = new System.Drawing.Point(447, 131);
            _CancelBtn.Name = "_CancelBtn";
            _CancelBtn.Size = new System.Drawing.Size(91, 23);
            _CancelBtn.TabIndex = 1;
            _CancelBtn.Text = "Cancel";
            _CancelBtn.UseVisualStyleBackColor = true;
            _CancelBtn.Click += new System.EventHandler(CancelBtn_Click);
            // 
            // OkBtn
            // 
            _OkBtn.Location = new System.Drawing.Point(363, 131);
            _OkBtn.Name = "_OkBtn";
            _OkBtn.Size = new System.Drawing.Size(75, 23);
            _OkBtn.TabIndex = 0;
            _OkBtn.Text = "OK";
            _OkBtn.UseVisualStyleBackColor = true;
            _OkBtn.Click += new System.EventHandler(OkBtn_Click);
            // 
            // pnlPhysicalIED
            // 
            pnlPhysicalIED.Controls.Add(Label1);
            pnlPhysicalIED.Controls.Add(_txtBrowseICD);
            pnlPhysicalIED.Controls.Add(_BrowseICDBtn);
            pnlPhysicalIED.Location = new System.Drawing.Point(6, 64);
            pnlPhysicalIED.Name = "pnlPhysicalIED";
            pnlPhysicalIED.Size = new System.Drawing.Size(550, 55);
            pnlPhysicalIED.TabIndex = 9;
            // 
            // pnlVirtualIED
            // 
            pnlVirtualIED.Controls.Add(VirtIedLbl);
            pnlVirtualIED.Controls.Add(_VirtIEDComboBox);
            pnlVirtualIED.Controls.Add(_BrowseSCDBtn);
            pnlVirtualIED.Location = new System.Drawing.Point(6, 16);
            pnlVirtualIED.Name = "pnlVirtualIED";
            pnlVirtualIED.Size = new System.Drawing.Size(550, 47);
            pnlVirtualIED.TabIndex = 10;
            // 
            // GCollapsableGroupBoxUnsupportedLnClass
            // 
            GCollapsableGroupBoxUnsupportedLnClass.BackColor = System.Drawing.Color.Transparent;
            GCollapsableGroupBoxUnsupportedLnClass.BackgroundImage = (System.Drawing.Image)resources.GetObject("GCollapsableGroupBoxUnsupportedLnClass.BackgroundImage");
            GCollapsableGroupBoxUnsupportedLnClass.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch;
            GCollapsableGroupBoxUnsupportedLnClass.BorderStyle = System.Windows.Forms.Border3DStyle.Flat;
            GCollapsableGroupBoxUnsupportedLnClass.CanToggle = false;
            GCollapsableGroupBoxUnsupportedLnClass.CaptionFont = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, 0);
            GCollapsableGroupBoxUnsupportedLnClass.CaptionFormatFlag = gCollapsableGroupBox.gCollapsableGroupBox.FormatFlag.NoWrap;
            GCollapsableGroupBoxUnsupportedLnClass.CaptionStyle = gCollapsableGroupBox.gCollapsableGroupBox.CaptionStyleEnum.Normal;
            GCollapsableGroupBoxUnsupportedLnClass.CaptionText = "Unsupported LnClasses :";
            GCollapsableGroupBoxUnsupportedLnClass.CaptionTextAlign = gCollapsableGroupBox.gCollapsableGroupBox.CaptionTextAlignment.Left;
            GCollapsableGroupBoxUnsupportedLnClass.CaptionTextColor = System.Drawing.Color.Black;
            GCollapsableGroupBoxUnsupportedLnClass.CaptionTextHighlightColor = System.Drawing.Color.FromArgb(((int)(((byte)(224)))), ((int)(((byte)(224)))), ((int)(((byte)(224)))));
            GCollapsableGroupBoxUnsupportedLnClass.CollapsedHighlightImage = (System.Drawing.Bitmap)resources.GetObject("GCollapsableGroupBoxUnsupportedLnClass.CollapsedHighlightImage");
            GCollapsableGroupBoxUnsupportedLnClass.CollapsedImage = (System.Drawing.Bitmap)resources.GetObject("GCollapsableGroupBoxUnsupportedLnClass.CollapsedImage");
            GCollapsableGroupBoxUnsupportedLnClass.ControlBoxStyle = gCollapsableGroupBox.gCollapsableGroupBox.ControlBoxStyleEnum.PlusMinus;
            GCollapsableGroupBoxUnsupportedLnClass.Controls.Add(lstUnsupportedLnClasses);
            GCollapsableGroupBoxUnsupportedLnClass.DynamicControl = false;
            GCollapsableGroupBoxUnsupportedLnClass.ExpandedHighlightImage = (System.Drawing.Bitmap)resources.GetObject("GCollapsableGroupBoxUnsupportedLnClass.ExpandedHighlightImage");
            GCollapsableGroupBoxUnsupportedLnClass.ExpandedImage = (System.Drawing.Bitmap)resources.GetObject("GCollapsableGroupBoxUnsupportedLnClass.ExpandedImage");
            GCollapsableGroupBoxUnsupportedLnClass.Location = new System.Drawing.Point(8, 26);
            GCollapsableGroupBoxUnsupportedLnClass.Margin = new System.Windows.Forms.Padding(15, 10, 3, 3);
            GCollapsableGroupBoxUnsupportedLnClass.Name = "GCollapsableGroupBoxUnsupportedLnClass";
            GCollapsableGroupBoxUnsupportedLnClass.Padding = new System.Windows.Forms.Padding(0, 25, 0, 0);
            GCollapsableGroupBoxUnsupportedLnClass.PaneUsesGradient = true;
            GCollapsableGroupBoxUnsupportedLnClass.Size = new System.Drawing.Size(524, 136);
            GCollapsableGroupBoxUnsupportedLnClass.TabIndex = 14;
            GCollapsableGroupBoxUnsupportedLnClass.TooltipText = "";
            // 
            // lstUnsupportedLnClasses
            // 
            lstUnsupportedLnClasses.Dock = System.Windows.Forms.DockStyle.Fill;
            lstUnsupportedLnClasses.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, 0);
            lstUnsupportedLnClasses.FormattingEnabled = true;
            lstUnsupportedLnClasses.Location = new System.Drawing.Point(0, 25);
            lstUnsupportedLnClasses.Margin = new System.Windows.Forms.Padding(8, 3, 3, 3);
            lstUnsupportedLnClasses.Name = "lstUnsupportedLnClasses";
            lstUnsupportedLnClasses.Size = new System.Drawing.Size(524, 111);
            lstUnsupportedLnClasses.TabIndex = 10;
            // 
            // GCollapsableGroupBoxIncompatibleLnClass
            // 
            GCollapsableGroupBoxIncompatibleLnClass.BackColor = System.Drawing.Color.Transparent;
            GCollapsableGroupBoxIncompatibleLnClass.BackgroundImage = (System.Drawing.Image)resources.GetObject("GCollapsableGroupBoxIncompatibleLnClass.BackgroundImage");
            GCollapsableGroupBoxIncompatibleLnClass.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch;
            GCollapsableGroupBoxIncompatibleLnClass.BorderStyle = System.Windows.Forms.Border3DStyle.Flat;
            GCollapsableGroupBoxIncompatibleLnClass.CanToggle = false;
            GCollapsableGroupBoxIncompatibleLnClass.CaptionFont = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, 0);
            GCollapsableGroupBoxIncompatibleLnClass.CaptionFormatFlag = gCollapsableGroupBox.gCollapsableGroupBox.FormatFlag.NoWrap;
            GCollapsableGroupBoxIncompatibleLnClass.CaptionStyle = gCollapsableGroupBox.gCollapsableGroupBox.CaptionStyleEnum.Normal;
            GCollapsableGroupBoxIncompatibleLnClass.CaptionText = "Incompatible LnClasses:";
            GCollapsableGroupBoxIncompatibleLnClass.CaptionTextAlign = gCollapsableGroupBox.gCollapsableGroupBox.CaptionTextAlignment.Left;
            GCollapsableGroupBoxIncompatibleLnClass.CaptionTextColor = System.Drawing.Color.Black;
            GCollapsableGroupBoxIncompatibleLnClass.CaptionTextHighlightColor = System.Drawing.Color.White;
            GCollapsableGroupBoxIncompatibleLnClass.CollapsedHighlightImage = (System.Drawing.Bitmap)resources.GetObject("GCollapsableGroupBoxIncompatibleLnClass.CollapsedHighlightImage");
            GCollapsableGroupBoxIncompatibleLnClass.CollapsedImage = (System.Drawing.Bitmap)resources.GetObject("GCollapsableGroupBoxIncompatibleLnClass.CollapsedImage");
            GCollapsableGroupBoxIncompatibleLnClass.ControlBoxStyle = gCollapsableGroupBox.gCollapsableGroupBox.ControlBoxStyleEnum.PlusMinus;
            GCollapsableGroupBoxIncompatibleLnClass.Controls.Add(grdIncompatibleClasses);
            GCollapsableGroupBoxIncompatibleLnClass.DynamicControl = false;
            GCollapsableGroupBoxIncompatibleLnClass.ExpandedHighlightImage = (System.Drawing.Bitmap)resources.GetObject("GCollapsableGroupBoxIncompatibleLnClass.ExpandedHighlightImage");
            GCollapsableGroupBoxIncompatibleLnClass.ExpandedImage = (System.Drawing.Bitmap)resources.GetObject("GCollapsableGroupBoxIncompatibleLnClass.ExpandedImage");
            GCollapsableGroupBoxIncompatibleLnClass.Location = new System.Drawing.Point(8, 169);
            GCollapsableGroupBoxIncompatibleLnClass.Margin = new System.Windows.Forms.Padding(15, 3, 3, 3);
            GCollapsableGroupBoxIncompatibleLnClass.Name = "GCollapsableGroupBoxIncompatibleLnClass";
            GCollapsableGroupBoxIncompatibleLnClass.Padding = new System.Windows.Forms.Padding(0, 25, 0, 0);
            GCollapsableGroupBoxIncompatibleLnClass.PaneUsesGradient = true;
            GCollapsableGroupBoxIncompatibleLnClass.Size = new System.Drawing.Size(526, 145);
            GCollapsableGroupBoxIncompatibleLnClass.TabIndex = 15;
            GCollapsableGroupBoxIncompatibleLnClass.TooltipText = "";
            // 
            // grdIncompatibleClasses
            // 
            grdIncompatibleClasses.AllowUserToAddRows = false;
            grdIncompatibleClasses.AllowUserToDeleteRows = false;
            grdIncompatibleClasses.AllowUserToResizeColumns = false;
            grdIncompatibleClasses.AllowUserToResizeRows = false;
            grdIncompatibleClasses.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill;
            grdIncompatibleClasses.BackgroundColor = System.Drawing.SystemColors.ButtonHighlight;
            grdIncompatibleClasses.ColumnHeadersBorderStyle = System.Windows.Forms.DataGridViewHeaderBorderStyle.None;
            grdIncompatibleClasses.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.DisableResizing;
            grdIncompatibleClasses.Columns.AddRange(new System.Windows.Forms.DataGridViewColumn[] { DataGridViewTextBoxColumn1, DataGridViewTextBoxColumn2, DataGridViewTextBoxColumn3 });
            grdIncompatibleClasses.Dock = System.Windows.Forms.DockStyle.Fill;
            grdIncompatibleClasses.Location = new System.Drawing.Point(0, 25);
            grdIncompatibleClasses.Margin = new System.Windows.Forms.Padding(8, 3, 3, 3);
            grdIncompatibleClasses.Name = "grdIncompatibleClasses";
            grdIncompatibleClasses.ReadOnly = true;
            grdIncompatibleClasses.RowHeadersBorderStyle = System.Windows.Forms.DataGridViewHeaderBorderStyle.None;
            grdIncompatibleClasses.RowHeadersVisible = false;
            grdIncompatibleClasses.RowHeadersWidthSizeMode = System.Windows.Forms.DataGridViewRowHeadersWidthSizeMode.DisableResizing;
            grdIncompatibleClasses.RowTemplate.ReadOnly = true;
            grdIncompatibleClasses.Size = new System.Drawing.Size(526, 120);
            grdIncompatibleClasses.TabIndex = 11;
            // 
            // DataGridViewTextBoxColumn1
            // 
            DataGridViewTextBoxColumn1.HeaderText = "Ln Class";
            DataGridViewTextBoxColumn1.Name = "DataGridViewTextBoxColumn1";
            DataGridViewTextBoxColumn1.ReadOnly = true;
            DataGridViewTextBoxColumn1.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable;
            // 
            // DataGridViewTextBoxColumn2
            // 
            DataGridViewTextBoxColumn2.HeaderText = "Instances in Virtual Device";
            DataGridViewTextBoxColumn2.Name = "DataGridViewTextBoxColumn2";
            DataGridViewTextBoxColumn2.ReadOnly = true;
            DataGridViewTextBoxColumn2.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable;
            // 
            // DataGridViewTextBoxColumn3
            // 
            DataGridViewTextBoxColumn3.HeaderText = "Instances in Physical Device";
            DataGridViewTextBoxColumn3.Name = "DataGridViewTextBoxColumn3";
            DataGridViewTextBoxColumn3.ReadOnly = true;
            DataGridViewTextBoxColumn3.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable;
            // 
            // frmFpnIedSel
            // 
            AcceptButton = _MapBtn;
            AutoScaleDimensions = new System.Drawing.SizeF(6.0f, 13.0f);
            AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            ClientSize =  new System.Drawing.Size(558, 182);
            Controls.Add(_BoxCompactivityChckbx);
            Controls.Add(_CancelBtn);
            Controls.Add(_OkBtn);
            Controls.Add(pnlVirtualIED);
            Controls.Add(pnlPhysicalIED);
            Controls.Add(pnlDetail);
            FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
            Location = new System.Drawing.Point(300, 250);
            MaximizeBox = false;
            MinimizeBox = false;
            Name = "frmFpnIedSel";
            ShowInTaskbar = false;
            StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
            Text = "Select Virtual and Physical IEDs";
            FormClosing += new System.Windows.Forms.FormClosingEventHandler(FpnIedSelDlg_FormClosing);
            FormClosed += new System.Windows.Forms.FormClosedEventHandler(FpnIedSelDlg_FormClosed);
            Load += new System.EventHandler(FpnIedSelDlg_Load);
            pnlDetail.ResumeLayout(false);
            GroupBox1.ResumeLayout(false);
            pnlPhysicalIED.ResumeLayout(false);
            pnlPhysicalIED.PerformLayout();
            pnlVirtualIED.ResumeLayout(false);
            pnlVirtualIED.PerformLayout();
            GCollapsableGroupBoxUnsupportedLnClass.ResumeLayout(false);
            GCollapsableGroupBoxIncompatibleLnClass.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)grdIncompatibleClasses).EndInit();
            this.ResumeLayout(false);
            PerformLayout();
		}
		private System.Windows.Forms.Button _MapBtn;
		internal System.Windows.Forms.Button MapBtn {
			[System.Diagnostics.DebuggerNonUserCode(), System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
			get { return _MapBtn; }
			[System.Diagnostics.DebuggerNonUserCode(), System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
			set {
				if (_MapBtn != null) {
					_MapBtn.Click -= MapBtn_Click;
				}
				_MapBtn = value;
				if (_MapBtn != null) {
					_MapBtn.Click += MapBtn_Click;
				}
			}
		}
		private System.Windows.Forms.Button _BrowseSCDBtn;
		internal System.Windows.Forms.Button BrowseSCDBtn {
			[System.Diagnostics.DebuggerNonUserCode(), System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
			get { return _BrowseSCDBtn; }
			[System.Diagnostics.DebuggerNonUserCode(), System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
			set {
				if (_BrowseSCDBtn != null) {
					_BrowseSCDBtn.Click -= BrowseSCDBtn_Click;
				}
				_BrowseSCDBtn = value;
				if (_BrowseSCDBtn != null) {
					_BrowseSCDBtn.Click += BrowseSCDBtn_Click;
				}
			}
		}
		private System.Windows.Forms.TextBox _txtBrowseICD;
		internal System.Windows.Forms.TextBox txtBrowseICD {
			[System.Diagnostics.DebuggerNonUserCode(), System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
			get { return _txtBrowseICD; }
			[System.Diagnostics.DebuggerNonUserCode(), System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
			set {
				if (_txtBrowseICD != null) {
					_txtBrowseICD.TextChanged -= txtBrowseICD_TextChanged;
				}
				_txtBrowseICD = value;
				if (_txtBrowseICD != null) {
					_txtBrowseICD.TextChanged += txtBrowseICD_TextChanged;
				}
			}
		}
		private System.Windows.Forms.Button _BrowseICDBtn;
		internal System.Windows.Forms.Button BrowseICDBtn {
			[System.Diagnostics.DebuggerNonUserCode(), System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
			get { return _BrowseICDBtn; }
			[System.Diagnostics.DebuggerNonUserCode(), System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
			set {
				if (_BrowseICDBtn != null) {
					_BrowseICDBtn.Click -= BrowseICDBtn_Click;
				}
				_BrowseICDBtn = value;
				if (_BrowseICDBtn != null) {
					_BrowseICDBtn.Click += BrowseICDBtn_Click;
				}
			}
		}
		private System.Windows.Forms.Label VirtIedLbl;
		private System.Windows.Forms.Label Label1;
		private System.Windows.Forms.Button _CompareBtn;
		internal System.Windows.Forms.Button CompareBtn {
			[System.Diagnostics.DebuggerNonUserCode(), System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
			get { return _CompareBtn; }
			[System.Diagnostics.DebuggerNonUserCode(), System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
			set {
				if (_CompareBtn != null) {
					_CompareBtn.Click -= CompareBtn_Click;
				}
				_CompareBtn = value;
				if (_CompareBtn != null) {
					_CompareBtn.Click += CompareBtn_Click;
				}
			}
		}
		private System.Windows.Forms.ComboBox _VirtIEDComboBox;
		internal System.Windows.Forms.ComboBox VirtIEDComboBox {
			[System.Diagnostics.DebuggerNonUserCode(), System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
			get { return _VirtIEDComboBox; }
			[System.Diagnostics.DebuggerNonUserCode(), System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
			set {
				if (_VirtIEDComboBox != null) {
					_VirtIEDComboBox.SelectedIndexChanged -= VirtIEDComboBox_SelectedIndexChanged;
				}
				_VirtIEDComboBox = value;
				if (_VirtIEDComboBox != null) {
					_VirtIEDComboBox.SelectedIndexChanged += VirtIEDComboBox_SelectedIndexChanged;
				}
			}
		}
		private System.Windows.Forms.Panel pnlDetail;
		private System.Windows.Forms.CheckBox _BoxCompactivityChckbx;
		internal System.Windows.Forms.CheckBox BoxCompactivityChckbx {
			[System.Diagnostics.DebuggerNonUserCode(), System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
			get { return _BoxCompactivityChckbx; }
			[System.Diagnostics.DebuggerNonUserCode(), System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
			set {
				if (_BoxCompactivityChckbx != null) {
					_BoxCompactivityChckbx.CheckedChanged -= BoxCompactivityChckbx_CheckedChanged;
				}
				_BoxCompactivityChckbx = value;
				if (_BoxCompactivityChckbx != null) {
					_BoxCompactivityChckbx.CheckedChanged += BoxCompactivityChckbx_CheckedChanged;
				}
			}
		}
		private System.Windows.Forms.Button _CancelBtn;
		internal System.Windows.Forms.Button CancelBtn {
			[System.Diagnostics.DebuggerNonUserCode(), System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
			get { return _CancelBtn; }
			[System.Diagnostics.DebuggerNonUserCode(), System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
			set {
				if (_CancelBtn != null) {
					_CancelBtn.Click -= CancelBtn_Click;
				}
				_CancelBtn = value;
				if (_CancelBtn != null) {
					_CancelBtn.Click += CancelBtn_Click;
				}
			}
		}
		private System.Windows.Forms.Button _OkBtn;
		internal System.Windows.Forms.Button OkBtn {
			[System.Diagnostics.DebuggerNonUserCode(), System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
			get { return _OkBtn; }
			[System.Diagnostics.DebuggerNonUserCode(), System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
			set {
				if (_OkBtn != null) {
					_OkBtn.Click -= OkBtn_Click;
				}
				_OkBtn = value;
				if (_OkBtn != null) {
					_OkBtn.Click += OkBtn_Click;
				}
			}
		}
		private System.Windows.Forms.DataGridView grdIncompatibleClasses;
		private System.Windows.Forms.ListBox lstUnsupportedLnClasses;
		private gCollapsableGroupBox.gCollapsableGroupBox GCollapsableGroupBoxUnsupportedLnClass;
		private gCollapsableGroupBox.gCollapsableGroupBox GCollapsableGroupBoxIncompatibleLnClass;
		private System.Windows.Forms.Button _CancelBtn1;
		internal System.Windows.Forms.Button CancelBtn1 {
			[System.Diagnostics.DebuggerNonUserCode(), System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
			get { return _CancelBtn1; }
			[System.Diagnostics.DebuggerNonUserCode(), System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
			set {
				if (_CancelBtn1 != null) {
					_CancelBtn1.Click -= CancelBtn_Click;
				}
				_CancelBtn1 = value;
				if (_CancelBtn1 != null) {
					_CancelBtn1.Click += CancelBtn_Click;
				}
			}
		}
		private System.Windows.Forms.DataGridViewTextBoxColumn DataGridViewTextBoxColumn1;
		private System.Windows.Forms.DataGridViewTextBoxColumn DataGridViewTextBoxColumn2;
		private System.Windows.Forms.DataGridViewTextBoxColumn DataGridViewTextBoxColumn3;
		private System.Windows.Forms.Panel pnlPhysicalIED;
		private System.Windows.Forms.Panel pnlVirtualIED;
		private System.Windows.Forms.GroupBox GroupBox1;
	}
}
