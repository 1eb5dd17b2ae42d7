/*
 * A wizard page that collects a connection name and an optional password, and reports whether the
 * page should open the connection for editing. The constructor fits the password box to the device
 * and protocol types. The name box's TextChanged handler enables the wizard's Finish button only
 * while the trimmed name is non-empty, and OnShowPage repeats that check each time the page
 * appears. Callers read the results through the public properties.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using Studio.View.Controls.Wizard;
using Melrovex.Globalization;

namespace Studio.View.Module.Connection.ConnectionWizard2
{
    public class PageName : WizardPageBase
    {
        private System.ComponentModel.IContainer components;
        private Label mLabelInfo;
        private TextBox mTextBoxName;
        private Label mLabelName;
        private ErrorProvider mErrorProvider;
        private Label labelPassword;
        private TextBox mTextBoxPassword;
        private CheckBox mCBEditConnection;
        private TableLayoutPanel mLayoutTLB;

        //make password for LCD must be 4 bytes
        [System.Runtime.InteropServices.DllImport("user32.dll")]
        public static extern int SetWindowLong(nint hWnd, int nIndex, int dwNewLong);
        [System.Runtime.InteropServices.DllImport("user32.dll")]
        public static extern int GetWindowLong(nint hWnd, int nIndex);
        /// <summary>
        /// Win32 index for the window-style word; the ES_NUMBER style bit makes an edit control
        /// accept digits only.
        /// </summary>
        private const int GWL_STYLE = (-16);
        private const int ES_NUMBER = 8192;
        /// <summary>
        /// Kept so the KeyPress handler can tell LCD devices apart from other device types.
        /// </summary>
        private int mDeviceType = 0;
       

        /// <summary>
        /// Backing field for PasswordVisible; it starts true and only that setter changes it.
        /// </summary>
        bool mPasswordVisible = true;
        /// <summary>
        /// Sets the title and localized texts but applies no device-specific password rules.
        /// </summary>
        public PageName()
        {
            this.InitializeComponent();
            this.Text = LanguageResources.GetString("EnterConnectionName");
            this.ChangeLanguage(LanguageResources.Manager);
        }

        public PageName(WizardFormBase parent, int deviceType,int protocolType) : base(parent)
		{
			//
			// Required for Windows Form Designer support
			//
			this.InitializeComponent();
		    this.Text = LanguageResources.GetString("EnterConnectionName");
		    this.ChangeLanguage(LanguageResources.Manager);
            // Reading Handle creates the native window if needed. The style is ORed with ES_NUMBER
            // so the existing style bits survive, making the LCD password four digits at most.
            if (deviceType == (int)DeviceType.LCD)
            {
                this.mTextBoxPassword.MaxLength = 4;
                int ret = GetWindowLong(this.mTextBoxPassword.Handle, GWL_STYLE);
                SetWindowLong(this.mTextBoxPassword.Handle, GWL_STYLE, ret | ES_NUMBER);
            }
            // Either a listed device type or a listed protocol type is enough to hide the password
            // label and box.
            if (deviceType == (int)DeviceType.AREVABC ||
                deviceType == (int)DeviceType.MODBUS ||
                deviceType == (int)DeviceType.OPCS||
				protocolType == (int)ProtocolType.MODBUSClient||
                protocolType == (int)ProtocolType.MODBUSClientNew)
            {
                this.labelPassword.Visible = false;
                this.mTextBoxPassword.Visible = false;
            }
            mDeviceType = deviceType;
            
		}

        protected override void OnShowPage()
        {
            base.OnShowPage();

            // A name of only spaces, such as "   ", trims to empty and keeps Finish disabled.
            this.WizardControl.SetFinish(!string.IsNullOrEmpty(mTextBoxName.Text.Trim()));
            this.WizardControl.ButtonPrevious.Visible = true;
            this.mTextBoxName.Focus();
        }

        public override void Initialize()
        {
            base.Initialize ();
        }

        private void mTextBoxPassword_KeyPress(object sender, KeyPressEventArgs e)
        {
            if (mDeviceType != (int)DeviceType.LCD)
            {
                // Setting Handled swallows the key. Outside LCD only letters and control keys such
                // as Backspace get through, so digits are rejected.
                e.Handled = !(char.IsControl(e.KeyChar) || char.IsLetter(e.KeyChar));
            }
        }

        /// <summary>
        /// Runs on every edit of the name box, keeping the error icon and the Finish button in step
        /// with the name.
        /// </summary>
        private void OnNameTextChanged(object sender, EventArgs e)
        {
            if (string.IsNullOrEmpty(mTextBoxName.Text.Trim()))
            {
                this.mErrorProvider.SetError(this.mTextBoxName, LanguageResources.GetString("ThisFileCannotBeEmpty"));
                this.WizardControl.SetFinish(false);
                return;
            }
            // Passing an empty message removes the error icon.
            this.mErrorProvider.SetError(this.mTextBoxName, string.Empty);
            this.WizardControl.SetFinish(true);

        }

        #region public member
        public string ConnectionName
        {
            get
            {
                // Returned untrimmed, although validation checks the trimmed text.
                return this.mTextBoxName.Text;
            }
        }

        public string ConnectionPassword
        {
            get
            {
                // Upper-cased on read while the setter stores the value as given, so setting "abc"
                // reads back as "ABC".
                return this.mTextBoxPassword.Text.ToUpper();
            }
            set
            {
                this.mTextBoxPassword.Text = value;
            }
        }

        public bool BoxNameFocused
        {
            get { return mTextBoxName.Focused; }
        }

        public bool BoxPasswordFocused
        {
            get { return mTextBoxPassword.Focused; }
        }

        public bool OpenToEdit
        {
            get { return mCBEditConnection.Checked; }
        }
        #endregion

        /// <summary>
        /// With a null manager, the designer's English texts stay in place.
        /// </summary>
        public void ChangeLanguage(IResourceManager rm)
        {
            if (rm == null)
            {
                return;
            }
            this.mLabelInfo.Text = rm.GetString("PleaseEnterConnectionName") + ".";
            this.mLabelName.Text = rm.GetString("&Name") + ":";
            this.labelPassword.Text = rm.GetString("&Password") + ":";
            this.mCBEditConnection.Text = rm.GetString("OpenConnectionToEdit");
        }
        /// <summary>
        /// 是否显示password信息
        /// </summary>
        public bool PasswordVisible
        {
            set
            {
                // The label and box are shown or hidden together.
                this.mPasswordVisible = value;
                this.mTextBoxPassword.Visible = this.mPasswordVisible;
                this.labelPassword.Visible = this.mPasswordVisible;
            }
            get { return this.mPasswordVisible; }
        }

        /// <summary>
        /// Clean up any resources being used.
        /// </summary>
        protected override void Dispose( bool disposing )
        {
            // components owns the ErrorProvider, so disposing it also releases the provider.
            if( disposing )
            {
                if(components != null)
                {
                    components.Dispose();
                }
            }
            base.Dispose( disposing );
        }

        #region Component Designer generated code
        /// <summary>
        /// Required method for Designer support - do not modify
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container ();
            this.mLabelInfo = new System.Windows.Forms.Label ();
            this.mTextBoxName = new System.Windows.Forms.TextBox ();
            this.mLabelName = new System.Windows.Forms.Label ();
            this.mErrorProvider = new System.Windows.Forms.ErrorProvider (this.components);
            this.labelPassword = new System.Windows.Forms.Label ();
            this.mTextBoxPassword = new System.Windows.Forms.TextBox ();
            this.mCBEditConnection = new System.Windows.Forms.CheckBox ();
            this.mLayoutTLB = new System.Windows.Forms.TableLayoutPanel ();
            ((System.ComponentModel.ISupportInitialize)(this.mErrorProvider)).BeginInit ();
            this.mLayoutTLB.SuspendLayout ();
            this.SuspendLayout ();
            this.mLabelInfo.AutoEllipsis = true;
            this.mLabelInfo.AutoSize = true;
            this.mLabelInfo.BackColor = System.Drawing.Color.Transparent;
            this.mLayoutTLB.SetColumnSpan (this.mLabelInfo, 4);
            this.mLabelInfo.Font = new System.Drawing.Font ("Tahoma", 9F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(238)));
            this.mLabelInfo.Location = new System.Drawing.Point (31, 26);
            this.mLabelInfo.Margin = new System.Windows.Forms.Padding (4, 0, 4, 0);
            this.mLabelInfo.Name = "mLabelInfo";
            this.mLabelInfo.Size = new System.Drawing.Size (235, 18);
            this.mLabelInfo.TabIndex = 5;
            this.mLabelInfo.Text = "Please enter the connection name.";
            this.mTextBoxName.Dock = System.Windows.Forms.DockStyle.Fill;
            this.mTextBoxName.Location = new System.Drawing.Point (137, 215);
            this.mTextBoxName.Margin = new System.Windows.Forms.Padding (4, 4, 4, 4);
            this.mTextBoxName.MaxLength = 25;
            this.mTextBoxName.Name = "mTextBoxName";
            this.mTextBoxName.Size = new System.Drawing.Size (365, 24);
            this.mTextBoxName.TabIndex = 7;
            this.mTextBoxName.TextChanged += new System.EventHandler (this.OnNameTextChanged);
            this.mLabelName.Anchor = System.Windows.Forms.AnchorStyles.Left;
            this.mLabelName.AutoSize = true;
            this.mLabelName.Location = new System.Drawing.Point (58, 218);
            this.mLabelName.Margin = new System.Windows.Forms.Padding (4, 0, 4, 0);
            this.mLabelName.Name = "mLabelName";
            this.mLabelName.Size = new System.Drawing.Size (48, 17);
            this.mLabelName.TabIndex = 6;
            this.mLabelName.Text = "&Name:";
            this.mErrorProvider.ContainerControl = this;
            this.labelPassword.Anchor = System.Windows.Forms.AnchorStyles.Left;
            this.labelPassword.AutoSize = true;
            this.labelPassword.Location = new System.Drawing.Point (58, 250);
            this.labelPassword.Margin = new System.Windows.Forms.Padding (4, 0, 4, 0);
            this.labelPassword.Name = "labelPassword";
            this.labelPassword.Size = new System.Drawing.Size (71, 17);
            this.labelPassword.TabIndex = 8;
            this.labelPassword.Text = "&Password:";
            this.mTextBoxPassword.Anchor = System.Windows.Forms.AnchorStyles.Left;
            this.mTextBoxPassword.Location = new System.Drawing.Point (137, 247);
            this.mTextBoxPassword.Margin = new System.Windows.Forms.Padding (4, 4, 4, 4);
            this.mTextBoxPassword.MaxLength = 4;
            this.mTextBoxPassword.Name = "mTextBoxPassword";
            this.mTextBoxPassword.Size = new System.Drawing.Size (59, 24);
            this.mTextBoxPassword.TabIndex = 13;
            this.mTextBoxPassword.UseSystemPasswordChar = true;
            this.mTextBoxPassword.KeyPress += new System.Windows.Forms.KeyPressEventHandler (this.mTextBoxPassword_KeyPress);
            this.mCBEditConnection.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)));
            this.mCBEditConnection.AutoSize = true;
            this.mCBEditConnection.Checked = true;
            this.mCBEditConnection.CheckState = System.Windows.Forms.CheckState.Checked;
            this.mLayoutTLB.SetColumnSpan (this.mCBEditConnection, 4);
            this.mCBEditConnection.Location = new System.Drawing.Point (31, 446);
            this.mCBEditConnection.Margin = new System.Windows.Forms.Padding (4, 4, 4, 4);
            this.mCBEditConnection.Name = "mCBEditConnection";
            this.mCBEditConnection.Size = new System.Drawing.Size (106, 21);
            this.mCBEditConnection.TabIndex = 14;
            this.mCBEditConnection.Text = "Open to edit";
            this.mCBEditConnection.UseVisualStyleBackColor = true;
            this.mLayoutTLB.ColumnCount = 5;
            this.mLayoutTLB.ColumnStyles.Add (new System.Windows.Forms.ColumnStyle (System.Windows.Forms.SizeType.Absolute, 27F));
            this.mLayoutTLB.ColumnStyles.Add (new System.Windows.Forms.ColumnStyle (System.Windows.Forms.SizeType.Absolute, 27F));
            this.mLayoutTLB.ColumnStyles.Add (new System.Windows.Forms.ColumnStyle ());
            this.mLayoutTLB.ColumnStyles.Add (new System.Windows.Forms.ColumnStyle (System.Windows.Forms.SizeType.Percent, 100F));
            this.mLayoutTLB.ColumnStyles.Add (new System.Windows.Forms.ColumnStyle (System.Windows.Forms.SizeType.Absolute, 27F));
            this.mLayoutTLB.Controls.Add (this.mLabelName, 2, 3);
            this.mLayoutTLB.Controls.Add (this.mTextBoxPassword, 3, 4);
            this.mLayoutTLB.Controls.Add (this.mTextBoxName, 3, 3);
            this.mLayoutTLB.Controls.Add (this.labelPassword, 2, 4);
            this.mLayoutTLB.Controls.Add (this.mLabelInfo, 1, 1);
            this.mLayoutTLB.Controls.Add (this.mCBEditConnection, 1, 6);
            this.mLayoutTLB.Dock = System.Windows.Forms.DockStyle.Fill;
            this.mLayoutTLB.Location = new System.Drawing.Point (0, 0);
            this.mLayoutTLB.Margin = new System.Windows.Forms.Padding (4, 4, 4, 4);
            this.mLayoutTLB.Name = "mLayoutTLB";
            this.mLayoutTLB.RowCount = 8;
            this.mLayoutTLB.RowStyles.Add (new System.Windows.Forms.RowStyle (System.Windows.Forms.SizeType.Absolute, 26F));
            this.mLayoutTLB.RowStyles.Add (new System.Windows.Forms.RowStyle ());
            this.mLayoutTLB.RowStyles.Add (new System.Windows.Forms.RowStyle (System.Windows.Forms.SizeType.Percent, 50F));
            this.mLayoutTLB.RowStyles.Add (new System.Windows.Forms.RowStyle ());
            this.mLayoutTLB.RowStyles.Add (new System.Windows.Forms.RowStyle ());
            this.mLayoutTLB.RowStyles.Add (new System.Windows.Forms.RowStyle (System.Windows.Forms.SizeType.Percent, 50F));
            this.mLayoutTLB.RowStyles.Add (new System.Windows.Forms.RowStyle ());
            this.mLayoutTLB.RowStyles.Add (new System.Windows.Forms.RowStyle (System.Windows.Forms.SizeType.Absolute, 26F));
            this.mLayoutTLB.Size = new System.Drawing.Size (533, 497);
            this.mLayoutTLB.TabIndex = 15;
            this.AutoScaleDimensions = new System.Drawing.SizeF (8F, 17F);
            this.BackColor = System.Drawing.Color.Transparent;
            this.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Center;
            this.Controls.Add (this.mLayoutTLB);
            this.Name = "PageName";
            this.Size = new System.Drawing.Size (533, 497);
            ((System.ComponentModel.ISupportInitialize)(this.mErrorProvider)).EndInit ();
            this.mLayoutTLB.ResumeLayout (false);
            this.mLayoutTLB.PerformLayout ();
            this.ResumeLayout (false);
        } 
        #endregion


    }
}
