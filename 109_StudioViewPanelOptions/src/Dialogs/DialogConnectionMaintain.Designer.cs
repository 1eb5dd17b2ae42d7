namespace Studio.View.Panel.Options.Dialogs
{
    partial class DialogConnectionMaintain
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

        /// <summary>
        /// Required method for Designer support - do not modify
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            this.mTableLayoutPanel = new System.Windows.Forms.TableLayoutPanel();
            this.mInfoLabel = new System.Windows.Forms.Label();
            this.mPictureBox = new System.Windows.Forms.PictureBox();
            this.mEditorsFlowLayoutPanel = new System.Windows.Forms.FlowLayoutPanel();
            this.mCloseBtn = new System.Windows.Forms.Button();
            this.mParamsListView = new Studio.View.Controls.CCExtendedListView();
            this.mComboBox = new System.Windows.Forms.ComboBox();
            this.mTableLayoutPanel.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.mPictureBox)).BeginInit();
            this.mEditorsFlowLayoutPanel.SuspendLayout();
            this.SuspendLayout();
            // 
            // mTableLayoutPanel
            // 
            this.mTableLayoutPanel.ColumnCount = 2;
            this.mTableLayoutPanel.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.AutoSize));
            this.mTableLayoutPanel.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100F));
            this.mTableLayoutPanel.Controls.Add(this.mInfoLabel, 1, 0);
            this.mTableLayoutPanel.Controls.Add(this.mPictureBox, 0, 0);
            this.mTableLayoutPanel.Dock = System.Windows.Forms.DockStyle.Top;
            this.mTableLayoutPanel.Location = new System.Drawing.Point(0, 0);
            this.mTableLayoutPanel.Name = "mTableLayoutPanel";
            this.mTableLayoutPanel.RowCount = 1;
            this.mTableLayoutPanel.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100F));
            this.mTableLayoutPanel.Size = new System.Drawing.Size(430, 57);
            this.mTableLayoutPanel.TabIndex = 5;
            // 
            // mInfoLabel
            // 
            this.mInfoLabel.AutoSize = true;
            this.mInfoLabel.BackColor = System.Drawing.Color.Transparent;
            this.mInfoLabel.Dock = System.Windows.Forms.DockStyle.Fill;
            this.mInfoLabel.ForeColor = System.Drawing.Color.Gray;
            this.mInfoLabel.Location = new System.Drawing.Point(41, 0);
            this.mInfoLabel.Name = "mInfoLabel";
            this.mInfoLabel.Size = new System.Drawing.Size(386, 57);
            this.mInfoLabel.TabIndex = 9;
            this.mInfoLabel.Text = "Here, you can setup default connection parameters.";
            this.mInfoLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // mPictureBox
            // 
            this.mPictureBox.Anchor = System.Windows.Forms.AnchorStyles.None;
            this.mPictureBox.Image = global::Studio.View.Panel.Options.Properties.Resources.IconInfo32;
            this.mPictureBox.Location = new System.Drawing.Point(3, 12);
            this.mPictureBox.Name = "mPictureBox";
            this.mPictureBox.Size = new System.Drawing.Size(32, 32);
            this.mPictureBox.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize;
            this.mPictureBox.TabIndex = 10;
            this.mPictureBox.TabStop = false;
            // 
            // mEditorsFlowLayoutPanel
            // 
            this.mEditorsFlowLayoutPanel.AutoSize = true;
            this.mEditorsFlowLayoutPanel.BackColor = System.Drawing.SystemColors.Control;
            this.mEditorsFlowLayoutPanel.Controls.Add(this.mCloseBtn);
            this.mEditorsFlowLayoutPanel.Dock = System.Windows.Forms.DockStyle.Bottom;
            this.mEditorsFlowLayoutPanel.FlowDirection = System.Windows.Forms.FlowDirection.RightToLeft;
            this.mEditorsFlowLayoutPanel.Location = new System.Drawing.Point(0, 272);
            this.mEditorsFlowLayoutPanel.Name = "mEditorsFlowLayoutPanel";
            this.mEditorsFlowLayoutPanel.Size = new System.Drawing.Size(430, 33);
            this.mEditorsFlowLayoutPanel.TabIndex = 6;
            // 
            // mCloseBtn
            // 
            this.mCloseBtn.BackColor = System.Drawing.Color.Transparent;
            this.mCloseBtn.DialogResult = System.Windows.Forms.DialogResult.OK;
            this.mEditorsFlowLayoutPanel.SetFlowBreak(this.mCloseBtn, true);
            this.mCloseBtn.Location = new System.Drawing.Point(352, 5);
            this.mCloseBtn.Margin = new System.Windows.Forms.Padding(3, 5, 3, 5);
            this.mCloseBtn.Name = "mCloseBtn";
            this.mCloseBtn.Size = new System.Drawing.Size(75, 23);
            this.mCloseBtn.TabIndex = 3;
            this.mCloseBtn.Text = "OK";
            this.mCloseBtn.UseVisualStyleBackColor = false;
            this.mCloseBtn.Click += new System.EventHandler(this.OnCloseClick);
            // 
            // mParamsListView
            // 
            this.mParamsListView.AllowColumnReorder = true;
            this.mParamsListView.Dock = System.Windows.Forms.DockStyle.Fill;
            this.mParamsListView.DoubleClickActivation = false;
            this.mParamsListView.FullRowSelect = true;
            this.mParamsListView.GridLines = true;
            this.mParamsListView.Location = new System.Drawing.Point(0, 57);
            this.mParamsListView.Name = "mParamsListView";
            this.mParamsListView.Size = new System.Drawing.Size(430, 215);
            this.mParamsListView.TabIndex = 4;
            this.mParamsListView.UseCompatibleStateImageBehavior = false;
            this.mParamsListView.View = System.Windows.Forms.View.Details;
            this.mParamsListView.SubItemClicked += new Studio.View.Controls.SubItemEventHandler(this.SubItemClicked);
            // 
            // mComboBox
            // 
            this.mComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.mComboBox.FormattingEnabled = true;
            this.mComboBox.Location = new System.Drawing.Point(400, 60);
            this.mComboBox.Name = "mComboBox";
            this.mComboBox.Size = new System.Drawing.Size(140, 21);
            this.mComboBox.TabIndex = 5;
            // 
            // DialogConnectionMaintain
            // 
            this.AcceptButton = this.mCloseBtn;
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.BackColor = System.Drawing.Color.White;
            this.ClientSize = new System.Drawing.Size(430, 305);
            this.Controls.Add(this.mParamsListView);
            this.Controls.Add(this.mEditorsFlowLayoutPanel);
            this.Controls.Add(this.mTableLayoutPanel);
            this.Controls.Add(this.mComboBox);
            this.Font = new System.Drawing.Font("Tahoma", 8.25F);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "DialogConnectionMaintain";
            this.ShowIcon = false;
            this.ShowInTaskbar = false;
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
            this.Text = "Default Connection Maintain";
            this.mTableLayoutPanel.ResumeLayout(false);
            this.mTableLayoutPanel.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.mPictureBox)).EndInit();
            this.mEditorsFlowLayoutPanel.ResumeLayout(false);
            this.ResumeLayout(false);
            this.PerformLayout();

        }

        #endregion

        private Controls.CCExtendedListView mParamsListView;
        private System.Windows.Forms.Button mCloseBtn;
        private System.Windows.Forms.FlowLayoutPanel mEditorsFlowLayoutPanel;
        private System.Windows.Forms.TableLayoutPanel mTableLayoutPanel;
        private System.Windows.Forms.Label mInfoLabel;
        private System.Windows.Forms.PictureBox mPictureBox;
        private System.Windows.Forms.ComboBox mComboBox;
    }
}
