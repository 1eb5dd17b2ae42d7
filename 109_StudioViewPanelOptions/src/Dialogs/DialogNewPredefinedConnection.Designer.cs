using System;
using System.Drawing;
using System.Windows.Forms;

using Melrovex;
using Melrovex.Globalization;
using Studio.Data.Facade;
using Studio.View.Controls;
using Studio.View.Library.Classes;
using Studio.Data.Model;

namespace Studio.View.Panel.Options.Dialogs
{
    public class DialogNewPredefinedConnection : Form
    {
        #region dialog components

        #region dialog fields
        private string mConnName;
        private string mErrorConnName;
        #endregion
        
        #region dialog controls

        private System.ComponentModel.IContainer components;
        private TableLayoutPanel mTableLayoutPanel;
        private Label mInfoLabel;
        private PictureBox mPictureBox;
        private Label label1;
        private FlowLayoutPanel mFlowLayoutPanel;
        private Button mOkBtn;
        private Button mCancelBtn;
        private Label mSelectLabel;
        private CCTextBoxWithPrompt mTextName;
        private ErrorProvider mErrorProvider;
        private Label mLblProtocol;
        private ComboBox mCBProtocol;
        private int[] mProtocols = { (int)ProtocolTypeEnum.IEC103DotNet, (int)ProtocolTypeEnum.CEI103, (int)ProtocolTypeEnum.IEC101main};
        #endregion

        #endregion

        public DialogNewPredefinedConnection(IDataFacade dataFacade, string title, string info, string connName)
        {
            //  initialize dialog interface 
            InitializeComponent();

            mTextName.PromptText = LanguageResources.GetString("Enter&Name");
            mInfoLabel.Text = LanguageResources.GetString("HereYouCanEnterNameForNewPredefinedConnection");
            this.Text = LanguageResources.GetString("AddPredefinedConnectio");

            mLblProtocol.Text = LanguageResources.GetString("Protocol");
            mSelectLabel.Text = LanguageResources.GetString("Name");
            mCancelBtn.Text = LanguageResources.GetString("Cancel");
            mOkBtn.Text = LanguageResources.GetString("OK");

            foreach (int p in mProtocols)
            {
                string protocolName = "Unknown";
                if (dataFacade != null && dataFacade.IsDriverSupported((ProtocolTypeEnum)p))
                {
                    protocolName = dataFacade.Drivers.GetManager(p).GetProtocolName();
                }
                else
                {
                    if(Enum.IsDefined(typeof(ProtocolTypeEnum), p))
                    {
                        protocolName = Enum.GetName(typeof(ProtocolTypeEnum), p);
                    }
                }          
                
                mCBProtocol.Items.Add(protocolName);
            }

            if (mCBProtocol.Items.Count > 0)
            {
                mCBProtocol.SelectedIndex = 0;
            }

            //	initialize members
            mErrorConnName = string.Empty;
            mConnName = string.Empty;
            if (!string.IsNullOrEmpty(connName))
            {
                mConnName = connName;
                mErrorConnName = connName;
            }

            //	set dialog interface
            if (!string.IsNullOrEmpty(title))
            {
                this.Text = title;
            }

            if (!string.IsNullOrEmpty(info))
            {
                mInfoLabel.Text = info;
            }
        }

        public int Protocol
        {
            get
            {
                int result = (int)ProtocolTypeEnum.IEC103DotNet;
                if (mCBProtocol.SelectedIndex >= 0 && mCBProtocol.SelectedIndex < mProtocols.GetLength(0))
                {
                    result = mProtocols[mCBProtocol.SelectedIndex];
                }
                return result;
            }
        }

        #region private interface

        private bool CheckName()
        {
            string reason = TextTools.CheckElementName(mConnName);
            if (!string.IsNullOrEmpty(mErrorConnName) && mErrorConnName.Equals(mConnName))
            {
                reason = LanguageResources.GetString("PredefinrdConnectioWithEnteredNameAlreadyExists");
            }
            mErrorProvider.SetError(mTextName, reason);

            return string.IsNullOrEmpty(reason);
        }

        #endregion

        #region public interface

        public string ConnectionName
        {
            get { return mConnName; }
        }

        #endregion


        #region event handlers

        private void OnLoad(object sender, EventArgs e)
        {
            CheckName();
        }

        private void OnOkClick(object sender, EventArgs e)
        {
            mConnName = mTextName.Text.Trim();
            if (CheckName())
            {
                mErrorConnName = mConnName;
                this.DialogResult = DialogResult.OK;
            }
        }

        private void OnTextChanged(object sender, EventArgs e)
        {
            mConnName = mTextName.Text.TrimStart();
            CheckName();
        }
        #endregion


        #region common dialog things

        #region dispose

        /// <summary>
        /// Clean up any resources being used.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #endregion

        #region dialog interface

        #region component indentation
        /// <summary>
        /// Required method for Designer support - do not modify
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            this.mTableLayoutPanel = new System.Windows.Forms.TableLayoutPanel();
            this.mInfoLabel = new System.Windows.Forms.Label();
            this.mPictureBox = new System.Windows.Forms.PictureBox();
            this.label1 = new System.Windows.Forms.Label();
            this.mFlowLayoutPanel = new System.Windows.Forms.FlowLayoutPanel();
            this.mCancelBtn = new System.Windows.Forms.Button();
            this.mOkBtn = new System.Windows.Forms.Button();
            this.mSelectLabel = new System.Windows.Forms.Label();
            this.mTextName = new Studio.View.Controls.CCTextBoxWithPrompt();
            this.mErrorProvider = new System.Windows.Forms.ErrorProvider(this.components);
            this.mCBProtocol = new System.Windows.Forms.ComboBox();
            this.mLblProtocol = new System.Windows.Forms.Label();
            this.mTableLayoutPanel.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.mPictureBox)).BeginInit();
            this.mFlowLayoutPanel.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.mErrorProvider)).BeginInit();
            this.SuspendLayout();
            // 
            // mTableLayoutPanel
            // 
            this.mTableLayoutPanel.ColumnCount = 2;
            this.mTableLayoutPanel.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle());
            this.mTableLayoutPanel.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100F));
            this.mTableLayoutPanel.Controls.Add(this.mInfoLabel, 1, 0);
            this.mTableLayoutPanel.Controls.Add(this.mPictureBox, 0, 0);
            this.mTableLayoutPanel.Dock = System.Windows.Forms.DockStyle.Top;
            this.mTableLayoutPanel.Location = new System.Drawing.Point(0, 0);
            this.mTableLayoutPanel.Name = "mTableLayoutPanel";
            this.mTableLayoutPanel.RowCount = 1;
            this.mTableLayoutPanel.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100F));
            this.mTableLayoutPanel.Size = new System.Drawing.Size(361, 58);
            this.mTableLayoutPanel.TabIndex = 6;
            // 
            // mInfoLabel
            // 
            this.mInfoLabel.AutoSize = true;
            this.mInfoLabel.BackColor = System.Drawing.Color.Transparent;
            this.mInfoLabel.Dock = System.Windows.Forms.DockStyle.Fill;
            this.mInfoLabel.ForeColor = System.Drawing.Color.Gray;
            this.mInfoLabel.Location = new System.Drawing.Point(41, 0);
            this.mInfoLabel.Name = "mInfoLabel";
            this.mInfoLabel.Size = new System.Drawing.Size(317, 58);
            this.mInfoLabel.TabIndex = 9;
            this.mInfoLabel.Text = "Here, you can edit Name for new predefined connection";
            this.mInfoLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // mPictureBox
            // 
            this.mPictureBox.Anchor = System.Windows.Forms.AnchorStyles.None;
            this.mPictureBox.Image = global::Studio.View.Panel.Options.Properties.Resources.IconInfo32;
            this.mPictureBox.Location = new System.Drawing.Point(3, 13);
            this.mPictureBox.Name = "mPictureBox";
            this.mPictureBox.Size = new System.Drawing.Size(32, 32);
            this.mPictureBox.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize;
            this.mPictureBox.TabIndex = 10;
            this.mPictureBox.TabStop = false;
            // 
            // label1
            // 
            this.label1.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left)
                        | System.Windows.Forms.AnchorStyles.Right)));
            this.label1.BackColor = System.Drawing.SystemColors.Control;
            this.label1.ForeColor = System.Drawing.SystemColors.Control;
            this.label1.Location = new System.Drawing.Point(-3, 57);
            this.label1.Name = "label1";
            this.label1.Size = new System.Drawing.Size(366, 1);
            this.label1.TabIndex = 7;
            // 
            // mFlowLayoutPanel
            // 
            this.mFlowLayoutPanel.AutoSize = true;
            this.mFlowLayoutPanel.BackColor = System.Drawing.SystemColors.Control;
            this.mFlowLayoutPanel.Controls.Add(this.mCancelBtn);
            this.mFlowLayoutPanel.Controls.Add(this.mOkBtn);
            this.mFlowLayoutPanel.Dock = System.Windows.Forms.DockStyle.Bottom;
            this.mFlowLayoutPanel.FlowDirection = System.Windows.Forms.FlowDirection.RightToLeft;
            this.mFlowLayoutPanel.Location = new System.Drawing.Point(0, 204);
            this.mFlowLayoutPanel.Name = "mFlowLayoutPanel";
            this.mFlowLayoutPanel.Size = new System.Drawing.Size(361, 33);
            this.mFlowLayoutPanel.TabIndex = 9;
            // 
            // mCancelBtn
            // 
            this.mCancelBtn.AutoSize = true;
            this.mCancelBtn.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            this.mCancelBtn.Location = new System.Drawing.Point(283, 3);
            this.mCancelBtn.Name = "mCancelBtn";
            this.mCancelBtn.Size = new System.Drawing.Size(75, 27);
            this.mCancelBtn.TabIndex = 1;
            this.mCancelBtn.Text = "Cancel";
            this.mCancelBtn.UseVisualStyleBackColor = true;
            // 
            // mOkBtn
            // 
            this.mOkBtn.AutoSize = true;
            this.mOkBtn.Location = new System.Drawing.Point(202, 3);
            this.mOkBtn.Name = "mOkBtn";
            this.mOkBtn.Size = new System.Drawing.Size(75, 27);
            this.mOkBtn.TabIndex = 1;
            this.mOkBtn.Text = "OK";
            this.mOkBtn.UseVisualStyleBackColor = true;
            this.mOkBtn.Click += new System.EventHandler(this.OnOkClick);
            // 
            // mSelectLabel
            // 
            this.mSelectLabel.AutoSize = true;
            this.mSelectLabel.Location = new System.Drawing.Point(47, 68);
            this.mSelectLabel.Name = "mSelectLabel";
            this.mSelectLabel.Size = new System.Drawing.Size(34, 13);
            this.mSelectLabel.TabIndex = 10;
            this.mSelectLabel.Text = "&Name";
            // 
            // mTextName
            // 
            this.mTextName.Location = new System.Drawing.Point(50, 88);
            this.mTextName.MaxLength = 150;
            this.mTextName.Name = "mTextName";
            this.mTextName.PromptText = "Enter name";
            this.mTextName.PromptTextColor = System.Drawing.SystemColors.Control;
            this.mTextName.PromptTextFont = new System.Drawing.Font("Tahoma", 8.25F);
            this.mTextName.Size = new System.Drawing.Size(275, 21);
            this.mTextName.TabIndex = 1;
            this.mTextName.TextChanged += new System.EventHandler(this.OnTextChanged);
            // 
            // mErrorProvider
            // 
            this.mErrorProvider.ContainerControl = this;
            // 
            // mCBProtocol
            // 
            this.mCBProtocol.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.mCBProtocol.FormattingEnabled = true;
            this.mCBProtocol.Location = new System.Drawing.Point(50, 138);
            this.mCBProtocol.Name = "mCBProtocol";
            this.mCBProtocol.Size = new System.Drawing.Size(275, 21);
            this.mCBProtocol.TabIndex = 11;
            // 
            // mLblProtocol
            // 
            this.mLblProtocol.AutoSize = true;
            this.mLblProtocol.Location = new System.Drawing.Point(47, 118);
            this.mLblProtocol.Name = "mLblProtocol";
            this.mLblProtocol.Size = new System.Drawing.Size(46, 13);
            this.mLblProtocol.TabIndex = 12;
            this.mLblProtocol.Text = "&Protocol";
            // 
            // DialogNewPredefinedConnection
            // 
            this.AcceptButton = this.mOkBtn;
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.BackColor = System.Drawing.Color.White;
            this.CancelButton = this.mCancelBtn;
            this.ClientSize = new System.Drawing.Size(361, 237);
            this.Controls.Add(this.mLblProtocol);
            this.Controls.Add(this.mCBProtocol);
            this.Controls.Add(this.mTextName);
            this.Controls.Add(this.mSelectLabel);
            this.Controls.Add(this.mFlowLayoutPanel);
            this.Controls.Add(this.label1);
            this.Controls.Add(this.mTableLayoutPanel);
            this.Font = new System.Drawing.Font("Tahoma", 8.25F);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
            this.Name = "DialogNewPredefinedConnection";
            this.ShowInTaskbar = false;
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
            this.Text = "New predefined connection";
            this.Load += new System.EventHandler(this.OnLoad);
            this.mTableLayoutPanel.ResumeLayout(false);
            this.mTableLayoutPanel.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.mPictureBox)).EndInit();
            this.mFlowLayoutPanel.ResumeLayout(false);
            this.mFlowLayoutPanel.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.mErrorProvider)).EndInit();
            this.ResumeLayout(false);
            this.PerformLayout();

        }

        #endregion
        #endregion

        #endregion
    }
}
