using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace Studio.View.Panel.Options.Pages
{
    partial class IEC103OptionsPage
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
            this.lblLine = new System.Windows.Forms.Label();
            this.tableLayoutPanel1 = new System.Windows.Forms.TableLayoutPanel();
            this.mInfoLabel = new System.Windows.Forms.Label();
            this.pictureBox1 = new System.Windows.Forms.PictureBox();
            this.mCBDataModelLang = new System.Windows.Forms.ComboBox();
            this.mLblDataModelLang = new System.Windows.Forms.Label();
            this.mTelegramFilename = new System.Windows.Forms.TextBox();
            this.mDirectoryLbl = new System.Windows.Forms.Label();
            this.mLblDateFormatInEventLogs = new System.Windows.Forms.Label();
            this.mCBDateFormatInEventLogs = new System.Windows.Forms.ComboBox();
            this.mTelegramRecordingComboBox = new System.Windows.Forms.ComboBox();
            this.mTelegramGroupBox = new System.Windows.Forms.GroupBox();
            this.mExampleLabel = new System.Windows.Forms.Label();
            this.mAddPrefixCheckBox = new System.Windows.Forms.CheckBox();
            this.mDirSelectionButton = new System.Windows.Forms.Button();
            this.mTelegramDirectory = new System.Windows.Forms.TextBox();
            this.mAddSuffixCheckBox = new System.Windows.Forms.CheckBox();
            this.mFileNameLabel = new System.Windows.Forms.Label();
            this.mTelegramRecordingActive = new System.Windows.Forms.CheckBox();
            this.tableLayoutPanel1.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.pictureBox1)).BeginInit();
            this.mTelegramGroupBox.SuspendLayout();
            this.SuspendLayout();
            // 
            // lblLine
            // 
            this.lblLine.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.lblLine.BackColor = System.Drawing.SystemColors.Control;
            this.lblLine.Font = new System.Drawing.Font("Tahoma", 8.25F);
            this.lblLine.Location = new System.Drawing.Point(-3, 43);
            this.lblLine.Name = "lblLine";
            this.lblLine.Size = new System.Drawing.Size(434, 1);
            this.lblLine.TabIndex = 38;
            // 
            // tableLayoutPanel1
            // 
            this.tableLayoutPanel1.ColumnCount = 2;
            this.tableLayoutPanel1.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 46F));
            this.tableLayoutPanel1.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100F));
            this.tableLayoutPanel1.Controls.Add(this.mInfoLabel, 0, 0);
            this.tableLayoutPanel1.Controls.Add(this.pictureBox1, 0, 0);
            this.tableLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Top;
            this.tableLayoutPanel1.Location = new System.Drawing.Point(0, 0);
            this.tableLayoutPanel1.Name = "tableLayoutPanel1";
            this.tableLayoutPanel1.RowCount = 1;
            this.tableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100F));
            this.tableLayoutPanel1.Size = new System.Drawing.Size(430, 42);
            this.tableLayoutPanel1.TabIndex = 48;
            // 
            // mInfoLabel
            // 
            this.mInfoLabel.BackColor = System.Drawing.Color.Transparent;
            this.mInfoLabel.Dock = System.Windows.Forms.DockStyle.Fill;
            this.mInfoLabel.Font = new System.Drawing.Font("Tahoma", 8.25F);
            this.mInfoLabel.ForeColor = System.Drawing.Color.Gray;
            this.mInfoLabel.Location = new System.Drawing.Point(49, 0);
            this.mInfoLabel.Name = "mInfoLabel";
            this.mInfoLabel.Size = new System.Drawing.Size(378, 42);
            this.mInfoLabel.TabIndex = 11;
            this.mInfoLabel.Text = "Here, you can setup parameters for IEC870-5-103 protocol";
            this.mInfoLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // pictureBox1
            // 
            this.pictureBox1.Anchor = System.Windows.Forms.AnchorStyles.None;
            this.pictureBox1.Image = global::Studio.View.Panel.Options.Properties.Resources.IconInfo32;
            this.pictureBox1.Location = new System.Drawing.Point(7, 5);
            this.pictureBox1.Name = "pictureBox1";
            this.pictureBox1.Size = new System.Drawing.Size(32, 32);
            this.pictureBox1.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize;
            this.pictureBox1.TabIndex = 10;
            this.pictureBox1.TabStop = false;
            // 
            // mCBDataModelLang
            // 
            this.mCBDataModelLang.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.mCBDataModelLang.FormattingEnabled = true;
            this.mCBDataModelLang.Items.AddRange(new object[] {
            "Reference Language",
            "Regional Language"});
            this.mCBDataModelLang.Location = new System.Drawing.Point(52, 84);
            this.mCBDataModelLang.Name = "mCBDataModelLang";
            this.mCBDataModelLang.Size = new System.Drawing.Size(278, 21);
            this.mCBDataModelLang.TabIndex = 49;
            this.mCBDataModelLang.SelectedIndexChanged += new System.EventHandler(this.OnDataModelLanguageChange);
            // 
            // mLblDataModelLang
            // 
            this.mLblDataModelLang.AutoSize = true;
            this.mLblDataModelLang.Location = new System.Drawing.Point(49, 68);
            this.mLblDataModelLang.Name = "mLblDataModelLang";
            this.mLblDataModelLang.Size = new System.Drawing.Size(181, 13);
            this.mLblDataModelLang.TabIndex = 50;
            this.mLblDataModelLang.Text = "Default Language of the Data Model";
            // 
            // mTelegramFilename
            // 
            this.mTelegramFilename.Location = new System.Drawing.Point(9, 75);
            this.mTelegramFilename.Name = "mTelegramFilename";
            this.mTelegramFilename.Size = new System.Drawing.Size(257, 21);
            this.mTelegramFilename.TabIndex = 52;
            this.mTelegramFilename.TextChanged += new System.EventHandler(this.OnTxtTelegramRecordingInFile_TextChanged);
            this.mTelegramFilename.KeyPress += new System.Windows.Forms.KeyPressEventHandler(this.OnTxtTelegramRecordingInFile_KeyPress);
            // 
            // mDirectoryLbl
            // 
            this.mDirectoryLbl.AutoSize = true;
            this.mDirectoryLbl.Location = new System.Drawing.Point(10, 182);
            this.mDirectoryLbl.Name = "mDirectoryLbl";
            this.mDirectoryLbl.Size = new System.Drawing.Size(51, 13);
            this.mDirectoryLbl.TabIndex = 53;
            this.mDirectoryLbl.Text = "Directory";
            // 
            // mLblDateFormatInEventLogs
            // 
            this.mLblDateFormatInEventLogs.AutoSize = true;
            this.mLblDateFormatInEventLogs.Location = new System.Drawing.Point(52, 124);
            this.mLblDateFormatInEventLogs.Name = "mLblDateFormatInEventLogs";
            this.mLblDateFormatInEventLogs.Size = new System.Drawing.Size(129, 13);
            this.mLblDateFormatInEventLogs.TabIndex = 55;
            this.mLblDateFormatInEventLogs.Text = "Date format in event logs";
            // 
            // mCBDateFormatInEventLogs
            // 
            this.mCBDateFormatInEventLogs.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.mCBDateFormatInEventLogs.FormattingEnabled = true;
            this.mCBDateFormatInEventLogs.Items.AddRange(new object[] {
            "YYYY.MM.DD",
            "DD.MM.YYYY"});
            this.mCBDateFormatInEventLogs.Location = new System.Drawing.Point(52, 143);
            this.mCBDateFormatInEventLogs.Name = "mCBDateFormatInEventLogs";
            this.mCBDateFormatInEventLogs.Size = new System.Drawing.Size(278, 21);
            this.mCBDateFormatInEventLogs.TabIndex = 54;
            this.mCBDateFormatInEventLogs.SelectedIndexChanged += new System.EventHandler(this.mCBDateFormatInEventLogs_SelectedIndexChanged);
            // 
            // mTelegramRecordingComboBox
            // 
            this.mTelegramRecordingComboBox.DisplayMember = "1";
            this.mTelegramRecordingComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.mTelegramRecordingComboBox.FormattingEnabled = true;
            this.mTelegramRecordingComboBox.Location = new System.Drawing.Point(8, 27);
            this.mTelegramRecordingComboBox.Name = "mTelegramRecordingComboBox";
            this.mTelegramRecordingComboBox.Size = new System.Drawing.Size(257, 21);
            this.mTelegramRecordingComboBox.TabIndex = 57;
            this.mTelegramRecordingComboBox.ValueMember = "1";
            this.mTelegramRecordingComboBox.SelectedIndexChanged += new System.EventHandler(this.mTelegramRecordingComboBox_SelectedIndexChanged);
            // 
            // mTelegramGroupBox
            // 
            this.mTelegramGroupBox.AutoSize = true;
            this.mTelegramGroupBox.Controls.Add(this.mExampleLabel);
            this.mTelegramGroupBox.Controls.Add(this.mAddPrefixCheckBox);
            this.mTelegramGroupBox.Controls.Add(this.mDirSelectionButton);
            this.mTelegramGroupBox.Controls.Add(this.mTelegramDirectory);
            this.mTelegramGroupBox.Controls.Add(this.mAddSuffixCheckBox);
            this.mTelegramGroupBox.Controls.Add(this.mFileNameLabel);
            this.mTelegramGroupBox.Controls.Add(this.mTelegramRecordingComboBox);
            this.mTelegramGroupBox.Controls.Add(this.mTelegramFilename);
            this.mTelegramGroupBox.Controls.Add(this.mDirectoryLbl);
            this.mTelegramGroupBox.Location = new System.Drawing.Point(52, 177);
            this.mTelegramGroupBox.Name = "mTelegramGroupBox";
            this.mTelegramGroupBox.Size = new System.Drawing.Size(278, 241);
            this.mTelegramGroupBox.TabIndex = 60;
            this.mTelegramGroupBox.TabStop = false;
            // 
            // mExampleLabel
            // 
            this.mExampleLabel.AutoSize = true;
            this.mExampleLabel.Location = new System.Drawing.Point(10, 158);
            this.mExampleLabel.Name = "mExampleLabel";
            this.mExampleLabel.Size = new System.Drawing.Size(51, 13);
            this.mExampleLabel.TabIndex = 68;
            this.mExampleLabel.Text = "Example:";
            // 
            // mAddPrefixCheckBox
            // 
            this.mAddPrefixCheckBox.AutoSize = true;
            this.mAddPrefixCheckBox.Location = new System.Drawing.Point(11, 107);
            this.mAddPrefixCheckBox.Name = "mAddPrefixCheckBox";
            this.mAddPrefixCheckBox.Size = new System.Drawing.Size(131, 17);
            this.mAddPrefixCheckBox.TabIndex = 67;
            this.mAddPrefixCheckBox.Text = "Add connection prefix";
            this.mAddPrefixCheckBox.UseVisualStyleBackColor = true;
            this.mAddPrefixCheckBox.CheckedChanged += new System.EventHandler(this.addPrefixcheckBox_CheckedChanged);
            // 
            // mDirSelectionButton
            // 
            this.mDirSelectionButton.Location = new System.Drawing.Point(238, 197);
            this.mDirSelectionButton.Name = "mDirSelectionButton";
            this.mDirSelectionButton.Size = new System.Drawing.Size(28, 23);
            this.mDirSelectionButton.TabIndex = 66;
            this.mDirSelectionButton.Text = "...";
            this.mDirSelectionButton.UseVisualStyleBackColor = true;
            this.mDirSelectionButton.Click += new System.EventHandler(this.dirSelectionButton_Click);
            // 
            // mTelegramDirectory
            // 
            this.mTelegramDirectory.Location = new System.Drawing.Point(10, 198);
            this.mTelegramDirectory.Name = "mTelegramDirectory";
            this.mTelegramDirectory.Size = new System.Drawing.Size(222, 21);
            this.mTelegramDirectory.TabIndex = 65;
            this.mTelegramDirectory.TextChanged += new System.EventHandler(this.mTelegramDirectory_TextChanged);
            // 
            // mAddSuffixCheckBox
            // 
            this.mAddSuffixCheckBox.AutoSize = true;
            this.mAddSuffixCheckBox.Location = new System.Drawing.Point(12, 130);
            this.mAddSuffixCheckBox.Name = "mAddSuffixCheckBox";
            this.mAddSuffixCheckBox.Size = new System.Drawing.Size(127, 17);
            this.mAddSuffixCheckBox.TabIndex = 63;
            this.mAddSuffixCheckBox.Text = "Add timestamp suffix";
            this.mAddSuffixCheckBox.UseVisualStyleBackColor = true;
            this.mAddSuffixCheckBox.CheckedChanged += new System.EventHandler(this.addSuffixCheckBox_CheckedChanged);
            // 
            // mFileNameLabel
            // 
            this.mFileNameLabel.AutoSize = true;
            this.mFileNameLabel.Location = new System.Drawing.Point(9, 59);
            this.mFileNameLabel.Name = "mFileNameLabel";
            this.mFileNameLabel.Size = new System.Drawing.Size(49, 13);
            this.mFileNameLabel.TabIndex = 60;
            this.mFileNameLabel.Text = "Filename";
            // 
            // mTelegramRecordingActive
            // 
            this.mTelegramRecordingActive.AutoSize = true;
            this.mTelegramRecordingActive.Location = new System.Drawing.Point(56, 174);
            this.mTelegramRecordingActive.Name = "mTelegramRecordingActive";
            this.mTelegramRecordingActive.Size = new System.Drawing.Size(118, 17);
            this.mTelegramRecordingActive.TabIndex = 61;
            this.mTelegramRecordingActive.Text = "Telegram recording";
            this.mTelegramRecordingActive.UseVisualStyleBackColor = true;
            this.mTelegramRecordingActive.CheckedChanged += new System.EventHandler(this.mtelegramRecordingActive_CheckedChanged);
            // 
            // IEC103OptionsPage
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.AutoScrollMinSize = new System.Drawing.Size(338, 156);
            this.BackColor = System.Drawing.Color.White;
            this.Controls.Add(this.mTelegramRecordingActive);
            this.Controls.Add(this.mTelegramGroupBox);
            this.Controls.Add(this.mLblDataModelLang);
            this.Controls.Add(this.mCBDataModelLang);
            this.Controls.Add(this.tableLayoutPanel1);
            this.Controls.Add(this.lblLine);
            this.Controls.Add(this.mLblDateFormatInEventLogs);
            this.Controls.Add(this.mCBDateFormatInEventLogs);
            this.MinimumSize = new System.Drawing.Size(150, 130);
            this.Name = "IEC103OptionsPage";
            this.Size = new System.Drawing.Size(430, 436);
            this.Load += new System.EventHandler(this.IEC103OptionsPage_Load);
            this.tableLayoutPanel1.ResumeLayout(false);
            this.tableLayoutPanel1.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.pictureBox1)).EndInit();
            this.mTelegramGroupBox.ResumeLayout(false);
            this.mTelegramGroupBox.PerformLayout();
            this.ResumeLayout(false);
            this.PerformLayout();

        }

        #endregion

        private Label lblLine;
        private System.Windows.Forms.TableLayoutPanel tableLayoutPanel1;
        private System.Windows.Forms.Label mInfoLabel;
        private System.Windows.Forms.PictureBox pictureBox1;
        private System.Windows.Forms.ComboBox mCBDataModelLang;
        private System.Windows.Forms.Label mLblDataModelLang;
        private System.Windows.Forms.TextBox mTelegramFilename;
        private System.Windows.Forms.Label mDirectoryLbl;
        private System.Windows.Forms.Label mLblDateFormatInEventLogs;
        private System.Windows.Forms.ComboBox mCBDateFormatInEventLogs;
        private ComboBox mTelegramRecordingComboBox;
        private GroupBox mTelegramGroupBox;
        private Label mFileNameLabel;
        private CheckBox mTelegramRecordingActive;
        private Label mExampleLabel;
        private CheckBox mAddPrefixCheckBox;
        private Button mDirSelectionButton;
        private TextBox mTelegramDirectory;
        private CheckBox mAddSuffixCheckBox;
    }
}
