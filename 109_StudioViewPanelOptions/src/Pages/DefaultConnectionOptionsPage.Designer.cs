using System.ComponentModel;
using System.Windows.Forms;
using Studio.View.Controls;

namespace Studio.View.Panel.Options.Pages
{
	partial class DefaultConnectionOptionsPage
	{
		/// <summary>
		/// Required designer variable.
		/// </summary>
		private IContainer components = null;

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
            this.mEditBtn = new System.Windows.Forms.Button();
            this.mSetupBtn = new System.Windows.Forms.Button();
            this.mEditInitialBtn = new System.Windows.Forms.Button();
            this.mConnectionsListView = new Studio.View.Controls.CCListView();
            this.mProtocolCH = new System.Windows.Forms.ColumnHeader();
            this.mDeviceCH = new System.Windows.Forms.ColumnHeader();
            this.mPortCH = new System.Windows.Forms.ColumnHeader();
            this.mImageList = new System.Windows.Forms.ImageList(this.components);
            this.tableLayoutPanel1 = new System.Windows.Forms.TableLayoutPanel();
            this.pictureBox1 = new System.Windows.Forms.PictureBox();
            this.mRestoreDefaults = new System.Windows.Forms.Button();
            this.mEditorsFlowLayoutPanel.SuspendLayout();
            this.tableLayoutPanel1.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.pictureBox1)).BeginInit();
            this.SuspendLayout();
            // 
            // mInfoLabel
            // 
            this.mInfoLabel.BackColor = System.Drawing.Color.Transparent;
            this.mInfoLabel.Dock = System.Windows.Forms.DockStyle.Fill;
            this.mInfoLabel.ForeColor = System.Drawing.Color.Gray;
            this.mInfoLabel.Location = new System.Drawing.Point(49, 0);
            this.mInfoLabel.Name = "mInfoLabel";
            this.mInfoLabel.Size = new System.Drawing.Size(482, 48);
            this.mInfoLabel.TabIndex = 9;
            this.mInfoLabel.Text = "Here, you can maintain default parameters of connections.";
            this.mInfoLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // mEditorsFlowLayoutPanel
            // 
            this.mEditorsFlowLayoutPanel.AutoSize = true;
            this.mEditorsFlowLayoutPanel.BackColor = System.Drawing.SystemColors.Control;
            this.mEditorsFlowLayoutPanel.Controls.Add(this.mEditBtn);
            this.mEditorsFlowLayoutPanel.Controls.Add(this.mSetupBtn);
            this.mEditorsFlowLayoutPanel.Controls.Add(this.mEditInitialBtn);
            this.mEditorsFlowLayoutPanel.Controls.Add(this.mRestoreDefaults);
            this.mEditorsFlowLayoutPanel.Dock = System.Windows.Forms.DockStyle.Bottom;
            this.mEditorsFlowLayoutPanel.Location = new System.Drawing.Point(0, 414);
            this.mEditorsFlowLayoutPanel.Margin = new System.Windows.Forms.Padding(0);
            this.mEditorsFlowLayoutPanel.Name = "mEditorsFlowLayoutPanel";
            this.mEditorsFlowLayoutPanel.Size = new System.Drawing.Size(534, 33);
            this.mEditorsFlowLayoutPanel.TabIndex = 6;
            // 
            // mEditBtn
            // 
            this.mEditBtn.AutoSize = true;
            this.mEditBtn.Location = new System.Drawing.Point(3, 3);
            this.mEditBtn.Name = "mEditBtn";
            this.mEditBtn.Size = new System.Drawing.Size(75, 27);
            this.mEditBtn.TabIndex = 1;
            this.mEditBtn.Text = "Edit...";
            this.mEditBtn.UseVisualStyleBackColor = true;
            this.mEditBtn.Click += new System.EventHandler(this.OnEditClick);
            // 
            // mSetupBtn
            // 
            this.mSetupBtn.AutoSize = true;
            this.mSetupBtn.Location = new System.Drawing.Point(84, 3);
            this.mSetupBtn.Name = "mSetupBtn";
            this.mSetupBtn.Size = new System.Drawing.Size(75, 27);
            this.mSetupBtn.TabIndex = 2;
            this.mSetupBtn.Text = "Setup...";
            this.mSetupBtn.UseVisualStyleBackColor = true;
            this.mSetupBtn.Click += new System.EventHandler(this.OnSetupClick);
            // 
            // mEditInitialBtn
            // 
            this.mEditInitialBtn.AutoSize = true;
            this.mEditInitialBtn.Location = new System.Drawing.Point(165, 3);
            this.mEditInitialBtn.Name = "mEditInitialBtn";
            this.mEditInitialBtn.Size = new System.Drawing.Size(90, 27);
            this.mEditInitialBtn.TabIndex = 3;
            this.mEditInitialBtn.Text = "Edit Initial...";
            this.mEditInitialBtn.UseVisualStyleBackColor = true;
            this.mEditInitialBtn.Click += new System.EventHandler(this.OnEditInitialClick);
            // 
            // mConnectionsListView
            // 
            this.mConnectionsListView.Columns.AddRange(new System.Windows.Forms.ColumnHeader[] {
            this.mProtocolCH,
            this.mDeviceCH,
            this.mPortCH});
            this.mConnectionsListView.Dock = System.Windows.Forms.DockStyle.Fill;
            this.mConnectionsListView.FullRowSelect = true;
            this.mConnectionsListView.GridLines = true;
            this.mConnectionsListView.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.Nonclickable;
            this.mConnectionsListView.HideSelection = false;
            this.mConnectionsListView.Location = new System.Drawing.Point(0, 48);
            this.mConnectionsListView.MultiSelect = false;
            this.mConnectionsListView.Name = "mConnectionsListView";
            this.mConnectionsListView.Size = new System.Drawing.Size(534, 366);
            this.mConnectionsListView.SmallImageList = this.mImageList;
            this.mConnectionsListView.Sorting = System.Windows.Forms.SortOrder.Ascending;
            this.mConnectionsListView.TabIndex = 7;
            this.mConnectionsListView.UseCompatibleStateImageBehavior = false;
            this.mConnectionsListView.View = System.Windows.Forms.View.Details;
            this.mConnectionsListView.ItemSelectionChanged += new System.Windows.Forms.ListViewItemSelectionChangedEventHandler(this.mConnectionsListView_ItemSelectionChanged);
            this.mConnectionsListView.MouseDoubleClick += new System.Windows.Forms.MouseEventHandler(this.OnMouseDoubleClick);
            // 
            // mProtocolCH
            // 
            this.mProtocolCH.Text = "Protocol";
            this.mProtocolCH.Width = 123;
            // 
            // mDeviceCH
            // 
            this.mDeviceCH.Text = "Device Type";
            this.mDeviceCH.Width = 123;
            // 
            // mPortCH
            // 
            this.mPortCH.Text = "Port Type";
            this.mPortCH.Width = 123;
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
            this.tableLayoutPanel1.Size = new System.Drawing.Size(534, 48);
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
            // mRestoreDefaults
            // 
            this.mRestoreDefaults.AutoSize = true;
            this.mRestoreDefaults.Location = new System.Drawing.Point(247, 3);
            this.mRestoreDefaults.Name = "mRestoreDefaults";
            this.mRestoreDefaults.Size = new System.Drawing.Size(109, 25);
            this.mRestoreDefaults.TabIndex = 4;
            this.mRestoreDefaults.Text = "Restore defaults...";
            this.mRestoreDefaults.UseVisualStyleBackColor = true;
            this.mRestoreDefaults.Click += new System.EventHandler(this.OnRestoreDefaults);
            // 
            // DefaultConnectionOptionsPage
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(8F, 17F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.AutoScrollMinSize = new System.Drawing.Size(283, 243);
            this.BackColor = System.Drawing.Color.Transparent;
            this.Controls.Add(this.mConnectionsListView);
            this.Controls.Add(this.tableLayoutPanel1);
            this.Controls.Add(this.mEditorsFlowLayoutPanel);
            this.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(238)));
            this.Margin = new System.Windows.Forms.Padding(4);
            this.MinimumSize = new System.Drawing.Size(150, 130);
            this.Name = "DefaultConnectionOptionsPage";
            this.Size = new System.Drawing.Size(534, 447);
            this.mEditorsFlowLayoutPanel.ResumeLayout(false);
            this.mEditorsFlowLayoutPanel.PerformLayout();
            this.tableLayoutPanel1.ResumeLayout(false);
            this.tableLayoutPanel1.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.pictureBox1)).EndInit();
            this.ResumeLayout(false);
            this.PerformLayout();

		}

		#endregion
        private CCListView mConnectionsListView;
        private Label mInfoLabel;
        private FlowLayoutPanel mEditorsFlowLayoutPanel;
        private Button mEditBtn;
        private Button mSetupBtn;
        private Button mEditInitialBtn;
        private ColumnHeader mProtocolCH;
        private ColumnHeader mDeviceCH;
        private ColumnHeader mPortCH;
        private ImageList mImageList;
        private TableLayoutPanel tableLayoutPanel1;
        private PictureBox pictureBox1;
        private Button mRestoreDefaults;
    }
}
