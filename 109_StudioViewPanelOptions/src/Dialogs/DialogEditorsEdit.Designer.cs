namespace Studio.View.Panel.Options.Dialogs {
	partial class DialogEditorsEdit {
		/// <summary>
		/// Required designer variable.
		/// </summary>
		private System.ComponentModel.IContainer components = null;

		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		/// <param name="disposing">true if managed resources should be disposed; otherwise, false.</param>
		protected override void Dispose(bool disposing) {
			if (disposing && (components != null)) {
				components.Dispose();
			}
			base.Dispose(disposing);
		}

		#region Windows Form Designer generated code

		/// <summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent() {
            this.flowLayoutPanel1 = new System.Windows.Forms.FlowLayoutPanel();
            this.mButtonCancel = new System.Windows.Forms.Button();
            this.mButtonOk = new System.Windows.Forms.Button();
            this.mLblInfo = new System.Windows.Forms.Label();
            this.mLblTitle = new System.Windows.Forms.Label();
            this.lblLine = new System.Windows.Forms.Label();
            this.mArgsLabel = new System.Windows.Forms.Label();
            this.mEditorArgsTextBox = new Studio.View.Controls.CCTextBoxWithPrompt();
            this.mBrowseButton = new System.Windows.Forms.Button();
            this.mPathLabel = new System.Windows.Forms.Label();
            this.mEditorPathTextBox = new Studio.View.Controls.CCTextBoxWithPrompt();
            this.mNameLabel = new System.Windows.Forms.Label();
            this.mEditorNameTextBox = new Studio.View.Controls.CCTextBoxWithPrompt();
            this.mCBShortcut = new System.Windows.Forms.CheckBox();
            this.tableLayoutPanel1 = new System.Windows.Forms.TableLayoutPanel();
            this.mLockStudioBox = new System.Windows.Forms.CheckBox();
            this.flowLayoutPanel1.SuspendLayout();
            this.tableLayoutPanel1.SuspendLayout();
            this.SuspendLayout();
            // 
            // flowLayoutPanel1
            // 
            this.flowLayoutPanel1.AutoSize = true;
            this.flowLayoutPanel1.BackColor = System.Drawing.SystemColors.Control;
            this.flowLayoutPanel1.Controls.Add(this.mButtonCancel);
            this.flowLayoutPanel1.Controls.Add(this.mButtonOk);
            this.flowLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Bottom;
            this.flowLayoutPanel1.FlowDirection = System.Windows.Forms.FlowDirection.RightToLeft;
            this.flowLayoutPanel1.Location = new System.Drawing.Point(0, 279);
            this.flowLayoutPanel1.Margin = new System.Windows.Forms.Padding(0);
            this.flowLayoutPanel1.Name = "flowLayoutPanel1";
            this.flowLayoutPanel1.Size = new System.Drawing.Size(438, 33);
            this.flowLayoutPanel1.TabIndex = 37;
            // 
            // mButtonCancel
            // 
            this.mButtonCancel.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Left | System.Windows.Forms.AnchorStyles.Right)));
            this.mButtonCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            this.mButtonCancel.Location = new System.Drawing.Point(358, 5);
            this.mButtonCancel.Margin = new System.Windows.Forms.Padding(3, 5, 5, 5);
            this.mButtonCancel.Name = "mButtonCancel";
            this.mButtonCancel.Size = new System.Drawing.Size(75, 23);
            this.mButtonCancel.TabIndex = 1;
            this.mButtonCancel.Text = "Cancel";
            this.mButtonCancel.UseVisualStyleBackColor = true;
            this.mButtonCancel.Click += new System.EventHandler(this.OnCancelClick);
            // 
            // mButtonOk
            // 
            this.mButtonOk.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Left | System.Windows.Forms.AnchorStyles.Right)));
            this.mButtonOk.Location = new System.Drawing.Point(277, 5);
            this.mButtonOk.Margin = new System.Windows.Forms.Padding(3, 5, 3, 5);
            this.mButtonOk.Name = "mButtonOk";
            this.mButtonOk.Size = new System.Drawing.Size(75, 23);
            this.mButtonOk.TabIndex = 0;
            this.mButtonOk.Text = "OK";
            this.mButtonOk.UseVisualStyleBackColor = true;
            this.mButtonOk.Click += new System.EventHandler(this.OnOkClick);
            // 
            // mLblInfo
            // 
            this.tableLayoutPanel1.SetColumnSpan(this.mLblInfo, 2);
            this.mLblInfo.Dock = System.Windows.Forms.DockStyle.Fill;
            this.mLblInfo.Font = new System.Drawing.Font("Tahoma", 8.25F);
            this.mLblInfo.ForeColor = System.Drawing.Color.Gray;
            this.mLblInfo.Location = new System.Drawing.Point(24, 23);
            this.mLblInfo.Name = "mLblInfo";
            this.mLblInfo.Size = new System.Drawing.Size(402, 20);
            this.mLblInfo.TabIndex = 30;
            this.mLblInfo.Text = "Please enter name end execution path for editor.";
            // 
            // mLblTitle
            // 
            this.mLblTitle.AutoSize = true;
            this.tableLayoutPanel1.SetColumnSpan(this.mLblTitle, 2);
            this.mLblTitle.Dock = System.Windows.Forms.DockStyle.Fill;
            this.mLblTitle.Font = new System.Drawing.Font("Tahoma", 9F, System.Drawing.FontStyle.Bold);
            this.mLblTitle.Location = new System.Drawing.Point(24, 9);
            this.mLblTitle.Name = "mLblTitle";
            this.mLblTitle.Size = new System.Drawing.Size(402, 14);
            this.mLblTitle.TabIndex = 29;
            this.mLblTitle.Text = "Editor...";
            // 
            // lblLine
            // 
            this.lblLine.BackColor = System.Drawing.SystemColors.Control;
            this.tableLayoutPanel1.SetColumnSpan(this.lblLine, 4);
            this.lblLine.Location = new System.Drawing.Point(3, 52);
            this.lblLine.Name = "lblLine";
            this.lblLine.Size = new System.Drawing.Size(432, 1);
            this.lblLine.TabIndex = 31;
            // 
            // mArgsLabel
            // 
            this.mArgsLabel.AutoSize = true;
            this.tableLayoutPanel1.SetColumnSpan(this.mArgsLabel, 2);
            this.mArgsLabel.Dock = System.Windows.Forms.DockStyle.Fill;
            this.mArgsLabel.Font = new System.Drawing.Font("Tahoma", 6.75F);
            this.mArgsLabel.Location = new System.Drawing.Point(24, 144);
            this.mArgsLabel.Name = "mArgsLabel";
            this.mArgsLabel.Size = new System.Drawing.Size(402, 11);
            this.mArgsLabel.TabIndex = 44;
            this.mArgsLabel.Text = "&Arguments";
            // 
            // mEditorArgsTextBox
            // 
            this.tableLayoutPanel1.SetColumnSpan(this.mEditorArgsTextBox, 2);
            this.mEditorArgsTextBox.Dock = System.Windows.Forms.DockStyle.Fill;
            this.mEditorArgsTextBox.Location = new System.Drawing.Point(24, 158);
            this.mEditorArgsTextBox.Name = "mEditorArgsTextBox";
            this.mEditorArgsTextBox.PromptText = "Type default editor parameters here";
            this.mEditorArgsTextBox.PromptTextColor = System.Drawing.Color.Silver;
            this.mEditorArgsTextBox.PromptTextFont = new System.Drawing.Font("Tahoma", 9F, System.Drawing.FontStyle.Italic);
            this.mEditorArgsTextBox.Size = new System.Drawing.Size(402, 21);
            this.mEditorArgsTextBox.TabIndex = 43;
            // 
            // mBrowseButton
            // 
            this.mBrowseButton.AutoSize = true;
            this.mBrowseButton.Dock = System.Windows.Forms.DockStyle.Fill;
            this.mBrowseButton.Location = new System.Drawing.Point(351, 114);
            this.mBrowseButton.Name = "mBrowseButton";
            this.mBrowseButton.Size = new System.Drawing.Size(75, 27);
            this.mBrowseButton.TabIndex = 42;
            this.mBrowseButton.Text = "Browse...";
            this.mBrowseButton.UseVisualStyleBackColor = true;
            this.mBrowseButton.Click += new System.EventHandler(this.OnBrowseClick);
            // 
            // mPathLabel
            // 
            this.mPathLabel.AutoSize = true;
            this.tableLayoutPanel1.SetColumnSpan(this.mPathLabel, 2);
            this.mPathLabel.Dock = System.Windows.Forms.DockStyle.Fill;
            this.mPathLabel.Font = new System.Drawing.Font("Tahoma", 6.75F);
            this.mPathLabel.Location = new System.Drawing.Point(24, 100);
            this.mPathLabel.Name = "mPathLabel";
            this.mPathLabel.Size = new System.Drawing.Size(402, 11);
            this.mPathLabel.TabIndex = 41;
            this.mPathLabel.Text = "&Path";
            // 
            // mEditorPathTextBox
            // 
            this.mEditorPathTextBox.Dock = System.Windows.Forms.DockStyle.Fill;
            this.mEditorPathTextBox.Location = new System.Drawing.Point(24, 114);
            this.mEditorPathTextBox.Name = "mEditorPathTextBox";
            this.mEditorPathTextBox.PromptText = "Type editor path here or press Browse button";
            this.mEditorPathTextBox.PromptTextColor = System.Drawing.Color.Silver;
            this.mEditorPathTextBox.PromptTextFont = new System.Drawing.Font("Tahoma", 9F, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, ((byte)(238)));
            this.mEditorPathTextBox.Size = new System.Drawing.Size(321, 21);
            this.mEditorPathTextBox.TabIndex = 40;
            this.mEditorPathTextBox.KeyPress += new System.Windows.Forms.KeyPressEventHandler(this.OnKeyPress);
            this.mEditorPathTextBox.TextChanged += new System.EventHandler(this.mEditorPathTextBox_TextChanged);
            // 
            // mNameLabel
            // 
            this.mNameLabel.AutoSize = true;
            this.tableLayoutPanel1.SetColumnSpan(this.mNameLabel, 2);
            this.mNameLabel.Dock = System.Windows.Forms.DockStyle.Fill;
            this.mNameLabel.Font = new System.Drawing.Font("Tahoma", 6.75F);
            this.mNameLabel.Location = new System.Drawing.Point(24, 62);
            this.mNameLabel.Name = "mNameLabel";
            this.mNameLabel.Size = new System.Drawing.Size(402, 11);
            this.mNameLabel.TabIndex = 39;
            this.mNameLabel.Text = "&Name";
            // 
            // mEditorNameTextBox
            // 
            this.tableLayoutPanel1.SetColumnSpan(this.mEditorNameTextBox, 2);
            this.mEditorNameTextBox.Dock = System.Windows.Forms.DockStyle.Fill;
            this.mEditorNameTextBox.Location = new System.Drawing.Point(24, 76);
            this.mEditorNameTextBox.Name = "mEditorNameTextBox";
            this.mEditorNameTextBox.PromptText = "Type editor name here";
            this.mEditorNameTextBox.PromptTextColor = System.Drawing.Color.Silver;
            this.mEditorNameTextBox.PromptTextFont = new System.Drawing.Font("Tahoma", 9F, System.Drawing.FontStyle.Italic);
            this.mEditorNameTextBox.Size = new System.Drawing.Size(402, 21);
            this.mEditorNameTextBox.TabIndex = 38;
            this.mEditorNameTextBox.KeyPress += new System.Windows.Forms.KeyPressEventHandler(this.OnKeyPress);
            this.mEditorNameTextBox.TextChanged += new System.EventHandler(this.mEditorNameTextBox_TextChanged);
            // 
            // mCBShortcut
            // 
            this.mCBShortcut.AutoSize = true;
            this.tableLayoutPanel1.SetColumnSpan(this.mCBShortcut, 2);
            this.mCBShortcut.Dock = System.Windows.Forms.DockStyle.Fill;
            this.mCBShortcut.Location = new System.Drawing.Point(24, 194);
            this.mCBShortcut.Name = "mCBShortcut";
            this.mCBShortcut.Size = new System.Drawing.Size(402, 17);
            this.mCBShortcut.TabIndex = 45;
            this.mCBShortcut.Text = "Add shortcut to the Tools menu";
            this.mCBShortcut.UseVisualStyleBackColor = true;
            // 
            // tableLayoutPanel1
            // 
            this.tableLayoutPanel1.ColumnCount = 4;
            this.tableLayoutPanel1.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 21F));
            this.tableLayoutPanel1.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100F));
            this.tableLayoutPanel1.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle());
            this.tableLayoutPanel1.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 9F));
            this.tableLayoutPanel1.Controls.Add(this.mCBShortcut, 1, 13);
            this.tableLayoutPanel1.Controls.Add(this.mLblTitle, 1, 1);
            this.tableLayoutPanel1.Controls.Add(this.mArgsLabel, 1, 10);
            this.tableLayoutPanel1.Controls.Add(this.mBrowseButton, 2, 9);
            this.tableLayoutPanel1.Controls.Add(this.mEditorArgsTextBox, 1, 11);
            this.tableLayoutPanel1.Controls.Add(this.mLblInfo, 1, 2);
            this.tableLayoutPanel1.Controls.Add(this.lblLine, 0, 4);
            this.tableLayoutPanel1.Controls.Add(this.mNameLabel, 1, 6);
            this.tableLayoutPanel1.Controls.Add(this.mEditorNameTextBox, 1, 7);
            this.tableLayoutPanel1.Controls.Add(this.mEditorPathTextBox, 1, 9);
            this.tableLayoutPanel1.Controls.Add(this.mPathLabel, 1, 8);
            this.tableLayoutPanel1.Controls.Add(this.mLockStudioBox, 1, 15);
            this.tableLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Fill;
            this.tableLayoutPanel1.Location = new System.Drawing.Point(0, 0);
            this.tableLayoutPanel1.Name = "tableLayoutPanel1";
            this.tableLayoutPanel1.RowCount = 17;
            this.tableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 9F));
            this.tableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.tableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.tableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 9F));
            this.tableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.tableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 9F));
            this.tableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.tableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.tableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.tableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.tableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.tableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.tableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 9F));
            this.tableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.tableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 9F));
            this.tableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.tableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100F));
            this.tableLayoutPanel1.Size = new System.Drawing.Size(438, 312);
            this.tableLayoutPanel1.TabIndex = 46;
            // 
            // mLockStudioBox
            // 
            this.mLockStudioBox.AutoSize = true;
            this.mLockStudioBox.Checked = true;
            this.mLockStudioBox.CheckState = System.Windows.Forms.CheckState.Checked;
            this.mLockStudioBox.Location = new System.Drawing.Point(24, 226);
            this.mLockStudioBox.Name = "mLockStudioBox";
            this.mLockStudioBox.Size = new System.Drawing.Size(140, 17);
            this.mLockStudioBox.TabIndex = 46;
            this.mLockStudioBox.Text = "Lock studio after launch";
            this.mLockStudioBox.UseVisualStyleBackColor = true;
            // 
            // DialogEditorsEdit
            // 
            this.AcceptButton = this.mButtonOk;
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.BackColor = System.Drawing.Color.White;
            this.CancelButton = this.mButtonCancel;
            this.ClientSize = new System.Drawing.Size(438, 312);
            this.Controls.Add(this.flowLayoutPanel1);
            this.Controls.Add(this.tableLayoutPanel1);
            this.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(238)));
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "DialogEditorsEdit";
            this.ShowIcon = false;
            this.ShowInTaskbar = false;
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
            this.Text = "File Editor Managment";
            this.Load += new System.EventHandler(this.OnLoad);
            this.flowLayoutPanel1.ResumeLayout(false);
            this.tableLayoutPanel1.ResumeLayout(false);
            this.tableLayoutPanel1.PerformLayout();
            this.ResumeLayout(false);
            this.PerformLayout();

        }

		#endregion

		private System.Windows.Forms.FlowLayoutPanel flowLayoutPanel1;
        private System.Windows.Forms.Button mButtonCancel;
        private System.Windows.Forms.Button mButtonOk;
        private System.Windows.Forms.Label mLblInfo;
        private System.Windows.Forms.Label mLblTitle;
        private System.Windows.Forms.Label lblLine;
        private System.Windows.Forms.Label mArgsLabel;
        private Studio.View.Controls.CCTextBoxWithPrompt mEditorArgsTextBox;
        private System.Windows.Forms.Button mBrowseButton;
        private System.Windows.Forms.Label mPathLabel;
        private Studio.View.Controls.CCTextBoxWithPrompt mEditorPathTextBox;
        private System.Windows.Forms.Label mNameLabel;
        private Studio.View.Controls.CCTextBoxWithPrompt mEditorNameTextBox;
        private System.Windows.Forms.CheckBox mCBShortcut;
        private System.Windows.Forms.TableLayoutPanel tableLayoutPanel1;
        private System.Windows.Forms.CheckBox mLockStudioBox;
	}
}
