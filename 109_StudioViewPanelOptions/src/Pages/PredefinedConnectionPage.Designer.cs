namespace Studio.View.Panel.Options.Pages
{
  partial class PredefinedConnectionPage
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
      if (disposing && ( components != null )) components.Dispose();
      base.Dispose(disposing);
    }

    #region Component Designer generated code

    /// <summary> 
    /// Required method for Designer support - do not modify 
    /// the contents of this method with the code editor.
    /// </summary>
    private void InitializeComponent()
    {
			this.components = new System.ComponentModel.Container();
			this.mInfoLabel = new System.Windows.Forms.Label();
			this.mEditorsFlowLayoutPanel = new System.Windows.Forms.FlowLayoutPanel();
			this.mBtnAdd = new System.Windows.Forms.Button();
			this.mBtnRemove = new System.Windows.Forms.Button();
			this.mEditBtn = new System.Windows.Forms.Button();
			this.mRestoreDefaults = new System.Windows.Forms.Button();
			this.mConnectionsListView = new Studio.View.Controls.CCListView();
			this.mProtocolCH = ( (System.Windows.Forms.ColumnHeader)( new System.Windows.Forms.ColumnHeader() ) );
			this.mNameCH = ( (System.Windows.Forms.ColumnHeader)( new System.Windows.Forms.ColumnHeader() ) );
			this.mImageList = ( (System.Windows.Forms.ImageList)( new System.Windows.Forms.ImageList(this.components) ) );
			this.tableLayoutPanel1 = new System.Windows.Forms.TableLayoutPanel();
			this.pictureBox1 = new System.Windows.Forms.PictureBox();
			this.mEditorsFlowLayoutPanel.SuspendLayout();
			this.tableLayoutPanel1.SuspendLayout();
			( (System.ComponentModel.ISupportInitialize)( this.pictureBox1 ) ).BeginInit();
			this.SuspendLayout();
			// 
			// mInfoLabel
			// 
			this.mInfoLabel.BackColor = System.Drawing.Color.Transparent;
			this.mInfoLabel.Dock = System.Windows.Forms.DockStyle.Fill;
			this.mInfoLabel.ForeColor = System.Drawing.Color.Gray;
			this.mInfoLabel.Location = new System.Drawing.Point(49, 0);
			this.mInfoLabel.Name = "mInfoLabel";
			this.mInfoLabel.Size = new System.Drawing.Size(449, 48);
			this.mInfoLabel.TabIndex = 9;
			this.mInfoLabel.Text = "Here you can maintain connection\'s predefined parameters.";
			this.mInfoLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			// 
			// mEditorsFlowLayoutPanel
			// 
			this.mEditorsFlowLayoutPanel.AutoSize = true;
			this.mEditorsFlowLayoutPanel.BackColor = System.Drawing.SystemColors.Control;
			this.mEditorsFlowLayoutPanel.Controls.Add(this.mBtnAdd);
			this.mEditorsFlowLayoutPanel.Controls.Add(this.mBtnRemove);
			this.mEditorsFlowLayoutPanel.Controls.Add(this.mEditBtn);
			this.mEditorsFlowLayoutPanel.Controls.Add(this.mRestoreDefaults);
			this.mEditorsFlowLayoutPanel.Dock = System.Windows.Forms.DockStyle.Bottom;
			this.mEditorsFlowLayoutPanel.Location = new System.Drawing.Point(0, 381);
			this.mEditorsFlowLayoutPanel.Name = "mEditorsFlowLayoutPanel";
			this.mEditorsFlowLayoutPanel.Size = new System.Drawing.Size(501, 33);
			this.mEditorsFlowLayoutPanel.TabIndex = 6;
			// 
			// mBtnAdd
			// 
			this.mBtnAdd.AutoSize = true;
			this.mBtnAdd.Location = new System.Drawing.Point(3, 3);
			this.mBtnAdd.Name = "mBtnAdd";
			this.mBtnAdd.Size = new System.Drawing.Size(75, 27);
			this.mBtnAdd.TabIndex = 2;
			this.mBtnAdd.Text = "Add";
			this.mBtnAdd.UseVisualStyleBackColor = true;
			this.mBtnAdd.Click += new System.EventHandler(this.mBtnAdd_Click);
			// 
			// mBtnRemove
			// 
			this.mBtnRemove.AutoSize = true;
			this.mBtnRemove.Location = new System.Drawing.Point(84, 3);
			this.mBtnRemove.Name = "mBtnRemove";
			this.mBtnRemove.Size = new System.Drawing.Size(75, 27);
			this.mBtnRemove.TabIndex = 3;
			this.mBtnRemove.Text = "Delete";
			this.mBtnRemove.UseVisualStyleBackColor = true;
			this.mBtnRemove.Click += new System.EventHandler(this.mBtnRemove_Click);
			// 
			// mEditBtn
			// 
			this.mEditBtn.AutoSize = true;
			this.mEditBtn.Location = new System.Drawing.Point(182, 3);
			this.mEditBtn.Margin = new System.Windows.Forms.Padding(20, 3, 3, 3);
			this.mEditBtn.Name = "mEditBtn";
			this.mEditBtn.Size = new System.Drawing.Size(75, 27);
			this.mEditBtn.TabIndex = 1;
			this.mEditBtn.Text = "Edit...";
			this.mEditBtn.UseVisualStyleBackColor = true;
			this.mEditBtn.Click += new System.EventHandler(this.OnEditClick);
			// 
			// mRestoreDefaults
			// 
			this.mRestoreDefaults.AutoSize = true;
			this.mRestoreDefaults.Location = new System.Drawing.Point(265, 3);
			this.mRestoreDefaults.Margin = new System.Windows.Forms.Padding(5, 3, 3, 3);
			this.mRestoreDefaults.Name = "mRestoreDefaults";
			this.mRestoreDefaults.Size = new System.Drawing.Size(109, 27);
			this.mRestoreDefaults.TabIndex = 4;
			this.mRestoreDefaults.Text = "Restore defaults...";
			this.mRestoreDefaults.UseVisualStyleBackColor = true;
			this.mRestoreDefaults.Click += new System.EventHandler(this.OnRestoreDefaults);
			// 
			// mConnectionsListView
			// 
			this.mConnectionsListView.Columns.AddRange(new System.Windows.Forms.ColumnHeader[] {
            this.mProtocolCH,
            this.mNameCH});
			this.mConnectionsListView.Dock = System.Windows.Forms.DockStyle.Fill;
			this.mConnectionsListView.FullRowSelect = true;
			this.mConnectionsListView.GridLines = true;
			this.mConnectionsListView.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.Nonclickable;
			this.mConnectionsListView.HideSelection = false;
			this.mConnectionsListView.Location = new System.Drawing.Point(0, 48);
			this.mConnectionsListView.MultiSelect = false;
			this.mConnectionsListView.Name = "mConnectionsListView";
			this.mConnectionsListView.Size = new System.Drawing.Size(501, 333);
			this.mConnectionsListView.SmallImageList = this.mImageList;
			this.mConnectionsListView.Sorting = System.Windows.Forms.SortOrder.Ascending;
			this.mConnectionsListView.TabIndex = 7;
			this.mConnectionsListView.UseCompatibleStateImageBehavior = false;
			this.mConnectionsListView.View = System.Windows.Forms.View.Details;
			this.mConnectionsListView.MouseDoubleClick += new System.Windows.Forms.MouseEventHandler(this.OnMouseDoubleClick);
			this.mConnectionsListView.ItemSelectionChanged += new System.Windows.Forms.ListViewItemSelectionChangedEventHandler(this.mConnectionsListView_ItemSelectionChanged);
			// 
			// mProtocolCH
			// 
			this.mProtocolCH.Text = "Protocol";
			this.mProtocolCH.Width = 125;
			// 
			// mNameCH
			// 
			this.mNameCH.Text = "Name";
			this.mNameCH.Width = 400;
			// 
			// mImageList
			// 
			this.mImageList.ColorDepth = System.Windows.Forms.ColorDepth.Depth32Bit;
			this.mImageList.ImageSize = new System.Drawing.Size(16, 16);
			this.mImageList.TransparentColor = System.Drawing.Color.Transparent;
			// 
			// tableLayoutPanel1
			// 
			this.tableLayoutPanel1.ColumnCount = 2;
			this.tableLayoutPanel1.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 46F));
			this.tableLayoutPanel1.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100F));
			this.tableLayoutPanel1.Controls.Add(this.mInfoLabel, 1, 0);
			this.tableLayoutPanel1.Controls.Add(this.pictureBox1, 0, 0);
			this.tableLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Top;
			this.tableLayoutPanel1.Location = new System.Drawing.Point(0, 0);
			this.tableLayoutPanel1.Name = "tableLayoutPanel1";
			this.tableLayoutPanel1.RowCount = 1;
			this.tableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100F));
			this.tableLayoutPanel1.Size = new System.Drawing.Size(501, 48);
			this.tableLayoutPanel1.TabIndex = 48;
			// 
			// pictureBox1
			// 
			this.pictureBox1.Anchor = System.Windows.Forms.AnchorStyles.None;
			this.pictureBox1.Image = global::Studio.View.Panel.Options.Properties.Resources.IconInfo32;
			this.pictureBox1.Location = new System.Drawing.Point(7, 8);
			this.pictureBox1.Name = "pictureBox1";
			this.pictureBox1.Size = new System.Drawing.Size(32, 32);
			this.pictureBox1.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize;
			this.pictureBox1.TabIndex = 10;
			this.pictureBox1.TabStop = false;
			// 
			// PredefinedConnectionPage
			// 
			this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
			this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
			this.AutoScrollMinSize = new System.Drawing.Size(283, 243);
			this.BackColor = System.Drawing.Color.Transparent;
			this.Controls.Add(this.mConnectionsListView);
			this.Controls.Add(this.tableLayoutPanel1);
			this.Controls.Add(this.mEditorsFlowLayoutPanel);
			this.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ( (byte)( 238 ) ));
			this.Margin = new System.Windows.Forms.Padding(4);
			this.Name = "PredefinedConnectionPage";
			this.Size = new System.Drawing.Size(501, 414);
			this.mEditorsFlowLayoutPanel.ResumeLayout(false);
			this.mEditorsFlowLayoutPanel.PerformLayout();
			this.tableLayoutPanel1.ResumeLayout(false);
			this.tableLayoutPanel1.PerformLayout();
			( (System.ComponentModel.ISupportInitialize)( this.pictureBox1 ) ).EndInit();
			this.ResumeLayout(false);
			this.PerformLayout();

    }

    #endregion
    private System.Windows.Forms.Label mInfoLabel;
    private System.Windows.Forms.FlowLayoutPanel mEditorsFlowLayoutPanel;
    private System.Windows.Forms.Button mEditBtn;
    private Studio.View.Controls.CCListView mConnectionsListView;
    private System.Windows.Forms.ColumnHeader mNameCH;
    private System.Windows.Forms.ImageList mImageList;
    private System.Windows.Forms.TableLayoutPanel tableLayoutPanel1;
    private System.Windows.Forms.PictureBox pictureBox1;
    private System.Windows.Forms.Button mBtnAdd;
    private System.Windows.Forms.Button mBtnRemove;
    private System.Windows.Forms.ColumnHeader mProtocolCH;
    private System.Windows.Forms.Button mRestoreDefaults;
  }
}
