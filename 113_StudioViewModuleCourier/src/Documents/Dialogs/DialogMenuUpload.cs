/*
 * Dialog for sending a menu text file to a device: the user picks an LPT port and a language
 * block, and DialogMenuUploadPresenter carries out the work. The view creates the presenter before
 * its own controls and adds the port list and language radio buttons to the inherited file table.
 * It passes StartUploadWork and CancelWork straight to the presenter. The IDialogMenuUploadView
 * getters return the user's choices, using Invoke to move onto the UI thread when called from
 * another thread.
 */
using System;
using System.ComponentModel;
using System.Windows.Forms;
using System.Drawing;
using System.IO.Ports;
using Studio.Data.Library;
using Studio.View.Module.Device;
using Studio.Data.Model.Configuration;
using Studio.MsgBox;

using Melrovex.Globalization;


namespace Studio.View.Module.Courier.Documents.Dialogs
{
  public  class DialogMenuUpload : DialogUpload, IDialogMenuUploadView
    {
        /// <summary>
        /// Does the upload work; it receives this view, the device, the port and the file proxy in
        /// its constructor.
        /// </summary>
        private DialogMenuUploadPresenter mPresenter;

        private System.ComponentModel.IContainer components = null;

        private RadioButton mRadioButtonLanguage1;
        private RadioButton mRadioButtonLanguage2;
        private RadioButton mRadioButtonLanguage3;
        private RadioButton mRadioButtonLanguage4;
        private ComboBox mComboBoxLPTPort;
        private Label mLabelLanguageBlock;
        private Label mLabelLPTPort;



        /// <summary>
        /// The presenter is created first and given this view. Translated texts are applied only
        /// outside design mode.
        /// </summary>
        public DialogMenuUpload(DataDevice device, DataDevicePort devicePort, IFileProxy proxy)
            : base(device,devicePort)
        {
            this.mPresenter = new DialogMenuUploadPresenter(
                        this,
                        device,
                        devicePort,
                        proxy
            );

            // This call is required by the Windows.Forms Designer.
            this.InitializeComponent();

            this.InitializeCustom();


            if (!this.DesignMode)
            {
                this.ChangeLanguage(LanguageResources.Manager);
            }
        }

        #region Initialize
        /// <summary>
        /// Custom Initialization of the dialog. 
        /// </summary>
        private void InitializeCustom()
        {

            this.SuspendLayout();
            mSendButton.Enabled= true;

            this.mComboBoxLPTPort.SuspendLayout();
            // Only LPT1 and LPT2 are offered, with LPT1 preselected; GetSelectedLPTPort reads the
            // port number from this text.
            this.mComboBoxLPTPort.Items.Add("LPT1");
            this.mComboBoxLPTPort.Items.Add("LPT2");
            this.mComboBoxLPTPort.SelectedIndex = 0;
            this.mComboBoxLPTPort.ResumeLayout(false);


            this.mTableLayoutPanelFiles.SuspendLayout();

            // Cells are given as column, row: the language radios go in column 2, rows 4 to 7; the
            // port label, port list and language label go in column 1, rows 1 to 3.
            this.mTableLayoutPanelFiles.Controls.Add(this.mRadioButtonLanguage1, 2, 4);
            this.mTableLayoutPanelFiles.Controls.Add(this.mRadioButtonLanguage2, 2, 5);
            this.mTableLayoutPanelFiles.Controls.Add(this.mRadioButtonLanguage3, 2, 6);
            this.mTableLayoutPanelFiles.Controls.Add(this.mRadioButtonLanguage4, 2, 7);

            this.mTableLayoutPanelFiles.Controls.Add(this.mLabelLPTPort, 1, 1);
            this.mTableLayoutPanelFiles.Controls.Add(this.mLabelLanguageBlock, 1, 3);
            this.mTableLayoutPanelFiles.Controls.Add(this.mComboBoxLPTPort, 1, 2);

            this.mTableLayoutPanelFiles.ResumeLayout(false);
            this.mTableLayoutPanelFiles.PerformLayout();

            this.ResumeLayout(false);
            return;
        }
        #endregion

        #region Language
        /// <summary>
        /// Load Language
        /// </summary>
        protected override void OnChangeLanguage(IResourceManager rm)
        {
            base.OnChangeLanguage(rm);

            this.mLabelHint.Text = LanguageResources.GetString("ToSendMenuTextFileToDevice");

            this.mLabelLPTPort.Text = LanguageResources.GetString("LPTPort");

            this.mLabelLanguageBlock.Text = LanguageResources.GetString("LanguageBlock");

            this.mRadioButtonLanguage1.Text = LanguageResources.GetString("LangEnglish");
            this.mRadioButtonLanguage2.Text = LanguageResources.GetString("LangFrench");
            this.mRadioButtonLanguage3.Text = LanguageResources.GetString("LangGerman");
            this.mRadioButtonLanguage4.Text = LanguageResources.GetString("LangSpanishOrOtherLanguage");
      
        }
        #endregion


        #region Functionality
        /// <summary>
        /// Starts the presenter on the UploadMenuText operation.
        /// </summary>
        public override void StartUploadWork()
        {
            this.mPresenter.StartWork(Studio.View.Module.Device.Operation.UploadMenuText);
        }

        /// <summary>
        /// The presenter's cancel result is returned unchanged.
        /// </summary>
        public override Boolean CancelWork()
        {
            return this.mPresenter.CancelWork();
        }


        /// <summary>
        /// Returns the port number by dropping the first three characters of the selected item, so
        /// "LPT2" gives 2. It returns 0 when the list or the item text is empty. Called off the UI
        /// thread, it calls itself again on the UI thread through DelegatePvoidRint.
        /// </summary>
        public int GetSelectedLPTPort() //IDialogMenuUploadView Interface method
        {
            if (mComboBoxLPTPort.InvokeRequired)
            {
                return ((int)(this.Invoke(new DelegatePvoidRint(GetSelectedLPTPort))));
            }
            else
            {
                int LPTNumber = 0;
                if (mComboBoxLPTPort.Items.Count > 0)
                {
                    string sValue = mComboBoxLPTPort.SelectedItem.ToString();
                    if (!string.IsNullOrEmpty(sValue))
                    {
                        // Convert.ToInt16 gives a short, which is widened to int on assignment.
                        LPTNumber = Convert.ToInt16(sValue.Substring(3));
                    }
                }
                return LPTNumber; 
            }
        }

        /// <summary>
        /// Returns 1 to 4 for the first checked language radio button in order, or 0 if none is
        /// checked. The shown setup checks none, so the result is 0 until the user picks one. The
        /// thread test uses the LPT combo box, which was created with the form on the same thread.
        /// </summary>
        public int GetSelectedLanguageBlock() //IDialogMenuUploadView Interface method
        {
            if (mComboBoxLPTPort.InvokeRequired)
            {
                return ((int)(this.Invoke(new DelegatePvoidRint(GetSelectedLanguageBlock))));
            }
            else
            {
                if (mRadioButtonLanguage1.Checked)
                {
                    return 1;
                }
                else if (mRadioButtonLanguage2.Checked)
                {
                    return 2;
                }
                else if (mRadioButtonLanguage3.Checked)
                {
                    return 3;
                }
                else if (mRadioButtonLanguage4.Checked)
                {
                    return 4;
                }
                return 0;
            }
        }


        #endregion

        #region InitializeCode
        /// <summary>
        /// Clean up any resources being used.
        /// </summary>
        protected override void Dispose( bool disposing )
        {
            // components is disposed only during explicit disposal; the base cleanup always runs.
            if( disposing )
            {
                if(components != null)
                    components.Dispose();
            }
            base.Dispose( disposing );
        }


        /// <summary>
        /// Designer code: creates the port and language controls with their fonts, positions and
        /// column spans, collapses mSplit's first panel, and sets the form's size limits.
        /// </summary>
        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(DialogMenuUpload));
            this.mRadioButtonLanguage1 = new System.Windows.Forms.RadioButton();
            this.mRadioButtonLanguage2 = new System.Windows.Forms.RadioButton();
            this.mRadioButtonLanguage3 = new System.Windows.Forms.RadioButton();
            this.mRadioButtonLanguage4 = new System.Windows.Forms.RadioButton();
            this.mLabelLPTPort = new System.Windows.Forms.Label();
            this.mLabelLanguageBlock = new System.Windows.Forms.Label();
            this.mComboBoxLPTPort = new System.Windows.Forms.ComboBox();
            this.mSplit.SuspendLayout();
            this.SuspendLayout();
            // 
            // mSplit
            // 
            this.mSplit.Panel1Collapsed = true;
            this.mSplit.Size = new System.Drawing.Size(742, 347);
            this.mSplit.SplitterDistance = 353;
            // 
            // mRadioButtonLanguage1
            // 
            this.mRadioButtonLanguage1.Anchor = System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left;
            this.mRadioButtonLanguage1.AutoSize = true;
            this.mRadioButtonLanguage1.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(238)));
            this.mRadioButtonLanguage1.Location = new System.Drawing.Point(43, 135);
            this.mRadioButtonLanguage1.Name = "mRadioButtonLanguage1";
            this.mRadioButtonLanguage1.Size = new System.Drawing.Size(63, 17);
            this.mRadioButtonLanguage1.TabIndex = 0;
            this.mRadioButtonLanguage1.TabStop = true;
            this.mRadioButtonLanguage1.Text = "English";
            this.mRadioButtonLanguage1.UseVisualStyleBackColor = true;
            // 
            // mRadioButtonLanguage2
            // 
            this.mRadioButtonLanguage2.Anchor = System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left;
            this.mRadioButtonLanguage2.AutoSize = true;
            this.mTableLayoutPanelFiles.SetColumnSpan(this.mRadioButtonLanguage2, 2);
            this.mRadioButtonLanguage2.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(238)));
            this.mRadioButtonLanguage2.Location = new System.Drawing.Point(43, 160);
            this.mRadioButtonLanguage2.Name = "mRadioButtonLanguage2";
            this.mRadioButtonLanguage2.Size = new System.Drawing.Size(60, 17);
            this.mRadioButtonLanguage2.TabIndex = 1;
            this.mRadioButtonLanguage2.TabStop = true;
            this.mRadioButtonLanguage2.Text = "French";
            this.mRadioButtonLanguage2.UseVisualStyleBackColor = true;
            // 
            // mRadioButtonLanguage3
            // 
            this.mRadioButtonLanguage3.Anchor = System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left;
            this.mRadioButtonLanguage3.AutoSize = true;
            this.mTableLayoutPanelFiles.SetColumnSpan(this.mRadioButtonLanguage3, 2);
            this.mRadioButtonLanguage3.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(238)));
            this.mRadioButtonLanguage3.Location = new System.Drawing.Point(43, 185);
            this.mRadioButtonLanguage3.Name = "mRadioButtonLanguage3";
            this.mRadioButtonLanguage3.Size = new System.Drawing.Size(65, 17);
            this.mRadioButtonLanguage3.TabIndex = 2;
            this.mRadioButtonLanguage3.TabStop = true;
            this.mRadioButtonLanguage3.Text = "German";
            this.mRadioButtonLanguage3.UseVisualStyleBackColor = true;
            // 
            // mRadioButtonLanguage4
            // 
            this.mRadioButtonLanguage4.Anchor = System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left;
            this.mRadioButtonLanguage4.AutoSize = true;
            this.mTableLayoutPanelFiles.SetColumnSpan(this.mRadioButtonLanguage4, 2);
            this.mRadioButtonLanguage4.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(238)));
            this.mRadioButtonLanguage4.Location = new System.Drawing.Point(43, 210);
            this.mRadioButtonLanguage4.Name = "mRadioButtonLanguage4";
            this.mRadioButtonLanguage4.Size = new System.Drawing.Size(66, 17);
            this.mRadioButtonLanguage4.TabIndex = 3;
            this.mRadioButtonLanguage4.TabStop = true;
            this.mRadioButtonLanguage4.Text = "Spanish";
            this.mRadioButtonLanguage4.UseVisualStyleBackColor = true;
            // 
            // mLabelLPTPort
            // 
            this.mLabelLPTPort.Anchor = System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left;
            this.mLabelLPTPort.AutoSize = true;
            this.mTableLayoutPanelFiles.SetColumnSpan(this.mLabelLPTPort, 3);
            this.mLabelLPTPort.Font = new System.Drawing.Font("Tahoma", 9F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(238)));
            this.mLabelLPTPort.Location = new System.Drawing.Point(23, 50);
            this.mLabelLPTPort.Name = "mLabelLPTPort";
            this.mLabelLPTPort.Size = new System.Drawing.Size(54, 15);
            this.mLabelLPTPort.TabIndex = 6;
            this.mLabelLPTPort.Text = "LPT port";
            // 
            // mLabelLanguageBlock
            // 
            this.mLabelLanguageBlock.Anchor = System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left;
            this.mLabelLanguageBlock.AutoSize = true;
            this.mTableLayoutPanelFiles.SetColumnSpan(this.mLabelLanguageBlock, 3);
            this.mLabelLanguageBlock.Font = new System.Drawing.Font("Tahoma", 9F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(238)));
            this.mLabelLanguageBlock.Location = new System.Drawing.Point(23, 115);
            this.mLabelLanguageBlock.Name = "mLabelLanguageBlock";
            this.mLabelLanguageBlock.Size = new System.Drawing.Size(93, 15);
            this.mLabelLanguageBlock.TabIndex = 5;
            this.mLabelLanguageBlock.Text = "Language block";
            // 
            // mComboBoxLPTPort
            // 
            this.mComboBoxLPTPort.Anchor = System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left;
            this.mTableLayoutPanelFiles.SetColumnSpan(this.mComboBoxLPTPort, 3);
            this.mComboBoxLPTPort.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.mComboBoxLPTPort.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(238)));
            this.mComboBoxLPTPort.FormattingEnabled = true;
            this.mComboBoxLPTPort.Location = new System.Drawing.Point(23, 71);
            this.mComboBoxLPTPort.Name = "mComboBoxLPTPort";
            this.mComboBoxLPTPort.Size = new System.Drawing.Size(121, 21);
            this.mComboBoxLPTPort.TabIndex = 4;
            // 
            // DialogMenuUpload
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(7F, 14F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(742, 347);
            this.Icon = global::Studio.View.Module.Courier.Properties.Resources.studioIcon;
            this.MinimumSize = new System.Drawing.Size(750, 363);
            this.Name = "DialogMenuUpload";
            this.Text = "DialogMenuUpload";
            this.mSplit.ResumeLayout(false);
            this.ResumeLayout(false);

        }
        #endregion

    }
}
