#pragma warning disable 1591

namespace Studio.View.Panel.Options.Dialogs
{
    partial class DialogFileTypeEdit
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
            this.mEditorsLabel = new System.Windows.Forms.Label();
            this.mExtensionLabel = new System.Windows.Forms.Label();
            this.mExtensionTextBox = new Studio.View.Controls.CCTextBoxWithPrompt();
            this.mNameLabel = new System.Windows.Forms.Label();
            this.mTypeNameTextBox = new Studio.View.Controls.CCTextBoxWithPrompt();
            this.flowLayoutPanel1 = new System.Windows.Forms.FlowLayoutPanel();
            this.mButtonCancel = new System.Windows.Forms.Button();
            this.mButtonOk = new System.Windows.Forms.Button();
            this.mLblInfo = new System.Windows.Forms.Label();
            this.mLblTitle = new System.Windows.Forms.Label();
            this.lblLine = new System.Windows.Forms.Label();
            this.mProtocolCB = new System.Windows.Forms.ComboBox();
            this.mLblProtocol = new System.Windows.Forms.Label();
            this.mEditorsCheckedListBox = new System.Windows.Forms.CheckedListBox();
            this.mRelTypesCheckedListBox = new System.Windows.Forms.CheckedListBox();
            this.mRelTypesLabel = new System.Windows.Forms.Label();
            this.mLblArguments = new System.Windows.Forms.Label();
            this.mTxtBoxArguments = new Studio.View.Controls.CCTextBoxWithPrompt();
            this.mCBRequire = new System.Windows.Forms.CheckBox();
            this.flowLayoutPanel2 = new System.Windows.Forms.FlowLayoutPanel();
            this.mCBDefault = new System.Windows.Forms.CheckBox();
            this.flowLayoutPanel1.SuspendLayout();
            this.flowLayoutPanel2.SuspendLayout();
            this.SuspendLayout();
            // 
            // mEditorsLabel
            // 
            this.mEditorsLabel.AutoSize = true;
            this.mEditorsLabel.Font = new System.Drawing.Font("Tahoma", 6.75F);
            this.mEditorsLabel.Location = new System.Drawing.Point(50, 304);
            this.mEditorsLabel.Name = "mEditorsLabel";
            this.mEditorsLabel.Size = new System.Drawing.Size(33, 11);
            this.mEditorsLabel.TabIndex = 56;
            this.mEditorsLabel.Text = "Editors";
            // 
            // mExtensionLabel
            // 
            this.mExtensionLabel.AutoSize = true;
            this.mExtensionLabel.Font = new System.Drawing.Font("Tahoma", 6.75F);
            this.mExtensionLabel.Location = new System.Drawing.Point(220, 103);
            this.mExtensionLabel.Name = "mExtensionLabel";
            this.mExtensionLabel.Size = new System.Drawing.Size(44, 11);
            this.mExtensionLabel.TabIndex = 53;
            this.mExtensionLabel.Text = "Extension";
            // 
            // mExtensionTextBox
            // 
            this.mExtensionTextBox.Location = new System.Drawing.Point(223, 118);
            this.mExtensionTextBox.Name = "mExtensionTextBox";
            this.mExtensionTextBox.PromptText = "File extension";
            this.mExtensionTextBox.PromptTextColor = System.Drawing.Color.Silver;
            this.mExtensionTextBox.PromptTextFont = new System.Drawing.Font("Tahoma", 9F, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, ((byte)(238)));
            this.mExtensionTextBox.Size = new System.Drawing.Size(185, 21);
            this.mExtensionTextBox.TabIndex = 52;
            this.mExtensionTextBox.KeyPress += new System.Windows.Forms.KeyPressEventHandler(this.mExtensionTextBox_KeyPressed);
            this.mExtensionTextBox.Pasting += new System.ComponentModel.CancelEventHandler(this.mExtensionTextBox_Pasting);
            this.mExtensionTextBox.TextChanged += new System.EventHandler(this.mExtensionTextBox_TextChanged);
            // 
            // mNameLabel
            // 
            this.mNameLabel.AutoSize = true;
            this.mNameLabel.Font = new System.Drawing.Font("Tahoma", 6.75F);
            this.mNameLabel.Location = new System.Drawing.Point(50, 60);
            this.mNameLabel.Name = "mNameLabel";
            this.mNameLabel.Size = new System.Drawing.Size(30, 11);
            this.mNameLabel.TabIndex = 51;
            this.mNameLabel.Text = "Name";
            // 
            // mTypeNameTextBox
            // 
            this.mTypeNameTextBox.Location = new System.Drawing.Point(53, 76);
            this.mTypeNameTextBox.Name = "mTypeNameTextBox";
            this.mTypeNameTextBox.PromptText = "Type file type  name here";
            this.mTypeNameTextBox.PromptTextColor = System.Drawing.Color.Silver;
            this.mTypeNameTextBox.PromptTextFont = new System.Drawing.Font("Tahoma", 9F, System.Drawing.FontStyle.Italic);
            this.mTypeNameTextBox.Size = new System.Drawing.Size(355, 21);
            this.mTypeNameTextBox.TabIndex = 50;
            this.mTypeNameTextBox.TextChanged += new System.EventHandler(this.mTypeNameTextBox_TextChanged);
            // 
            // flowLayoutPanel1
            // 
            this.flowLayoutPanel1.AutoSize = true;
            this.flowLayoutPanel1.BackColor = System.Drawing.SystemColors.Control;
            this.flowLayoutPanel1.Controls.Add(this.mButtonCancel);
            this.flowLayoutPanel1.Controls.Add(this.mButtonOk);
            this.flowLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Bottom;
            this.flowLayoutPanel1.FlowDirection = System.Windows.Forms.FlowDirection.RightToLeft;
            this.flowLayoutPanel1.Location = new System.Drawing.Point(0, 459);
            this.flowLayoutPanel1.Margin = new System.Windows.Forms.Padding(0);
            this.flowLayoutPanel1.Name = "flowLayoutPanel1";
            this.flowLayoutPanel1.Size = new System.Drawing.Size(448, 33);
            this.flowLayoutPanel1.TabIndex = 49;
            // 
            // mButtonCancel
            // 
            this.mButtonCancel.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Left | System.Windows.Forms.AnchorStyles.Right)));
            this.mButtonCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            this.mButtonCancel.Location = new System.Drawing.Point(368, 5);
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
            this.mButtonOk.Location = new System.Drawing.Point(287, 5);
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
            this.mLblInfo.AutoSize = true;
            this.mLblInfo.Font = new System.Drawing.Font("Tahoma", 8.25F);
            this.mLblInfo.ForeColor = System.Drawing.Color.Gray;
            this.mLblInfo.Location = new System.Drawing.Point(50, 28);
            this.mLblInfo.Name = "mLblInfo";
            this.mLblInfo.Size = new System.Drawing.Size(166, 13);
            this.mLblInfo.TabIndex = 46;
            this.mLblInfo.Text = "Please enter file type information";
            // 
            // mLblTitle
            // 
            this.mLblTitle.AutoSize = true;
            this.mLblTitle.Font = new System.Drawing.Font("Tahoma", 12F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(238)));
            this.mLblTitle.Location = new System.Drawing.Point(48, 9);
            this.mLblTitle.Name = "mLblTitle";
            this.mLblTitle.Size = new System.Drawing.Size(88, 19);
            this.mLblTitle.TabIndex = 45;
            this.mLblTitle.Text = "File type ...";
            // 
            // lblLine
            // 
            this.lblLine.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.lblLine.BackColor = System.Drawing.SystemColors.Control;
            this.lblLine.Location = new System.Drawing.Point(0, 51);
            this.lblLine.Name = "lblLine";
            this.lblLine.Size = new System.Drawing.Size(448, 1);
            this.lblLine.TabIndex = 47;
            // 
            // mProtocolCB
            // 
            this.mProtocolCB.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.mProtocolCB.FormattingEnabled = true;
            this.mProtocolCB.Location = new System.Drawing.Point(53, 118);
            this.mProtocolCB.Name = "mProtocolCB";
            this.mProtocolCB.Size = new System.Drawing.Size(164, 21);
            this.mProtocolCB.TabIndex = 58;
            this.mProtocolCB.SelectedIndexChanged += new System.EventHandler(this.OnProtocolSelectedIndexChanged);
            // 
            // mLblProtocol
            // 
            this.mLblProtocol.AutoSize = true;
            this.mLblProtocol.Font = new System.Drawing.Font("Tahoma", 6.75F);
            this.mLblProtocol.Location = new System.Drawing.Point(50, 102);
            this.mLblProtocol.Name = "mLblProtocol";
            this.mLblProtocol.Size = new System.Drawing.Size(38, 11);
            this.mLblProtocol.TabIndex = 57;
            this.mLblProtocol.Text = "Protocol";
            // 
            // mEditorsCheckedListBox
            // 
            this.mEditorsCheckedListBox.FormattingEnabled = true;
            this.mEditorsCheckedListBox.HorizontalScrollbar = true;
            this.mEditorsCheckedListBox.Location = new System.Drawing.Point(53, 320);
            this.mEditorsCheckedListBox.Name = "mEditorsCheckedListBox";
            this.mEditorsCheckedListBox.Size = new System.Drawing.Size(355, 52);
            this.mEditorsCheckedListBox.TabIndex = 59;
            this.mEditorsCheckedListBox.SelectedIndexChanged += new System.EventHandler(this.OnEditorSelect);
            this.mEditorsCheckedListBox.ItemCheck += new System.Windows.Forms.ItemCheckEventHandler(this.OnEditorsItemCheck);
            this.mEditorsCheckedListBox.DoubleClick += new System.EventHandler(this.mEditorsCheckedListBox_DoubleClick);
            // 
            // mRelTypesCheckedListBox
            // 
            this.mRelTypesCheckedListBox.FormattingEnabled = true;
            this.mRelTypesCheckedListBox.HorizontalScrollbar = true;
            this.mRelTypesCheckedListBox.Location = new System.Drawing.Point(53, 177);
            this.mRelTypesCheckedListBox.Name = "mRelTypesCheckedListBox";
            this.mRelTypesCheckedListBox.Size = new System.Drawing.Size(355, 52);
            this.mRelTypesCheckedListBox.TabIndex = 61;
            this.mRelTypesCheckedListBox.SelectedIndexChanged += new System.EventHandler(this.OnFileTypeSelect);
            this.mRelTypesCheckedListBox.ItemCheck += new System.Windows.Forms.ItemCheckEventHandler(this.OnRelTypesItemCheck);
            this.mRelTypesCheckedListBox.DoubleClick += new System.EventHandler(this.mRelTypesCheckedListBox_DoubleClick);
            // 
            // mRelTypesLabel
            // 
            this.mRelTypesLabel.AutoSize = true;
            this.mRelTypesLabel.Font = new System.Drawing.Font("Tahoma", 6.75F);
            this.mRelTypesLabel.Location = new System.Drawing.Point(50, 161);
            this.mRelTypesLabel.Name = "mRelTypesLabel";
            this.mRelTypesLabel.Size = new System.Drawing.Size(62, 11);
            this.mRelTypesLabel.TabIndex = 60;
            this.mRelTypesLabel.Text = "Related types";
            // 
            // mLblArguments
            // 
            this.mLblArguments.AutoSize = true;
            this.mLblArguments.Font = new System.Drawing.Font("Tahoma", 6.75F);
            this.mLblArguments.Location = new System.Drawing.Point(50, 405);
            this.mLblArguments.Name = "mLblArguments";
            this.mLblArguments.Size = new System.Drawing.Size(50, 11);
            this.mLblArguments.TabIndex = 63;
            this.mLblArguments.Text = "Arguments";
            // 
            // mTxtBoxArguments
            // 
            this.mTxtBoxArguments.Location = new System.Drawing.Point(53, 421);
            this.mTxtBoxArguments.Name = "mTxtBoxArguments";
            this.mTxtBoxArguments.PromptText = "Type editor parameters here";
            this.mTxtBoxArguments.PromptTextColor = System.Drawing.Color.Silver;
            this.mTxtBoxArguments.PromptTextFont = new System.Drawing.Font("Tahoma", 9F, System.Drawing.FontStyle.Italic);
            this.mTxtBoxArguments.Size = new System.Drawing.Size(355, 21);
            this.mTxtBoxArguments.TabIndex = 62;
            this.mTxtBoxArguments.TextChanged += new System.EventHandler(this.OnEditorArgumentsChanged);
            // 
            // mCBRequire
            // 
            this.mCBRequire.AutoSize = true;
            this.mCBRequire.Location = new System.Drawing.Point(3, 3);
            this.mCBRequire.Name = "mCBRequire";
            this.mCBRequire.Size = new System.Drawing.Size(131, 17);
            this.mCBRequire.TabIndex = 64;
            this.mCBRequire.Text = "Required related type";
            this.mCBRequire.UseVisualStyleBackColor = true;
            this.mCBRequire.CheckedChanged += new System.EventHandler(this.OnRequiredCheckStateChanged);
            // 
            // flowLayoutPanel2
            // 
            this.flowLayoutPanel2.Controls.Add(this.mCBRequire);
            this.flowLayoutPanel2.Controls.Add(this.mCBDefault);
            this.flowLayoutPanel2.Location = new System.Drawing.Point(53, 259);
            this.flowLayoutPanel2.Name = "flowLayoutPanel2";
            this.flowLayoutPanel2.Size = new System.Drawing.Size(355, 39);
            this.flowLayoutPanel2.TabIndex = 65;
            // 
            // mCBDefault
            // 
            this.mCBDefault.AutoSize = true;
            this.mCBDefault.Location = new System.Drawing.Point(140, 3);
            this.mCBDefault.Name = "mCBDefault";
            this.mCBDefault.Size = new System.Drawing.Size(101, 17);
            this.mCBDefault.TabIndex = 65;
            this.mCBDefault.Text = "Start as default";
            this.mCBDefault.UseVisualStyleBackColor = true;
            this.mCBDefault.CheckedChanged += new System.EventHandler(this.OnRequiredCheckStateChanged);
            // 
            // DialogFileTypeEdit
            // 
            this.AcceptButton = this.mButtonOk;
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.BackColor = System.Drawing.Color.White;
            this.CancelButton = this.mButtonCancel;
            this.ClientSize = new System.Drawing.Size(448, 492);
            this.Controls.Add(this.flowLayoutPanel2);
            this.Controls.Add(this.mLblArguments);
            this.Controls.Add(this.mTxtBoxArguments);
            this.Controls.Add(this.mRelTypesCheckedListBox);
            this.Controls.Add(this.mRelTypesLabel);
            this.Controls.Add(this.mEditorsCheckedListBox);
            this.Controls.Add(this.mProtocolCB);
            this.Controls.Add(this.mLblProtocol);
            this.Controls.Add(this.mEditorsLabel);
            this.Controls.Add(this.mExtensionLabel);
            this.Controls.Add(this.mExtensionTextBox);
            this.Controls.Add(this.mNameLabel);
            this.Controls.Add(this.mTypeNameTextBox);
            this.Controls.Add(this.flowLayoutPanel1);
            this.Controls.Add(this.mLblInfo);
            this.Controls.Add(this.mLblTitle);
            this.Controls.Add(this.lblLine);
            this.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(238)));
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "DialogFileTypeEdit";
            this.ShowIcon = false;
            this.ShowInTaskbar = false;
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
            this.Text = "File Type Managment";
            this.Load += new System.EventHandler(this.OnLoad);
            this.flowLayoutPanel1.ResumeLayout(false);
            this.flowLayoutPanel2.ResumeLayout(false);
            this.flowLayoutPanel2.PerformLayout();
            this.ResumeLayout(false);
            this.PerformLayout();

        }

        #endregion

        private System.Windows.Forms.Label mEditorsLabel;
        private System.Windows.Forms.Label mExtensionLabel;
        private Studio.View.Controls.CCTextBoxWithPrompt mExtensionTextBox;
        private System.Windows.Forms.Label mNameLabel;
        private Studio.View.Controls.CCTextBoxWithPrompt mTypeNameTextBox;
        private System.Windows.Forms.FlowLayoutPanel flowLayoutPanel1;
        private System.Windows.Forms.Button mButtonCancel;
        private System.Windows.Forms.Button mButtonOk;
        private System.Windows.Forms.Label mLblInfo;
        private System.Windows.Forms.Label mLblTitle;
        private System.Windows.Forms.Label lblLine;
        private System.Windows.Forms.ComboBox mProtocolCB;
        private System.Windows.Forms.Label mLblProtocol;
        private System.Windows.Forms.CheckedListBox mEditorsCheckedListBox;
        private System.Windows.Forms.CheckedListBox mRelTypesCheckedListBox;
        private System.Windows.Forms.Label mRelTypesLabel;
        private System.Windows.Forms.Label mLblArguments;
        private Studio.View.Controls.CCTextBoxWithPrompt mTxtBoxArguments;
        private System.Windows.Forms.CheckBox mCBRequire;
        private System.Windows.Forms.FlowLayoutPanel flowLayoutPanel2;
        private System.Windows.Forms.CheckBox mCBDefault;
    }
}

#pragma warning restore 1591
