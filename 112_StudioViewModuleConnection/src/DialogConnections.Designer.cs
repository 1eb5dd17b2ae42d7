using System.Windows.Forms;
namespace Studio.View.Module.Connection
{
    public partial class DialogConnections
    {
		#region Components
        /// <summary>
        /// Required designer variable.
        /// </summary>
        private System.ComponentModel.IContainer components;

        /// <summary>
        /// Button "Configure..."
        /// </summary>
        private System.Windows.Forms.Button buttonConfigure;

        /// <summary>
        /// Button "Modems..."
        /// </summary>
        private System.Windows.Forms.Button buttonModems;

        /// <summary>
        /// Combo box for connect to.
        /// </summary>
        private System.Windows.Forms.ComboBox boxConnectTo;

        /// <summary>
        /// Combo box for line address.
        /// </summary>
        private System.Windows.Forms.ComboBox boxLineAddress;

        /// <summary>
        /// Combo box for connect using
        /// </summary>
        private System.Windows.Forms.ComboBox boxConnectUsing;

        /// <summary> 
        /// label connect to.
        /// </summary>
        private System.Windows.Forms.Label labelConnectTo;

        /// <summary>
        /// Provider of error.
        /// </summary>
        private System.Windows.Forms.ErrorProvider errorProvider;

        /// <summary>
        /// Button OK.
        /// </summary>
        private System.Windows.Forms.Button buttonOK;

        /// <summary>
        /// Button Cancel
        /// </summary>
        private System.Windows.Forms.Button buttonCancel;

        private System.Windows.Forms.TableLayoutPanel tableLayoutPanel;
        private System.Windows.Forms.TabControl tabControl;
        
        /// <summary>
        /// Tab serial.
        /// </summary>
        private System.Windows.Forms.TabPage tabPageSerial;
        /// <summary>
        /// Box "Password".
        /// </summary>
        private System.Windows.Forms.TextBox boxPassword;
        /// <summary>
        /// Group box "Main settings".
        /// </summary>
        private System.Windows.Forms.GroupBox groupBoxMainSettings;
        /// <summary>
        /// Box "COM Port"
        /// </summary>
        private System.Windows.Forms.ComboBox boxComPort;
        /// <summary>
        /// Box "Relay address"
        /// </summary>
        private System.Windows.Forms.NumericUpDown boxRelayAddress;
        /// <summary>
        /// Box "Baud rate"
        /// </summary>
        private System.Windows.Forms.ComboBox boxBaudRate;
        /// <summary>
        /// Label "Com Port"
        /// </summary>
        private System.Windows.Forms.Label labelComPort;
        /// <summary>
        /// Label "Relay address"
        /// </summary>
        private System.Windows.Forms.Label labelRelayAddress;
        /// <summary>
        /// Label "Baud rate"
        /// </summary>
        private System.Windows.Forms.Label labelBaudRate;
        /// <summary>
        /// Label "Password"
        /// </summary>
        private System.Windows.Forms.Label labelPassword;
        /// <summary>
        /// Label "Connection name"
        /// </summary>
        private System.Windows.Forms.Label labelConnectionName;
        /// <summary>
        /// Box "Connection name"
        /// </summary>
        private System.Windows.Forms.TextBox boxConnectionName;
        /// <summary>
        /// Group box "Framing"
        /// </summary>
        private System.Windows.Forms.GroupBox groupBoxFraming;

        private System.Windows.Forms.ComboBox boxStopBits;
        private System.Windows.Forms.ComboBox boxDataBits;
        private System.Windows.Forms.ComboBox boxParity;
        private System.Windows.Forms.Label labelStopBits;
        private System.Windows.Forms.Label labelDataBits;
        private System.Windows.Forms.Label labelParity;

        /// <summary>
        /// Page of the transaction values.
        /// </summary>
        private System.Windows.Forms.TabPage tabPageTransactionValues;

        private System.Windows.Forms.Label labelBusyHoldoffTime;
        private System.Windows.Forms.TextBox boxGlobalTransmitTime;
        private System.Windows.Forms.Label labelBusyCount;
        private System.Windows.Forms.Label labelGlobalTransmitTime;
        private System.Windows.Forms.TextBox boxTransmitDelay;
        private System.Windows.Forms.TextBox boxBusyHoldoffTime;
        private System.Windows.Forms.TextBox boxTryCount;
        private System.Windows.Forms.Label labelTransmitDelay;
        private System.Windows.Forms.TextBox boxBusyCount;
        private System.Windows.Forms.TextBox boxResponseTime;

        /// <summary>
        /// Label "ResetResponseTime".
        /// </summary>
        private System.Windows.Forms.Label labelResetResponseTime;
        private System.Windows.Forms.Label labelTryCount;
        private System.Windows.Forms.TextBox boxResetResponseTime;
        private System.Windows.Forms.Label labelResponseTime;

        /// <summary>
        /// Panel "buttons".
        /// </summary>
        private Panel panelButtons;
        private System.Windows.Forms.Button buttonHelp;
        private Panel panelHints;
        private System.Windows.Forms.Label labelHint1;
        private System.Windows.Forms.TabPage tabPageModem;
        private System.Windows.Forms.TableLayoutPanel tableLayoutPanel2;
        private Label mLblConnectUsing;
        private ComboBox mConnectUsing;
        private Label mLblPhoneNumber;
        private Studio.View.Controls.ExtendedTextBox mTbPhoneNumber;
        private System.Windows.Forms.TabPage tabPageEthernet;
        private System.Windows.Forms.TableLayoutPanel tableLayoutPanel3;
        private CheckBox mCBFixedPort;
        private TextBox mFixedPort;
        private System.Windows.Forms.TableLayoutPanel tableLayoutPanel4;
        private System.Windows.Forms.TableLayoutPanel tableLayoutPanel5;
        private System.Windows.Forms.TableLayoutPanel tableLayoutPanel6;
        private System.Windows.Forms.TableLayoutPanel tableLayoutPanel8;
        private CheckBox checkRTS;
        private CheckBox checkDTR;
        private System.Windows.Forms.Label labelFraming;
        private ComboBox boxFraming;
        private CheckBox checkRTSOnSend;
        private System.Windows.Forms.Label mLblIPAddress;
        private IPAddressControlLib.IPAddressControl mIPAddress;
        private CheckBox mCBDeviceAttached;
        private ComboBox mBayAddress;
        private Label mLblBayAddress;
        private Label mLblFixedPort;
        private NumericUpDown boxRelayAddressEth;
        private Label labelRelayAddressEth;
        private Label mLblCountryCode;
        private Label mLblAreaCode;
        private Label mLblDeviceAddress;
        private Label mLblLineAddress;
        private Studio.View.Controls.NumericTextBox mTbCountryCode;
        private Studio.View.Controls.NumericTextBox mTbAreaCode;
        private CheckBox mCBUseCountryAndAreaCode;
        private NumericUpDown mDeviceAddressModem;
        private ComboBox mLineAddress;
        private NumericUpDown boxBayAddress;
        private System.Windows.Forms.Label mLblBayAddressSFTP;

        /// <summary>
        /// Page of the credentials.
        /// </summary>
        private System.Windows.Forms.TabPage tabPageCredentials;
        private System.Windows.Forms.TableLayoutPanel tableLayoutPanel1;
        private Label mLblCredentialsUsername;
        private Label mLblCredentialsPassword;
        private TextBox mTbCredentialsUsername;
        private TextBox mTbCredentialsPassword;
        private System.Windows.Forms.Label mLblPort;
        private Studio.View.Controls.NumericTextBox mTBPort;
        #endregion

        #region InitializeComponent
        /// <summary>
        /// Required method for Designer support - do not modify
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            this.buttonConfigure = new System.Windows.Forms.Button();
            this.buttonModems = new System.Windows.Forms.Button();
            this.boxConnectTo = new System.Windows.Forms.ComboBox();
            this.boxLineAddress = new System.Windows.Forms.ComboBox();
            this.boxConnectUsing = new System.Windows.Forms.ComboBox();
            this.labelConnectTo = new System.Windows.Forms.Label();
            this.errorProvider = new System.Windows.Forms.ErrorProvider(this.components);
            this.panelHints = new System.Windows.Forms.Panel();
            this.labelHint1 = new System.Windows.Forms.Label();
            this.panelButtons = new System.Windows.Forms.Panel();
            this.tableLayoutPanel4 = new System.Windows.Forms.TableLayoutPanel();
            this.buttonCancel = new System.Windows.Forms.Button();
            this.buttonHelp = new System.Windows.Forms.Button();
            this.buttonOK = new System.Windows.Forms.Button();
            this.tabControl = new System.Windows.Forms.TabControl();
            this.tabPageSerial = new System.Windows.Forms.TabPage();
            this.groupBoxMainSettings = new System.Windows.Forms.GroupBox();
            this.tableLayoutPanel5 = new System.Windows.Forms.TableLayoutPanel();
            this.labelComPort = new System.Windows.Forms.Label();
            this.checkRTSOnSend = new System.Windows.Forms.CheckBox();
            this.labelBaudRate = new System.Windows.Forms.Label();
            this.boxComPort = new System.Windows.Forms.ComboBox();
            this.boxRelayAddress = new System.Windows.Forms.NumericUpDown();
            this.labelRelayAddress = new System.Windows.Forms.Label();
            this.boxBaudRate = new System.Windows.Forms.ComboBox();
            this.checkDTR = new System.Windows.Forms.CheckBox();
            this.checkRTS = new System.Windows.Forms.CheckBox();
            this.groupBoxFraming = new System.Windows.Forms.GroupBox();
            this.tableLayoutPanel6 = new System.Windows.Forms.TableLayoutPanel();
            this.labelFraming = new System.Windows.Forms.Label();
            this.labelParity = new System.Windows.Forms.Label();
            this.boxStopBits = new System.Windows.Forms.ComboBox();
            this.boxParity = new System.Windows.Forms.ComboBox();
            this.labelStopBits = new System.Windows.Forms.Label();
            this.labelDataBits = new System.Windows.Forms.Label();
            this.boxDataBits = new System.Windows.Forms.ComboBox();
            this.boxFraming = new System.Windows.Forms.ComboBox();
            this.tabPageTransactionValues = new System.Windows.Forms.TabPage();
            this.tableLayoutPanel8 = new System.Windows.Forms.TableLayoutPanel();
            this.boxGlobalTransmitTime = new System.Windows.Forms.TextBox();
            this.labelBusyHoldoffTime = new System.Windows.Forms.Label();
            this.labelGlobalTransmitTime = new System.Windows.Forms.Label();
            this.labelBusyCount = new System.Windows.Forms.Label();
            this.boxTransmitDelay = new System.Windows.Forms.TextBox();
            this.boxBusyHoldoffTime = new System.Windows.Forms.TextBox();
            this.labelTransmitDelay = new System.Windows.Forms.Label();
            this.boxResetResponseTime = new System.Windows.Forms.TextBox();
            this.boxBusyCount = new System.Windows.Forms.TextBox();
            this.boxResponseTime = new System.Windows.Forms.TextBox();
            this.labelResetResponseTime = new System.Windows.Forms.Label();
            this.labelTryCount = new System.Windows.Forms.Label();
            this.boxTryCount = new System.Windows.Forms.TextBox();
            this.labelResponseTime = new System.Windows.Forms.Label();
            this.tabPageModem = new System.Windows.Forms.TabPage();
            this.tableLayoutPanel2 = new System.Windows.Forms.TableLayoutPanel();
            this.mLblConnectUsing = new System.Windows.Forms.Label();
            this.mConnectUsing = new System.Windows.Forms.ComboBox();
            this.mLblPhoneNumber = new System.Windows.Forms.Label();
            this.mTbPhoneNumber = new Studio.View.Controls.ExtendedTextBox();
            this.mLblCountryCode = new System.Windows.Forms.Label();
            this.mLblAreaCode = new System.Windows.Forms.Label();
            this.mLblDeviceAddress = new System.Windows.Forms.Label();
            this.mLblLineAddress = new System.Windows.Forms.Label();
            this.mTbCountryCode = new Studio.View.Controls.NumericTextBox();
            this.mTbAreaCode = new Studio.View.Controls.NumericTextBox();
            this.mCBUseCountryAndAreaCode = new System.Windows.Forms.CheckBox();
            this.mDeviceAddressModem = new System.Windows.Forms.NumericUpDown();
            this.mLineAddress = new System.Windows.Forms.ComboBox();
            this.tabPageEthernet = new System.Windows.Forms.TabPage();
            this.tableLayoutPanel3 = new System.Windows.Forms.TableLayoutPanel();
            this.boxBayAddress = new System.Windows.Forms.NumericUpDown();
            this.mLblBayAddressSFTP = new System.Windows.Forms.Label();
            this.boxRelayAddressEth = new System.Windows.Forms.NumericUpDown();
            this.labelRelayAddressEth = new System.Windows.Forms.Label();
            this.mLblFixedPort = new System.Windows.Forms.Label();
            this.mBayAddress = new System.Windows.Forms.ComboBox();
            this.mFixedPort = new System.Windows.Forms.TextBox();
            this.mLblBayAddress = new System.Windows.Forms.Label();
            this.mCBDeviceAttached = new System.Windows.Forms.CheckBox();
            this.mCBFixedPort = new System.Windows.Forms.CheckBox();
            this.mLblIPAddress = new System.Windows.Forms.Label();
            this.mIPAddress = new IPAddressControlLib.IPAddressControl();
            this.tabPageCredentials = new System.Windows.Forms.TabPage();
            this.tableLayoutPanel1 = new System.Windows.Forms.TableLayoutPanel();
            this.mLblCredentialsUsername = new System.Windows.Forms.Label();
            this.mLblCredentialsPassword = new System.Windows.Forms.Label();
            this.mTbCredentialsUsername = new System.Windows.Forms.TextBox();
            this.mTbCredentialsPassword = new System.Windows.Forms.TextBox();
            this.boxPassword = new System.Windows.Forms.TextBox();
            this.labelPassword = new System.Windows.Forms.Label();
            this.labelConnectionName = new System.Windows.Forms.Label();
            this.boxConnectionName = new System.Windows.Forms.TextBox();
            this.tableLayoutPanel = new System.Windows.Forms.TableLayoutPanel();
            this.mLblPort = new System.Windows.Forms.Label();
            this.mTBPort = new Studio.View.Controls.NumericTextBox();
            ((System.ComponentModel.ISupportInitialize)(this.errorProvider)).BeginInit();
            this.panelHints.SuspendLayout();
            this.panelButtons.SuspendLayout();
            this.tableLayoutPanel4.SuspendLayout();
            this.tabControl.SuspendLayout();
            this.tabPageSerial.SuspendLayout();
            this.groupBoxMainSettings.SuspendLayout();
            this.tableLayoutPanel5.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.boxRelayAddress)).BeginInit();
            this.groupBoxFraming.SuspendLayout();
            this.tableLayoutPanel6.SuspendLayout();
            this.tabPageTransactionValues.SuspendLayout();
            this.tableLayoutPanel8.SuspendLayout();
            this.tabPageModem.SuspendLayout();
            this.tableLayoutPanel2.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.mDeviceAddressModem)).BeginInit();
            this.tabPageEthernet.SuspendLayout();
            this.tableLayoutPanel3.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.boxBayAddress)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.boxRelayAddressEth)).BeginInit();
            this.tabPageCredentials.SuspendLayout();
            this.tableLayoutPanel1.SuspendLayout();
            this.tableLayoutPanel.SuspendLayout();
            this.SuspendLayout();
            // 
            // buttonConfigure
            // 
            this.buttonConfigure.Enabled = false;
            this.buttonConfigure.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
            this.buttonConfigure.Location = new System.Drawing.Point(374, 124);
            this.buttonConfigure.Name = "buttonConfigure";
            this.buttonConfigure.Size = new System.Drawing.Size(86, 23);
            this.buttonConfigure.TabIndex = 7;
            this.buttonConfigure.Text = "Configure...";
            this.buttonConfigure.UseVisualStyleBackColor = true;
            // 
            // buttonModems
            // 
            this.buttonModems.Enabled = false;
            this.buttonModems.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
            this.buttonModems.Location = new System.Drawing.Point(374, 40);
            this.buttonModems.Name = "buttonModems";
            this.buttonModems.Size = new System.Drawing.Size(86, 23);
            this.buttonModems.TabIndex = 6;
            this.buttonModems.Text = "Modems...";
            this.buttonModems.UseVisualStyleBackColor = true;
            // 
            // boxConnectTo
            // 
            this.boxConnectTo.Enabled = false;
            this.boxConnectTo.FormattingEnabled = true;
            this.boxConnectTo.Location = new System.Drawing.Point(175, 126);
            this.boxConnectTo.Name = "boxConnectTo";
            this.boxConnectTo.Size = new System.Drawing.Size(170, 21);
            this.boxConnectTo.TabIndex = 5;
            // 
            // boxLineAddress
            // 
            this.boxLineAddress.Enabled = false;
            this.boxLineAddress.FormattingEnabled = true;
            this.boxLineAddress.Location = new System.Drawing.Point(175, 84);
            this.boxLineAddress.Name = "boxLineAddress";
            this.boxLineAddress.Size = new System.Drawing.Size(170, 21);
            this.boxLineAddress.TabIndex = 4;
            // 
            // boxConnectUsing
            // 
            this.boxConnectUsing.Enabled = false;
            this.boxConnectUsing.FormattingEnabled = true;
            this.boxConnectUsing.Location = new System.Drawing.Point(175, 42);
            this.boxConnectUsing.Name = "boxConnectUsing";
            this.boxConnectUsing.Size = new System.Drawing.Size(170, 21);
            this.boxConnectUsing.TabIndex = 3;
            // 
            // labelConnectTo
            // 
            this.labelConnectTo.AutoSize = true;
            this.labelConnectTo.Location = new System.Drawing.Point(38, 129);
            this.labelConnectTo.Name = "labelConnectTo";
            this.labelConnectTo.Size = new System.Drawing.Size(62, 13);
            this.labelConnectTo.TabIndex = 2;
            this.labelConnectTo.Text = "Connect to:";
            // 
            // errorProvider
            // 
            this.errorProvider.BlinkStyle = System.Windows.Forms.ErrorBlinkStyle.AlwaysBlink;
            this.errorProvider.ContainerControl = this;
            // 
            // panelHints
            // 
            this.panelHints.BackColor = System.Drawing.SystemColors.Window;
            this.tableLayoutPanel.SetColumnSpan(this.panelHints, 4);
            this.panelHints.Controls.Add(this.labelHint1);
            this.panelHints.Dock = System.Windows.Forms.DockStyle.Fill;
            this.panelHints.Location = new System.Drawing.Point(0, 0);
            this.panelHints.Margin = new System.Windows.Forms.Padding(0);
            this.panelHints.Name = "panelHints";
            this.panelHints.Size = new System.Drawing.Size(533, 50);
            this.panelHints.TabIndex = 0;
            // 
            // labelHint1
            // 
            this.labelHint1.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.labelHint1.Font = new System.Drawing.Font("Tahoma", 8.25F);
            this.labelHint1.Location = new System.Drawing.Point(6, 0);
            this.labelHint1.Name = "labelHint1";
            this.labelHint1.Size = new System.Drawing.Size(521, 50);
            this.labelHint1.TabIndex = 0;
            this.labelHint1.Text = "To modify the connection, set all of its parameters, then click OK.";
            this.labelHint1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // panelButtons
            // 
            this.tableLayoutPanel.SetColumnSpan(this.panelButtons, 4);
            this.panelButtons.Controls.Add(this.tableLayoutPanel4);
            this.panelButtons.Dock = System.Windows.Forms.DockStyle.Fill;
            this.panelButtons.Location = new System.Drawing.Point(3, 367);
            this.panelButtons.Name = "panelButtons";
            this.panelButtons.Size = new System.Drawing.Size(527, 30);
            this.panelButtons.TabIndex = 2;
            // 
            // tableLayoutPanel4
            // 
            this.tableLayoutPanel4.ColumnCount = 4;
            this.tableLayoutPanel4.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle());
            this.tableLayoutPanel4.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100F));
            this.tableLayoutPanel4.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle());
            this.tableLayoutPanel4.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle());
            this.tableLayoutPanel4.Controls.Add(this.buttonCancel, 3, 0);
            this.tableLayoutPanel4.Controls.Add(this.buttonHelp, 0, 0);
            this.tableLayoutPanel4.Controls.Add(this.buttonOK, 2, 0);
            this.tableLayoutPanel4.Dock = System.Windows.Forms.DockStyle.Fill;
            this.tableLayoutPanel4.Location = new System.Drawing.Point(0, 0);
            this.tableLayoutPanel4.Name = "tableLayoutPanel4";
            this.tableLayoutPanel4.RowCount = 1;
            this.tableLayoutPanel4.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100F));
            this.tableLayoutPanel4.Size = new System.Drawing.Size(527, 30);
            this.tableLayoutPanel4.TabIndex = 15;
            // 
            // buttonCancel
            // 
            this.buttonCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            this.buttonCancel.Location = new System.Drawing.Point(449, 3);
            this.buttonCancel.Name = "buttonCancel";
            this.buttonCancel.Size = new System.Drawing.Size(75, 23);
            this.buttonCancel.TabIndex = 103;
            this.buttonCancel.Text = "Cancel";
            this.buttonCancel.UseVisualStyleBackColor = true;
            // 
            // buttonHelp
            // 
            this.buttonHelp.Enabled = false;
            this.buttonHelp.Location = new System.Drawing.Point(3, 3);
            this.buttonHelp.Name = "buttonHelp";
            this.buttonHelp.Size = new System.Drawing.Size(75, 23);
            this.buttonHelp.TabIndex = 101;
            this.buttonHelp.Text = "&Help";
            this.buttonHelp.UseVisualStyleBackColor = true;
            this.buttonHelp.Visible = false;
            // 
            // buttonOK
            // 
            this.buttonOK.DialogResult = System.Windows.Forms.DialogResult.OK;
            this.buttonOK.Location = new System.Drawing.Point(368, 3);
            this.buttonOK.Name = "buttonOK";
            this.buttonOK.Size = new System.Drawing.Size(75, 23);
            this.buttonOK.TabIndex = 102;
            this.buttonOK.Text = "OK";
            this.buttonOK.UseVisualStyleBackColor = true;
            this.buttonOK.Click += new System.EventHandler(this.buttonOK_Click);
            // 
            // tabControl
            // 
            this.tableLayoutPanel.SetColumnSpan(this.tabControl, 4);
            this.tabControl.Controls.Add(this.tabPageSerial);
            this.tabControl.Controls.Add(this.tabPageTransactionValues);
            this.tabControl.Controls.Add(this.tabPageModem);
            this.tabControl.Controls.Add(this.tabPageEthernet);
            this.tabControl.Controls.Add(this.tabPageCredentials);
            this.tabControl.Dock = System.Windows.Forms.DockStyle.Fill;
            this.tabControl.Font = new System.Drawing.Font("Tahoma", 8.25F);
            this.tabControl.Location = new System.Drawing.Point(3, 107);
            this.tabControl.Name = "tabControl";
            this.tabControl.SelectedIndex = 0;
            this.tabControl.Size = new System.Drawing.Size(527, 254);
            this.tabControl.TabIndex = 5;
            this.tabControl.TabStop = false;
            // 
            // tabPageSerial
            // 
            this.tabPageSerial.Controls.Add(this.groupBoxMainSettings);
            this.tabPageSerial.Controls.Add(this.groupBoxFraming);
            this.tabPageSerial.Location = new System.Drawing.Point(4, 22);
            this.tabPageSerial.Name = "tabPageSerial";
            this.tabPageSerial.Padding = new System.Windows.Forms.Padding(3);
            this.tabPageSerial.Size = new System.Drawing.Size(519, 228);
            this.tabPageSerial.TabIndex = 0;
            this.tabPageSerial.Text = "Serial";
            this.tabPageSerial.UseVisualStyleBackColor = true;
            // 
            // groupBoxMainSettings
            // 
            this.groupBoxMainSettings.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left)));
            this.groupBoxMainSettings.Controls.Add(this.tableLayoutPanel5);
            this.groupBoxMainSettings.ForeColor = System.Drawing.SystemColors.ControlText;
            this.groupBoxMainSettings.Location = new System.Drawing.Point(6, 3);
            this.groupBoxMainSettings.Name = "groupBoxMainSettings";
            this.groupBoxMainSettings.Size = new System.Drawing.Size(253, 203);
            this.groupBoxMainSettings.TabIndex = 0;
            this.groupBoxMainSettings.TabStop = false;
            this.groupBoxMainSettings.Text = " Main Settings ";
            // 
            // tableLayoutPanel5
            // 
            this.tableLayoutPanel5.ColumnCount = 2;
            this.tableLayoutPanel5.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 150F));
            this.tableLayoutPanel5.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100F));
            this.tableLayoutPanel5.Controls.Add(this.labelComPort, 0, 0);
            this.tableLayoutPanel5.Controls.Add(this.checkRTSOnSend, 0, 4);
            this.tableLayoutPanel5.Controls.Add(this.labelBaudRate, 0, 2);
            this.tableLayoutPanel5.Controls.Add(this.boxComPort, 1, 0);
            this.tableLayoutPanel5.Controls.Add(this.boxRelayAddress, 1, 1);
            this.tableLayoutPanel5.Controls.Add(this.labelRelayAddress, 0, 1);
            this.tableLayoutPanel5.Controls.Add(this.boxBaudRate, 1, 2);
            this.tableLayoutPanel5.Controls.Add(this.checkDTR, 0, 6);
            this.tableLayoutPanel5.Controls.Add(this.checkRTS, 0, 5);
            this.tableLayoutPanel5.Dock = System.Windows.Forms.DockStyle.Fill;
            this.tableLayoutPanel5.Location = new System.Drawing.Point(3, 17);
            this.tableLayoutPanel5.Name = "tableLayoutPanel5";
            this.tableLayoutPanel5.RowCount = 8;
            this.tableLayoutPanel5.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.tableLayoutPanel5.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.tableLayoutPanel5.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.tableLayoutPanel5.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 4F));
            this.tableLayoutPanel5.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.tableLayoutPanel5.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.tableLayoutPanel5.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.tableLayoutPanel5.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100F));
            this.tableLayoutPanel5.Size = new System.Drawing.Size(247, 183);
            this.tableLayoutPanel5.TabIndex = 6;
            // 
            // labelComPort
            // 
            this.labelComPort.AutoSize = true;
            this.labelComPort.Dock = System.Windows.Forms.DockStyle.Fill;
            this.labelComPort.Location = new System.Drawing.Point(13, 0);
            this.labelComPort.Margin = new System.Windows.Forms.Padding(13, 0, 3, 0);
            this.labelComPort.Name = "labelComPort";
            this.labelComPort.Size = new System.Drawing.Size(134, 27);
            this.labelComPort.TabIndex = 0;
            this.labelComPort.Text = "COM Port:";
            this.labelComPort.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // checkRTSOnSend
            // 
            this.checkRTSOnSend.AutoSize = true;
            this.tableLayoutPanel5.SetColumnSpan(this.checkRTSOnSend, 2);
            this.checkRTSOnSend.Location = new System.Drawing.Point(23, 88);
            this.checkRTSOnSend.Margin = new System.Windows.Forms.Padding(23, 3, 3, 3);
            this.checkRTSOnSend.Name = "checkRTSOnSend";
            this.checkRTSOnSend.Size = new System.Drawing.Size(163, 17);
            this.checkRTSOnSend.TabIndex = 6;
            this.checkRTSOnSend.Text = "Activate RTS Signal On Send";
            this.checkRTSOnSend.UseVisualStyleBackColor = true;
            this.checkRTSOnSend.CheckedChanged += new System.EventHandler(this.checkRTSOnSend_CheckedChanged);
            // 
            // labelBaudRate
            // 
            this.labelBaudRate.AutoSize = true;
            this.labelBaudRate.Dock = System.Windows.Forms.DockStyle.Fill;
            this.labelBaudRate.Location = new System.Drawing.Point(13, 54);
            this.labelBaudRate.Margin = new System.Windows.Forms.Padding(13, 0, 3, 0);
            this.labelBaudRate.Name = "labelBaudRate";
            this.labelBaudRate.Size = new System.Drawing.Size(134, 27);
            this.labelBaudRate.TabIndex = 4;
            this.labelBaudRate.Text = "Baud Rate:";
            this.labelBaudRate.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // boxComPort
            // 
            this.boxComPort.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.boxComPort.FormattingEnabled = true;
            this.boxComPort.Items.AddRange(new object[] {
            "COM1",
            "COM2"});
            this.boxComPort.Location = new System.Drawing.Point(153, 3);
            this.boxComPort.Name = "boxComPort";
            this.boxComPort.Size = new System.Drawing.Size(76, 21);
            this.boxComPort.TabIndex = 1;
            // 
            // boxRelayAddress
            // 
            this.boxRelayAddress.Location = new System.Drawing.Point(153, 30);
            this.boxRelayAddress.Maximum = new decimal(new int[] {
            254,
            0,
            0,
            0});
            this.boxRelayAddress.Minimum = new decimal(new int[] {
            1,
            0,
            0,
            0});
            this.boxRelayAddress.Name = "boxRelayAddress";
            this.boxRelayAddress.Size = new System.Drawing.Size(76, 21);
            this.boxRelayAddress.TabIndex = 3;
            this.boxRelayAddress.Value = new decimal(new int[] {
            1,
            0,
            0,
            0});
            // 
            // labelRelayAddress
            // 
            this.labelRelayAddress.AutoSize = true;
            this.labelRelayAddress.Dock = System.Windows.Forms.DockStyle.Fill;
            this.labelRelayAddress.Location = new System.Drawing.Point(13, 27);
            this.labelRelayAddress.Margin = new System.Windows.Forms.Padding(13, 0, 3, 0);
            this.labelRelayAddress.Name = "labelRelayAddress";
            this.labelRelayAddress.Size = new System.Drawing.Size(134, 27);
            this.labelRelayAddress.TabIndex = 2;
            this.labelRelayAddress.Text = "Device Address:";
            this.labelRelayAddress.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // boxBaudRate
            // 
            this.boxBaudRate.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.boxBaudRate.FormattingEnabled = true;
            this.boxBaudRate.Items.AddRange(new object[] {
            "115200",
            "57600",
            "38400",
            "19200",
            "9600",
            "4800",
            "2400",
            "1200",
            "600",
            "300"});
            this.boxBaudRate.Location = new System.Drawing.Point(153, 57);
            this.boxBaudRate.Name = "boxBaudRate";
            this.boxBaudRate.Size = new System.Drawing.Size(76, 21);
            this.boxBaudRate.TabIndex = 5;
            // 
            // checkDTR
            // 
            this.checkDTR.AutoSize = true;
            this.tableLayoutPanel5.SetColumnSpan(this.checkDTR, 2);
            this.checkDTR.Location = new System.Drawing.Point(23, 134);
            this.checkDTR.Margin = new System.Windows.Forms.Padding(23, 3, 3, 3);
            this.checkDTR.Name = "checkDTR";
            this.checkDTR.Size = new System.Drawing.Size(120, 17);
            this.checkDTR.TabIndex = 8;
            this.checkDTR.Text = "Activate DTR Signal";
            this.checkDTR.UseVisualStyleBackColor = true;
            // 
            // checkRTS
            // 
            this.checkRTS.AutoSize = true;
            this.tableLayoutPanel5.SetColumnSpan(this.checkRTS, 2);
            this.checkRTS.Location = new System.Drawing.Point(23, 111);
            this.checkRTS.Margin = new System.Windows.Forms.Padding(23, 3, 3, 3);
            this.checkRTS.Name = "checkRTS";
            this.checkRTS.Size = new System.Drawing.Size(119, 17);
            this.checkRTS.TabIndex = 7;
            this.checkRTS.Text = "Activate RTS Signal";
            this.checkRTS.UseVisualStyleBackColor = true;
            // 
            // groupBoxFraming
            // 
            this.groupBoxFraming.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left)));
            this.groupBoxFraming.Controls.Add(this.tableLayoutPanel6);
            this.groupBoxFraming.ForeColor = System.Drawing.SystemColors.ControlText;
            this.groupBoxFraming.Location = new System.Drawing.Point(261, 3);
            this.groupBoxFraming.Name = "groupBoxFraming";
            this.groupBoxFraming.Size = new System.Drawing.Size(253, 203);
            this.groupBoxFraming.TabIndex = 1;
            this.groupBoxFraming.TabStop = false;
            this.groupBoxFraming.Text = " Framing ";
            // 
            // tableLayoutPanel6
            // 
            this.tableLayoutPanel6.ColumnCount = 2;
            this.tableLayoutPanel6.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 150F));
            this.tableLayoutPanel6.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100F));
            this.tableLayoutPanel6.Controls.Add(this.labelFraming, 0, 0);
            this.tableLayoutPanel6.Controls.Add(this.labelParity, 0, 1);
            this.tableLayoutPanel6.Controls.Add(this.boxStopBits, 1, 3);
            this.tableLayoutPanel6.Controls.Add(this.boxParity, 1, 1);
            this.tableLayoutPanel6.Controls.Add(this.labelStopBits, 0, 3);
            this.tableLayoutPanel6.Controls.Add(this.labelDataBits, 0, 2);
            this.tableLayoutPanel6.Controls.Add(this.boxDataBits, 1, 2);
            this.tableLayoutPanel6.Controls.Add(this.boxFraming, 1, 0);
            this.tableLayoutPanel6.Dock = System.Windows.Forms.DockStyle.Fill;
            this.tableLayoutPanel6.Location = new System.Drawing.Point(3, 17);
            this.tableLayoutPanel6.Name = "tableLayoutPanel6";
            this.tableLayoutPanel6.RowCount = 5;
            this.tableLayoutPanel6.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.tableLayoutPanel6.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.tableLayoutPanel6.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.tableLayoutPanel6.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.tableLayoutPanel6.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100F));
            this.tableLayoutPanel6.Size = new System.Drawing.Size(247, 183);
            this.tableLayoutPanel6.TabIndex = 6;
            // 
            // labelFraming
            // 
            this.labelFraming.AutoSize = true;
            this.labelFraming.Dock = System.Windows.Forms.DockStyle.Fill;
            this.labelFraming.Location = new System.Drawing.Point(13, 0);
            this.labelFraming.Margin = new System.Windows.Forms.Padding(13, 0, 3, 0);
            this.labelFraming.Name = "labelFraming";
            this.labelFraming.Size = new System.Drawing.Size(134, 27);
            this.labelFraming.TabIndex = 9;
            this.labelFraming.Text = "Framing:";
            this.labelFraming.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // labelParity
            // 
            this.labelParity.AutoSize = true;
            this.labelParity.Dock = System.Windows.Forms.DockStyle.Fill;
            this.labelParity.Location = new System.Drawing.Point(13, 27);
            this.labelParity.Margin = new System.Windows.Forms.Padding(13, 0, 3, 0);
            this.labelParity.Name = "labelParity";
            this.labelParity.Size = new System.Drawing.Size(134, 27);
            this.labelParity.TabIndex = 11;
            this.labelParity.Text = "Parity:";
            this.labelParity.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // boxStopBits
            // 
            this.boxStopBits.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.boxStopBits.FormattingEnabled = true;
            this.boxStopBits.Items.AddRange(new object[] {
            "1 bit",
            "2 bits"});
            this.boxStopBits.Location = new System.Drawing.Point(153, 84);
            this.boxStopBits.Name = "boxStopBits";
            this.boxStopBits.Size = new System.Drawing.Size(76, 21);
            this.boxStopBits.TabIndex = 16;
            // 
            // boxParity
            // 
            this.boxParity.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.boxParity.FormattingEnabled = true;
            this.boxParity.Items.AddRange(new object[] {
            "None",
            "Odd",
            "Even"});
            this.boxParity.Location = new System.Drawing.Point(153, 30);
            this.boxParity.Name = "boxParity";
            this.boxParity.Size = new System.Drawing.Size(76, 21);
            this.boxParity.TabIndex = 12;
            // 
            // labelStopBits
            // 
            this.labelStopBits.AutoSize = true;
            this.labelStopBits.Dock = System.Windows.Forms.DockStyle.Fill;
            this.labelStopBits.Location = new System.Drawing.Point(13, 81);
            this.labelStopBits.Margin = new System.Windows.Forms.Padding(13, 0, 3, 0);
            this.labelStopBits.Name = "labelStopBits";
            this.labelStopBits.Size = new System.Drawing.Size(134, 27);
            this.labelStopBits.TabIndex = 15;
            this.labelStopBits.Text = "Stop Bits:";
            this.labelStopBits.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // labelDataBits
            // 
            this.labelDataBits.AutoSize = true;
            this.labelDataBits.Dock = System.Windows.Forms.DockStyle.Fill;
            this.labelDataBits.Location = new System.Drawing.Point(13, 54);
            this.labelDataBits.Margin = new System.Windows.Forms.Padding(13, 0, 3, 0);
            this.labelDataBits.Name = "labelDataBits";
            this.labelDataBits.Size = new System.Drawing.Size(134, 27);
            this.labelDataBits.TabIndex = 13;
            this.labelDataBits.Text = "CurrentData Bits:";
            this.labelDataBits.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // boxDataBits
            // 
            this.boxDataBits.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.boxDataBits.FormattingEnabled = true;
            this.boxDataBits.Items.AddRange(new object[] {
            "7 bits",
            "8 bits"});
            this.boxDataBits.Location = new System.Drawing.Point(153, 57);
            this.boxDataBits.Name = "boxDataBits";
            this.boxDataBits.Size = new System.Drawing.Size(76, 21);
            this.boxDataBits.TabIndex = 14;
            // 
            // boxFraming
            // 
            this.boxFraming.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.boxFraming.FormattingEnabled = true;
            this.boxFraming.Items.AddRange(new object[] {
            "10 bits",
            "11 bits"});
            this.boxFraming.Location = new System.Drawing.Point(153, 3);
            this.boxFraming.Name = "boxFraming";
            this.boxFraming.Size = new System.Drawing.Size(76, 21);
            this.boxFraming.TabIndex = 10;
            this.boxFraming.SelectedIndexChanged += new System.EventHandler(this.boxFraming_SelectedIndexChanged);
            // 
            // tabPageTransactionValues
            // 
            this.tabPageTransactionValues.Controls.Add(this.tableLayoutPanel8);
            this.tabPageTransactionValues.Location = new System.Drawing.Point(4, 22);
            this.tabPageTransactionValues.Name = "tabPageTransactionValues";
            this.tabPageTransactionValues.Padding = new System.Windows.Forms.Padding(3);
            this.tabPageTransactionValues.Size = new System.Drawing.Size(519, 228);
            this.tabPageTransactionValues.TabIndex = 2;
            this.tabPageTransactionValues.Text = "Transaction Values";
            this.tabPageTransactionValues.UseVisualStyleBackColor = true;
            // 
            // tableLayoutPanel8
            // 
            this.tableLayoutPanel8.Anchor = System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right;
            this.tableLayoutPanel8.ColumnCount = 2;
            this.tableLayoutPanel8.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle());
            this.tableLayoutPanel8.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100F));
            this.tableLayoutPanel8.Controls.Add(this.boxGlobalTransmitTime, 1, 6);
            this.tableLayoutPanel8.Controls.Add(this.labelBusyHoldoffTime, 0, 0);
            this.tableLayoutPanel8.Controls.Add(this.labelGlobalTransmitTime, 0, 6);
            this.tableLayoutPanel8.Controls.Add(this.labelBusyCount, 0, 1);
            this.tableLayoutPanel8.Controls.Add(this.boxTransmitDelay, 1, 5);
            this.tableLayoutPanel8.Controls.Add(this.boxBusyHoldoffTime, 1, 0);
            this.tableLayoutPanel8.Controls.Add(this.labelTransmitDelay, 0, 5);
            this.tableLayoutPanel8.Controls.Add(this.boxResetResponseTime, 1, 2);
            this.tableLayoutPanel8.Controls.Add(this.boxBusyCount, 1, 1);
            this.tableLayoutPanel8.Controls.Add(this.boxResponseTime, 1, 3);
            this.tableLayoutPanel8.Controls.Add(this.labelResetResponseTime, 0, 2);
            this.tableLayoutPanel8.Controls.Add(this.labelTryCount, 0, 4);
            this.tableLayoutPanel8.Controls.Add(this.boxTryCount, 1, 4);
            this.tableLayoutPanel8.Controls.Add(this.labelResponseTime, 0, 3);
            this.tableLayoutPanel8.Location = new System.Drawing.Point(13, 16);
            this.tableLayoutPanel8.Name = "tableLayoutPanel8";
            this.tableLayoutPanel8.RowCount = 8;
            this.tableLayoutPanel8.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.tableLayoutPanel8.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.tableLayoutPanel8.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.tableLayoutPanel8.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.tableLayoutPanel8.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.tableLayoutPanel8.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.tableLayoutPanel8.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.tableLayoutPanel8.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100F));
            this.tableLayoutPanel8.Size = new System.Drawing.Size(393, 206);
            this.tableLayoutPanel8.TabIndex = 2;
            // 
            // boxGlobalTransmitTime
            // 
            this.boxGlobalTransmitTime.Anchor = System.Windows.Forms.AnchorStyles.Left;
            this.boxGlobalTransmitTime.Font = new System.Drawing.Font("Tahoma", 8.25F);
            this.boxGlobalTransmitTime.Location = new System.Drawing.Point(147, 152);
            this.boxGlobalTransmitTime.Margin = new System.Windows.Forms.Padding(3, 2, 3, 2);
            this.boxGlobalTransmitTime.MaxLength = 5;
            this.boxGlobalTransmitTime.Name = "boxGlobalTransmitTime";
            this.boxGlobalTransmitTime.Size = new System.Drawing.Size(85, 21);
            this.boxGlobalTransmitTime.TabIndex = 18;
            this.boxGlobalTransmitTime.TextChanged += new System.EventHandler(this.boxesTransactionValues_TextChanged);
            this.boxGlobalTransmitTime.KeyDown += new System.Windows.Forms.KeyEventHandler(this.OnKeyDown);
            this.boxGlobalTransmitTime.KeyPress += new System.Windows.Forms.KeyPressEventHandler(this.OnNumberKeyPressed);
            this.boxGlobalTransmitTime.Leave += new System.EventHandler(this.BoxLeave);
            this.boxGlobalTransmitTime.MouseDown += new System.Windows.Forms.MouseEventHandler(this.OnMouseDown);
            // 
            // labelBusyHoldoffTime
            // 
            this.labelBusyHoldoffTime.AutoSize = true;
            this.labelBusyHoldoffTime.Dock = System.Windows.Forms.DockStyle.Fill;
            this.labelBusyHoldoffTime.Font = new System.Drawing.Font("Tahoma", 8.25F);
            this.labelBusyHoldoffTime.Location = new System.Drawing.Point(3, 0);
            this.labelBusyHoldoffTime.Name = "labelBusyHoldoffTime";
            this.labelBusyHoldoffTime.Size = new System.Drawing.Size(138, 25);
            this.labelBusyHoldoffTime.TabIndex = 5;
            this.labelBusyHoldoffTime.Text = "Busy holdoff time (UnitMS):";
            this.labelBusyHoldoffTime.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // labelGlobalTransmitTime
            // 
            this.labelGlobalTransmitTime.AutoSize = true;
            this.labelGlobalTransmitTime.Dock = System.Windows.Forms.DockStyle.Fill;
            this.labelGlobalTransmitTime.Font = new System.Drawing.Font("Tahoma", 8.25F);
            this.labelGlobalTransmitTime.Location = new System.Drawing.Point(3, 150);
            this.labelGlobalTransmitTime.Name = "labelGlobalTransmitTime";
            this.labelGlobalTransmitTime.Size = new System.Drawing.Size(138, 25);
            this.labelGlobalTransmitTime.TabIndex = 17;
            this.labelGlobalTransmitTime.Text = "Global transmit time:";
            this.labelGlobalTransmitTime.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // labelBusyCount
            // 
            this.labelBusyCount.AutoSize = true;
            this.labelBusyCount.Dock = System.Windows.Forms.DockStyle.Fill;
            this.labelBusyCount.Font = new System.Drawing.Font("Tahoma", 8.25F);
            this.labelBusyCount.Location = new System.Drawing.Point(3, 25);
            this.labelBusyCount.Name = "labelBusyCount";
            this.labelBusyCount.Size = new System.Drawing.Size(138, 25);
            this.labelBusyCount.TabIndex = 7;
            this.labelBusyCount.Text = "Busy count:";
            this.labelBusyCount.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // boxTransmitDelay
            // 
            this.boxTransmitDelay.Anchor = System.Windows.Forms.AnchorStyles.Left;
            this.boxTransmitDelay.Font = new System.Drawing.Font("Tahoma", 8.25F);
            this.boxTransmitDelay.Location = new System.Drawing.Point(147, 127);
            this.boxTransmitDelay.Margin = new System.Windows.Forms.Padding(3, 2, 3, 2);
            this.boxTransmitDelay.MaxLength = 5;
            this.boxTransmitDelay.Name = "boxTransmitDelay";
            this.boxTransmitDelay.Size = new System.Drawing.Size(85, 21);
            this.boxTransmitDelay.TabIndex = 16;
            this.boxTransmitDelay.TextChanged += new System.EventHandler(this.boxesTransactionValues_TextChanged);
            this.boxTransmitDelay.KeyDown += new System.Windows.Forms.KeyEventHandler(this.OnKeyDown);
            this.boxTransmitDelay.KeyPress += new System.Windows.Forms.KeyPressEventHandler(this.OnNumberKeyPressed);
            this.boxTransmitDelay.Leave += new System.EventHandler(this.BoxLeave);
            this.boxTransmitDelay.MouseDown += new System.Windows.Forms.MouseEventHandler(this.OnMouseDown);
            // 
            // boxBusyHoldoffTime
            // 
            this.boxBusyHoldoffTime.Anchor = System.Windows.Forms.AnchorStyles.Left;
            this.boxBusyHoldoffTime.Font = new System.Drawing.Font("Tahoma", 8.25F);
            this.boxBusyHoldoffTime.Location = new System.Drawing.Point(147, 2);
            this.boxBusyHoldoffTime.Margin = new System.Windows.Forms.Padding(3, 2, 3, 2);
            this.boxBusyHoldoffTime.MaxLength = 5;
            this.boxBusyHoldoffTime.Name = "boxBusyHoldoffTime";
            this.boxBusyHoldoffTime.Size = new System.Drawing.Size(85, 21);
            this.boxBusyHoldoffTime.TabIndex = 6;
            this.boxBusyHoldoffTime.TextChanged += new System.EventHandler(this.boxesTransactionValues_TextChanged);
            this.boxBusyHoldoffTime.KeyDown += new System.Windows.Forms.KeyEventHandler(this.OnKeyDown);
            this.boxBusyHoldoffTime.KeyPress += new System.Windows.Forms.KeyPressEventHandler(this.OnNumberKeyPressed);
            this.boxBusyHoldoffTime.Leave += new System.EventHandler(this.BoxLeave);
            this.boxBusyHoldoffTime.MouseDown += new System.Windows.Forms.MouseEventHandler(this.OnMouseDown);
            // 
            // labelTransmitDelay
            // 
            this.labelTransmitDelay.AutoSize = true;
            this.labelTransmitDelay.Dock = System.Windows.Forms.DockStyle.Fill;
            this.labelTransmitDelay.Font = new System.Drawing.Font("Tahoma", 8.25F);
            this.labelTransmitDelay.Location = new System.Drawing.Point(3, 125);
            this.labelTransmitDelay.Name = "labelTransmitDelay";
            this.labelTransmitDelay.Size = new System.Drawing.Size(138, 25);
            this.labelTransmitDelay.TabIndex = 15;
            this.labelTransmitDelay.Text = "Transmit delay (UnitMS):";
            this.labelTransmitDelay.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // boxResetResponseTime
            // 
            this.boxResetResponseTime.Anchor = System.Windows.Forms.AnchorStyles.Left;
            this.boxResetResponseTime.Font = new System.Drawing.Font("Tahoma", 8.25F);
            this.boxResetResponseTime.Location = new System.Drawing.Point(147, 52);
            this.boxResetResponseTime.Margin = new System.Windows.Forms.Padding(3, 2, 3, 2);
            this.boxResetResponseTime.MaxLength = 5;
            this.boxResetResponseTime.Name = "boxResetResponseTime";
            this.boxResetResponseTime.Size = new System.Drawing.Size(85, 21);
            this.boxResetResponseTime.TabIndex = 10;
            this.boxResetResponseTime.TextChanged += new System.EventHandler(this.boxesTransactionValues_TextChanged);
            this.boxResetResponseTime.KeyDown += new System.Windows.Forms.KeyEventHandler(this.OnKeyDown);
            this.boxResetResponseTime.KeyPress += new System.Windows.Forms.KeyPressEventHandler(this.OnNumberKeyPressed);
            this.boxResetResponseTime.Leave += new System.EventHandler(this.BoxLeave);
            this.boxResetResponseTime.MouseDown += new System.Windows.Forms.MouseEventHandler(this.OnMouseDown);
            // 
            // boxBusyCount
            // 
            this.boxBusyCount.Anchor = System.Windows.Forms.AnchorStyles.Left;
            this.boxBusyCount.Font = new System.Drawing.Font("Tahoma", 8.25F);
            this.boxBusyCount.Location = new System.Drawing.Point(147, 27);
            this.boxBusyCount.Margin = new System.Windows.Forms.Padding(3, 2, 3, 2);
            this.boxBusyCount.MaxLength = 5;
            this.boxBusyCount.Name = "boxBusyCount";
            this.boxBusyCount.Size = new System.Drawing.Size(85, 21);
            this.boxBusyCount.TabIndex = 8;
            this.boxBusyCount.TextChanged += new System.EventHandler(this.boxesTransactionValues_TextChanged);
            this.boxBusyCount.KeyDown += new System.Windows.Forms.KeyEventHandler(this.OnKeyDown);
            this.boxBusyCount.KeyPress += new System.Windows.Forms.KeyPressEventHandler(this.OnNumberKeyPressed);
            this.boxBusyCount.Leave += new System.EventHandler(this.BoxLeave);
            this.boxBusyCount.MouseDown += new System.Windows.Forms.MouseEventHandler(this.OnMouseDown);
            // 
            // boxResponseTime
            // 
            this.boxResponseTime.Anchor = System.Windows.Forms.AnchorStyles.Left;
            this.boxResponseTime.Font = new System.Drawing.Font("Tahoma", 8.25F);
            this.boxResponseTime.Location = new System.Drawing.Point(147, 77);
            this.boxResponseTime.Margin = new System.Windows.Forms.Padding(3, 2, 3, 2);
            this.boxResponseTime.MaxLength = 5;
            this.boxResponseTime.Name = "boxResponseTime";
            this.boxResponseTime.Size = new System.Drawing.Size(85, 21);
            this.boxResponseTime.TabIndex = 12;
            this.boxResponseTime.TextChanged += new System.EventHandler(this.boxesTransactionValues_TextChanged);
            this.boxResponseTime.KeyDown += new System.Windows.Forms.KeyEventHandler(this.OnKeyDown);
            this.boxResponseTime.KeyPress += new System.Windows.Forms.KeyPressEventHandler(this.OnNumberKeyPressed);
            this.boxResponseTime.Leave += new System.EventHandler(this.BoxLeave);
            this.boxResponseTime.MouseDown += new System.Windows.Forms.MouseEventHandler(this.OnMouseDown);
            // 
            // labelResetResponseTime
            // 
            this.labelResetResponseTime.AutoSize = true;
            this.labelResetResponseTime.Dock = System.Windows.Forms.DockStyle.Fill;
            this.labelResetResponseTime.Font = new System.Drawing.Font("Tahoma", 8.25F);
            this.labelResetResponseTime.Location = new System.Drawing.Point(3, 50);
            this.labelResetResponseTime.Name = "labelResetResponseTime";
            this.labelResetResponseTime.Size = new System.Drawing.Size(138, 25);
            this.labelResetResponseTime.TabIndex = 9;
            this.labelResetResponseTime.Text = "Reset response time:";
            this.labelResetResponseTime.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // labelTryCount
            // 
            this.labelTryCount.AutoSize = true;
            this.labelTryCount.Dock = System.Windows.Forms.DockStyle.Fill;
            this.labelTryCount.Font = new System.Drawing.Font("Tahoma", 8.25F);
            this.labelTryCount.Location = new System.Drawing.Point(3, 100);
            this.labelTryCount.Name = "labelTryCount";
            this.labelTryCount.Size = new System.Drawing.Size(138, 25);
            this.labelTryCount.TabIndex = 13;
            this.labelTryCount.Text = "Try count:";
            this.labelTryCount.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // boxTryCount
            // 
            this.boxTryCount.Anchor = System.Windows.Forms.AnchorStyles.Left;
            this.boxTryCount.Font = new System.Drawing.Font("Tahoma", 8.25F);
            this.boxTryCount.Location = new System.Drawing.Point(147, 102);
            this.boxTryCount.Margin = new System.Windows.Forms.Padding(3, 2, 3, 2);
            this.boxTryCount.MaxLength = 5;
            this.boxTryCount.Name = "boxTryCount";
            this.boxTryCount.Size = new System.Drawing.Size(85, 21);
            this.boxTryCount.TabIndex = 14;
            this.boxTryCount.TextChanged += new System.EventHandler(this.boxesTransactionValues_TextChanged);
            this.boxTryCount.KeyDown += new System.Windows.Forms.KeyEventHandler(this.OnKeyDown);
            this.boxTryCount.KeyPress += new System.Windows.Forms.KeyPressEventHandler(this.OnNumberKeyPressed);
            this.boxTryCount.Leave += new System.EventHandler(this.BoxLeave);
            this.boxTryCount.MouseDown += new System.Windows.Forms.MouseEventHandler(this.OnMouseDown);
            // 
            // labelResponseTime
            // 
            this.labelResponseTime.AutoSize = true;
            this.labelResponseTime.Dock = System.Windows.Forms.DockStyle.Fill;
            this.labelResponseTime.Font = new System.Drawing.Font("Tahoma", 8.25F);
            this.labelResponseTime.Location = new System.Drawing.Point(3, 75);
            this.labelResponseTime.Name = "labelResponseTime";
            this.labelResponseTime.Size = new System.Drawing.Size(138, 25);
            this.labelResponseTime.TabIndex = 11;
            this.labelResponseTime.Text = "Response time (UnitMS):";
            this.labelResponseTime.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // tabPageModem
            // 
            this.tabPageModem.Controls.Add(this.tableLayoutPanel2);
            this.tabPageModem.Location = new System.Drawing.Point(4, 22);
            this.tabPageModem.Name = "tabPageModem";
            this.tabPageModem.Padding = new System.Windows.Forms.Padding(3);
            this.tabPageModem.Size = new System.Drawing.Size(519, 228);
            this.tabPageModem.TabIndex = 3;
            this.tabPageModem.Text = "Modem";
            this.tabPageModem.UseVisualStyleBackColor = true;
            // 
            // tableLayoutPanel2
            // 
            this.tableLayoutPanel2.ColumnCount = 3;
            this.tableLayoutPanel2.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 7F));
            this.tableLayoutPanel2.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle());
            this.tableLayoutPanel2.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle());
            this.tableLayoutPanel2.Controls.Add(this.mLblConnectUsing, 1, 1);
            this.tableLayoutPanel2.Controls.Add(this.mConnectUsing, 2, 1);
            this.tableLayoutPanel2.Controls.Add(this.mLblPhoneNumber, 1, 4);
            this.tableLayoutPanel2.Controls.Add(this.mTbPhoneNumber, 2, 4);
            this.tableLayoutPanel2.Controls.Add(this.mLblCountryCode, 1, 2);
            this.tableLayoutPanel2.Controls.Add(this.mLblAreaCode, 1, 3);
            this.tableLayoutPanel2.Controls.Add(this.mLblDeviceAddress, 1, 5);
            this.tableLayoutPanel2.Controls.Add(this.mLblLineAddress, 1, 6);
            this.tableLayoutPanel2.Controls.Add(this.mTbCountryCode, 2, 2);
            this.tableLayoutPanel2.Controls.Add(this.mTbAreaCode, 2, 3);
            this.tableLayoutPanel2.Controls.Add(this.mCBUseCountryAndAreaCode, 1, 7);
            this.tableLayoutPanel2.Controls.Add(this.mDeviceAddressModem, 2, 5);
            this.tableLayoutPanel2.Controls.Add(this.mLineAddress, 2, 6);
            this.tableLayoutPanel2.Dock = System.Windows.Forms.DockStyle.Fill;
            this.tableLayoutPanel2.Location = new System.Drawing.Point(3, 3);
            this.tableLayoutPanel2.Name = "tableLayoutPanel2";
            this.tableLayoutPanel2.RowCount = 9;
            this.tableLayoutPanel2.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 6F));
            this.tableLayoutPanel2.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.tableLayoutPanel2.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.tableLayoutPanel2.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.tableLayoutPanel2.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.tableLayoutPanel2.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.tableLayoutPanel2.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.tableLayoutPanel2.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.tableLayoutPanel2.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100F));
            this.tableLayoutPanel2.Size = new System.Drawing.Size(513, 222);
            this.tableLayoutPanel2.TabIndex = 0;
            // 
            // mLblConnectUsing
            // 
            this.mLblConnectUsing.AutoSize = true;
            this.mLblConnectUsing.Dock = System.Windows.Forms.DockStyle.Fill;
            this.mLblConnectUsing.Location = new System.Drawing.Point(10, 6);
            this.mLblConnectUsing.Name = "mLblConnectUsing";
            this.mLblConnectUsing.Size = new System.Drawing.Size(85, 27);
            this.mLblConnectUsing.TabIndex = 0;
            this.mLblConnectUsing.Text = "Connect using:";
            this.mLblConnectUsing.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
            // 
            // mConnectUsing
            // 
            this.mConnectUsing.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.mConnectUsing.FormattingEnabled = true;
            this.mConnectUsing.Location = new System.Drawing.Point(101, 9);
            this.mConnectUsing.Name = "mConnectUsing";
            this.mConnectUsing.Size = new System.Drawing.Size(121, 21);
            this.mConnectUsing.TabIndex = 1;
            // 
            // mLblPhoneNumber
            // 
            this.mLblPhoneNumber.AutoSize = true;
            this.mLblPhoneNumber.Dock = System.Windows.Forms.DockStyle.Fill;
            this.mLblPhoneNumber.Location = new System.Drawing.Point(10, 87);
            this.mLblPhoneNumber.Name = "mLblPhoneNumber";
            this.mLblPhoneNumber.Size = new System.Drawing.Size(85, 27);
            this.mLblPhoneNumber.TabIndex = 2;
            this.mLblPhoneNumber.Text = "Phone number:";
            this.mLblPhoneNumber.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
            // 
            // mTbPhoneNumber
            // 
            this.mTbPhoneNumber.AllowLiterals = false;
            this.mTbPhoneNumber.AllowPunctuations = false;
            this.mTbPhoneNumber.AllowSymbols = false;
            this.mTbPhoneNumber.AllowWhiteSpaces = false;
            this.mTbPhoneNumber.ForbiddenCharacters = null;
            this.mTbPhoneNumber.Location = new System.Drawing.Point(101, 90);
            this.mTbPhoneNumber.Name = "mTbPhoneNumber";
            this.mTbPhoneNumber.Size = new System.Drawing.Size(121, 21);
            this.mTbPhoneNumber.TabIndex = 3;
            // 
            // mLblCountryCode
            // 
            this.mLblCountryCode.AutoSize = true;
            this.mLblCountryCode.Dock = System.Windows.Forms.DockStyle.Fill;
            this.mLblCountryCode.Location = new System.Drawing.Point(10, 33);
            this.mLblCountryCode.Name = "mLblCountryCode";
            this.mLblCountryCode.Size = new System.Drawing.Size(85, 27);
            this.mLblCountryCode.TabIndex = 4;
            this.mLblCountryCode.Text = "Country Code:";
            this.mLblCountryCode.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
            // 
            // mLblAreaCode
            // 
            this.mLblAreaCode.AutoSize = true;
            this.mLblAreaCode.Dock = System.Windows.Forms.DockStyle.Fill;
            this.mLblAreaCode.Location = new System.Drawing.Point(10, 60);
            this.mLblAreaCode.Name = "mLblAreaCode";
            this.mLblAreaCode.Size = new System.Drawing.Size(85, 27);
            this.mLblAreaCode.TabIndex = 5;
            this.mLblAreaCode.Text = "Area Code:";
            this.mLblAreaCode.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
            // 
            // mLblDeviceAddress
            // 
            this.mLblDeviceAddress.AutoSize = true;
            this.mLblDeviceAddress.Dock = System.Windows.Forms.DockStyle.Fill;
            this.mLblDeviceAddress.Location = new System.Drawing.Point(10, 114);
            this.mLblDeviceAddress.Name = "mLblDeviceAddress";
            this.mLblDeviceAddress.Size = new System.Drawing.Size(85, 27);
            this.mLblDeviceAddress.TabIndex = 6;
            this.mLblDeviceAddress.Text = "Device Address:";
            this.mLblDeviceAddress.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
            // 
            // mLblLineAddress
            // 
            this.mLblLineAddress.AutoSize = true;
            this.mLblLineAddress.Dock = System.Windows.Forms.DockStyle.Fill;
            this.mLblLineAddress.Location = new System.Drawing.Point(10, 141);
            this.mLblLineAddress.Name = "mLblLineAddress";
            this.mLblLineAddress.Size = new System.Drawing.Size(85, 27);
            this.mLblLineAddress.TabIndex = 7;
            this.mLblLineAddress.Text = "Line Address:";
            this.mLblLineAddress.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
            // 
            // mTbCountryCode
            // 
            this.mTbCountryCode.Location = new System.Drawing.Point(101, 36);
            this.mTbCountryCode.MaxValue = ((long)(2147483647));
            this.mTbCountryCode.MinValue = ((long)(0));
            this.mTbCountryCode.Name = "mTbCountryCode";
            this.mTbCountryCode.Size = new System.Drawing.Size(121, 21);
            this.mTbCountryCode.TabIndex = 8;
            this.mTbCountryCode.Text = "0";
            this.mTbCountryCode.Value = ((long)(0));
            // 
            // mTbAreaCode
            // 
            this.mTbAreaCode.Location = new System.Drawing.Point(101, 63);
            this.mTbAreaCode.MaxValue = ((long)(2147483647));
            this.mTbAreaCode.MinValue = ((long)(0));
            this.mTbAreaCode.Name = "mTbAreaCode";
            this.mTbAreaCode.Size = new System.Drawing.Size(121, 21);
            this.mTbAreaCode.TabIndex = 9;
            this.mTbAreaCode.Text = "0";
            this.mTbAreaCode.Value = ((long)(0));
            // 
            // mCBUseCountryAndAreaCode
            // 
            this.mCBUseCountryAndAreaCode.AutoSize = true;
            this.tableLayoutPanel2.SetColumnSpan(this.mCBUseCountryAndAreaCode, 2);
            this.mCBUseCountryAndAreaCode.Dock = System.Windows.Forms.DockStyle.Fill;
            this.mCBUseCountryAndAreaCode.Location = new System.Drawing.Point(20, 171);
            this.mCBUseCountryAndAreaCode.Margin = new System.Windows.Forms.Padding(13, 3, 1, 1);
            this.mCBUseCountryAndAreaCode.Name = "mCBUseCountryAndAreaCode";
            this.mCBUseCountryAndAreaCode.Size = new System.Drawing.Size(492, 17);
            this.mCBUseCountryAndAreaCode.TabIndex = 12;
            this.mCBUseCountryAndAreaCode.Text = "Use Country and Area Mode";
            this.mCBUseCountryAndAreaCode.UseVisualStyleBackColor = true;
            this.mCBUseCountryAndAreaCode.CheckedChanged += new System.EventHandler(this.mCBUseCountryAndAreaCode_CheckedChanged);
            // 
            // mDeviceAddressModem
            // 
            this.mDeviceAddressModem.Location = new System.Drawing.Point(101, 117);
            this.mDeviceAddressModem.Maximum = new decimal(new int[] {
            254,
            0,
            0,
            0});
            this.mDeviceAddressModem.Minimum = new decimal(new int[] {
            1,
            0,
            0,
            0});
            this.mDeviceAddressModem.Name = "mDeviceAddressModem";
            this.mDeviceAddressModem.Size = new System.Drawing.Size(121, 21);
            this.mDeviceAddressModem.TabIndex = 13;
            this.mDeviceAddressModem.Value = new decimal(new int[] {
            1,
            0,
            0,
            0});
            this.mDeviceAddressModem.ValueChanged += new System.EventHandler(this.mDeviceAddressModem_ValueChanged);
            // 
            // mLineAddress
            // 
            this.mLineAddress.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.mLineAddress.FormattingEnabled = true;
            this.mLineAddress.Location = new System.Drawing.Point(101, 144);
            this.mLineAddress.Name = "mLineAddress";
            this.mLineAddress.Size = new System.Drawing.Size(121, 21);
            this.mLineAddress.TabIndex = 14;
            // 
            // tabPageEthernet
            // 
            this.tabPageEthernet.Controls.Add(this.tableLayoutPanel3);
            this.tabPageEthernet.Location = new System.Drawing.Point(4, 22);
            this.tabPageEthernet.Name = "tabPageEthernet";
            this.tabPageEthernet.Padding = new System.Windows.Forms.Padding(3);
            this.tabPageEthernet.Size = new System.Drawing.Size(519, 228);
            this.tabPageEthernet.TabIndex = 4;
            this.tabPageEthernet.Text = "Ethernet";
            this.tabPageEthernet.UseVisualStyleBackColor = true;
            // 
            // tableLayoutPanel3
            // 
            this.tableLayoutPanel3.ColumnCount = 4;
            this.tableLayoutPanel3.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 7F));
            this.tableLayoutPanel3.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle());
            this.tableLayoutPanel3.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle());
            this.tableLayoutPanel3.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100F));
            this.tableLayoutPanel3.Controls.Add(this.mTBPort, 2, 3);
            this.tableLayoutPanel3.Controls.Add(this.mLblPort, 1, 3);
            this.tableLayoutPanel3.Controls.Add(this.boxBayAddress, 1, 6);
            this.tableLayoutPanel3.Controls.Add(this.mLblBayAddressSFTP, 1, 5);
            this.tableLayoutPanel3.Controls.Add(this.boxRelayAddressEth, 3, 2);
            this.tableLayoutPanel3.Controls.Add(this.labelRelayAddressEth, 3, 1);
            this.tableLayoutPanel3.Controls.Add(this.mLblFixedPort, 1, 11);
            this.tableLayoutPanel3.Controls.Add(this.mBayAddress, 2, 8);
            this.tableLayoutPanel3.Controls.Add(this.mFixedPort, 2, 11);
            this.tableLayoutPanel3.Controls.Add(this.mLblBayAddress, 1, 8);
            this.tableLayoutPanel3.Controls.Add(this.mCBDeviceAttached, 1, 7);
            this.tableLayoutPanel3.Controls.Add(this.mCBFixedPort, 1, 10);
            this.tableLayoutPanel3.Controls.Add(this.mLblIPAddress, 1, 1);
            this.tableLayoutPanel3.Controls.Add(this.mIPAddress, 1, 2);
            this.tableLayoutPanel3.Dock = System.Windows.Forms.DockStyle.Fill;
            this.tableLayoutPanel3.Location = new System.Drawing.Point(3, 3);
            this.tableLayoutPanel3.Name = "tableLayoutPanel3";
            this.tableLayoutPanel3.RowCount = 13;
            this.tableLayoutPanel3.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 10F));
            this.tableLayoutPanel3.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.tableLayoutPanel3.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.tableLayoutPanel3.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.tableLayoutPanel3.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 10F));
            this.tableLayoutPanel3.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.tableLayoutPanel3.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.tableLayoutPanel3.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.tableLayoutPanel3.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.tableLayoutPanel3.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 10F));
            this.tableLayoutPanel3.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.tableLayoutPanel3.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.tableLayoutPanel3.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100F));
            this.tableLayoutPanel3.Size = new System.Drawing.Size(513, 222);
            this.tableLayoutPanel3.TabIndex = 0;
            // 
            // boxBayAddress
            // 
            this.boxBayAddress.Location = new System.Drawing.Point(20, 115);
            this.boxBayAddress.Margin = new System.Windows.Forms.Padding(13, 3, 3, 3);
            this.boxBayAddress.Maximum = new decimal(new int[] {
            254,
            0,
            0,
            0});
            this.boxBayAddress.Minimum = new decimal(new int[] {
            1,
            0,
            0,
            0});
            this.boxBayAddress.Name = "boxBayAddress";
            this.boxBayAddress.Size = new System.Drawing.Size(76, 21);
            this.boxBayAddress.TabIndex = 19;
            this.boxBayAddress.Value = new decimal(new int[] {
            1,
            0,
            0,
            0});
            // 
            // mLblBayAddressSFTP
            // 
            this.mLblBayAddressSFTP.AutoSize = true;
            this.mLblBayAddressSFTP.Dock = System.Windows.Forms.DockStyle.Fill;
            this.mLblBayAddressSFTP.Location = new System.Drawing.Point(10, 96);
            this.mLblBayAddressSFTP.Margin = new System.Windows.Forms.Padding(3);
            this.mLblBayAddressSFTP.Name = "mLblBayAddressSFTP";
            this.mLblBayAddressSFTP.Size = new System.Drawing.Size(114, 13);
            this.mLblBayAddressSFTP.TabIndex = 18;
            this.mLblBayAddressSFTP.Text = "Bay address:";
            this.mLblBayAddressSFTP.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // boxRelayAddressEth
            // 
            this.boxRelayAddressEth.Location = new System.Drawing.Point(240, 32);
            this.boxRelayAddressEth.Margin = new System.Windows.Forms.Padding(13, 3, 3, 3);
            this.boxRelayAddressEth.Maximum = new decimal(new int[] {
            254,
            0,
            0,
            0});
            this.boxRelayAddressEth.Minimum = new decimal(new int[] {
            1,
            0,
            0,
            0});
            this.boxRelayAddressEth.Name = "boxRelayAddressEth";
            this.boxRelayAddressEth.Size = new System.Drawing.Size(76, 21);
            this.boxRelayAddressEth.TabIndex = 9;
            this.boxRelayAddressEth.Value = new decimal(new int[] {
            1,
            0,
            0,
            0});
            this.boxRelayAddressEth.ValueChanged += new System.EventHandler(this.boxRelayAddressEth_ValueChanged);
            // 
            // labelRelayAddressEth
            // 
            this.labelRelayAddressEth.AutoSize = true;
            this.labelRelayAddressEth.Dock = System.Windows.Forms.DockStyle.Fill;
            this.labelRelayAddressEth.Location = new System.Drawing.Point(230, 13);
            this.labelRelayAddressEth.Margin = new System.Windows.Forms.Padding(3);
            this.labelRelayAddressEth.Name = "labelRelayAddressEth";
            this.labelRelayAddressEth.Size = new System.Drawing.Size(280, 13);
            this.labelRelayAddressEth.TabIndex = 8;
            this.labelRelayAddressEth.Text = "Device Address:";
            this.labelRelayAddressEth.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // mLblFixedPort
            // 
            this.mLblFixedPort.AutoSize = true;
            this.mLblFixedPort.Dock = System.Windows.Forms.DockStyle.Fill;
            this.mLblFixedPort.Location = new System.Drawing.Point(20, 223);
            this.mLblFixedPort.Margin = new System.Windows.Forms.Padding(13, 3, 3, 3);
            this.mLblFixedPort.Name = "mLblFixedPort";
            this.mLblFixedPort.Size = new System.Drawing.Size(104, 21);
            this.mLblFixedPort.TabIndex = 16;
            this.mLblFixedPort.Text = "Fixed incoming port:";
            this.mLblFixedPort.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // mBayAddress
            // 
            this.mBayAddress.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.mBayAddress.FormattingEnabled = true;
            this.mBayAddress.Location = new System.Drawing.Point(130, 164);
            this.mBayAddress.Margin = new System.Windows.Forms.Padding(3, 2, 2, 2);
            this.mBayAddress.Name = "mBayAddress";
            this.mBayAddress.Size = new System.Drawing.Size(94, 21);
            this.mBayAddress.TabIndex = 14;
            this.mBayAddress.Visible = false;
            // 
            // mFixedPort
            // 
            this.mFixedPort.Enabled = false;
            this.mFixedPort.Location = new System.Drawing.Point(130, 223);
            this.mFixedPort.MaxLength = 6;
            this.mFixedPort.Name = "mFixedPort";
            this.mFixedPort.Size = new System.Drawing.Size(94, 21);
            this.mFixedPort.TabIndex = 17;
            this.mFixedPort.TextChanged += new System.EventHandler(this.boxesTransactionValues_TextChanged);
            this.mFixedPort.KeyPress += new System.Windows.Forms.KeyPressEventHandler(this.textBoxFixedPort_KeyPress);
            // 
            // mLblBayAddress
            // 
            this.mLblBayAddress.AutoSize = true;
            this.mLblBayAddress.Dock = System.Windows.Forms.DockStyle.Fill;
            this.mLblBayAddress.Location = new System.Drawing.Point(20, 165);
            this.mLblBayAddress.Margin = new System.Windows.Forms.Padding(13, 3, 3, 3);
            this.mLblBayAddress.Name = "mLblBayAddress";
            this.mLblBayAddress.Size = new System.Drawing.Size(104, 19);
            this.mLblBayAddress.TabIndex = 13;
            this.mLblBayAddress.Text = "Bus Address:";
            this.mLblBayAddress.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            this.mLblBayAddress.Visible = false;
            // 
            // mCBDeviceAttached
            // 
            this.mCBDeviceAttached.AutoSize = true;
            this.tableLayoutPanel3.SetColumnSpan(this.mCBDeviceAttached, 2);
            this.mCBDeviceAttached.Dock = System.Windows.Forms.DockStyle.Fill;
            this.mCBDeviceAttached.Location = new System.Drawing.Point(10, 142);
            this.mCBDeviceAttached.Name = "mCBDeviceAttached";
            this.mCBDeviceAttached.Size = new System.Drawing.Size(214, 17);
            this.mCBDeviceAttached.TabIndex = 12;
            this.mCBDeviceAttached.Text = "Device is attached to a bay unit";
            this.mCBDeviceAttached.UseVisualStyleBackColor = true;
            this.mCBDeviceAttached.Visible = false;
            this.mCBDeviceAttached.CheckedChanged += new System.EventHandler(this.mCBDeviceAttached_CheckedChanged);
            // 
            // mCBFixedPort
            // 
            this.mCBFixedPort.AutoSize = true;
            this.tableLayoutPanel3.SetColumnSpan(this.mCBFixedPort, 2);
            this.mCBFixedPort.Dock = System.Windows.Forms.DockStyle.Fill;
            this.mCBFixedPort.Location = new System.Drawing.Point(10, 200);
            this.mCBFixedPort.Name = "mCBFixedPort";
            this.mCBFixedPort.Size = new System.Drawing.Size(214, 17);
            this.mCBFixedPort.TabIndex = 15;
            this.mCBFixedPort.Text = "Use fixed incoming TCP port";
            this.mCBFixedPort.UseVisualStyleBackColor = true;
            this.mCBFixedPort.CheckedChanged += new System.EventHandler(this.checkBoxFixedPort_CheckedChanged);
            // 
            // mLblIPAddress
            // 
            this.mLblIPAddress.AutoSize = true;
            this.tableLayoutPanel3.SetColumnSpan(this.mLblIPAddress, 2);
            this.mLblIPAddress.Dock = System.Windows.Forms.DockStyle.Fill;
            this.mLblIPAddress.Location = new System.Drawing.Point(10, 13);
            this.mLblIPAddress.Margin = new System.Windows.Forms.Padding(3);
            this.mLblIPAddress.Name = "mLblIPAddress";
            this.mLblIPAddress.Size = new System.Drawing.Size(214, 13);
            this.mLblIPAddress.TabIndex = 10;
            this.mLblIPAddress.Text = "Device IP address";
            this.mLblIPAddress.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // mIPAddress
            // 
            this.mIPAddress.AutoSize = true;
            this.mIPAddress.BackColor = System.Drawing.SystemColors.Window;
            this.mIPAddress.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D;
            this.tableLayoutPanel3.SetColumnSpan(this.mIPAddress, 2);
            this.mIPAddress.Location = new System.Drawing.Point(20, 32);
            this.mIPAddress.Margin = new System.Windows.Forms.Padding(13, 3, 3, 3);
            this.mIPAddress.MinimumSize = new System.Drawing.Size(139, 21);
            this.mIPAddress.Name = "mIPAddress";
            this.mIPAddress.ReadOnly = false;
            this.mIPAddress.Size = new System.Drawing.Size(143, 21);
            this.mIPAddress.TabIndex = 11;
            this.mIPAddress.TabStop = false;
            // 
            // tabPageCredentials
            // 
            this.tabPageCredentials.Controls.Add(this.tableLayoutPanel1);
            this.tabPageCredentials.Location = new System.Drawing.Point(4, 22);
            this.tabPageCredentials.Name = "tabPageCredentials";
            this.tabPageCredentials.Padding = new System.Windows.Forms.Padding(3);
            this.tabPageCredentials.Size = new System.Drawing.Size(519, 228);
            this.tabPageCredentials.TabIndex = 5;
            this.tabPageCredentials.Text = "Credentials";
            this.tabPageCredentials.UseVisualStyleBackColor = true;
            // 
            // tableLayoutPanel1
            // 
            this.tableLayoutPanel1.ColumnCount = 4;
            this.tableLayoutPanel1.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 7F));
            this.tableLayoutPanel1.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle());
            this.tableLayoutPanel1.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle());
            this.tableLayoutPanel1.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100F));
            this.tableLayoutPanel1.Controls.Add(this.mLblCredentialsUsername, 1, 1);
            this.tableLayoutPanel1.Controls.Add(this.mLblCredentialsPassword, 1, 2);
            this.tableLayoutPanel1.Controls.Add(this.mTbCredentialsUsername, 2, 1);
            this.tableLayoutPanel1.Controls.Add(this.mTbCredentialsPassword, 2, 2);
            this.tableLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Fill;
            this.tableLayoutPanel1.Location = new System.Drawing.Point(3, 3);
            this.tableLayoutPanel1.Name = "tableLayoutPanel1";
            this.tableLayoutPanel1.RowCount = 4;
            this.tableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 10F));
            this.tableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.tableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.tableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100F));
            this.tableLayoutPanel1.Size = new System.Drawing.Size(513, 222);
            this.tableLayoutPanel1.TabIndex = 0;
            // 
            // mLblCredentialsUsername
            // 
            this.mLblCredentialsUsername.AutoSize = true;
            this.mLblCredentialsUsername.Dock = System.Windows.Forms.DockStyle.Fill;
            this.mLblCredentialsUsername.Location = new System.Drawing.Point(10, 10);
            this.mLblCredentialsUsername.Name = "mLblCredentialsUsername";
            this.mLblCredentialsUsername.Size = new System.Drawing.Size(63, 27);
            this.mLblCredentialsUsername.TabIndex = 0;
            this.mLblCredentialsUsername.Text = "User Name:";
            this.mLblCredentialsUsername.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // mLblCredentialsPassword
            // 
            this.mLblCredentialsPassword.AutoSize = true;
            this.mLblCredentialsPassword.Dock = System.Windows.Forms.DockStyle.Fill;
            this.mLblCredentialsPassword.Location = new System.Drawing.Point(10, 37);
            this.mLblCredentialsPassword.Name = "mLblCredentialsPassword";
            this.mLblCredentialsPassword.Size = new System.Drawing.Size(63, 27);
            this.mLblCredentialsPassword.TabIndex = 1;
            this.mLblCredentialsPassword.Text = "Password:";
            this.mLblCredentialsPassword.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // mTbCredentialsUsername
            // 
            this.mTbCredentialsUsername.Anchor = System.Windows.Forms.AnchorStyles.Left;
            this.mTbCredentialsUsername.Location = new System.Drawing.Point(79, 13);
            this.mTbCredentialsUsername.Name = "mTbCredentialsUsername";
            this.mTbCredentialsUsername.Size = new System.Drawing.Size(175, 21);
            this.mTbCredentialsUsername.TabIndex = 2;
            // 
            // mTbCredentialsPassword
            // 
            this.mTbCredentialsPassword.Anchor = System.Windows.Forms.AnchorStyles.Left;
            this.mTbCredentialsPassword.Location = new System.Drawing.Point(79, 40);
            this.mTbCredentialsPassword.Name = "mTbCredentialsPassword";
            this.mTbCredentialsPassword.Size = new System.Drawing.Size(175, 21);
            this.mTbCredentialsPassword.TabIndex = 3;
            this.mTbCredentialsPassword.UseSystemPasswordChar = true;
            // 
            // boxPassword
            // 
            this.boxPassword.Font = new System.Drawing.Font("Tahoma", 8.25F);
            this.boxPassword.Location = new System.Drawing.Point(124, 80);
            this.boxPassword.MaxLength = 4;
            this.boxPassword.Name = "boxPassword";
            this.boxPassword.ShortcutsEnabled = false;
            this.boxPassword.Size = new System.Drawing.Size(76, 21);
            this.boxPassword.TabIndex = 3;
            this.boxPassword.UseSystemPasswordChar = true;
            this.boxPassword.KeyPress += new System.Windows.Forms.KeyPressEventHandler(this.OnPasswordKeyPressed);
            // 
            // labelPassword
            // 
            this.labelPassword.AutoSize = true;
            this.labelPassword.Dock = System.Windows.Forms.DockStyle.Fill;
            this.labelPassword.Font = new System.Drawing.Font("Tahoma", 8.25F);
            this.labelPassword.Location = new System.Drawing.Point(23, 77);
            this.labelPassword.Name = "labelPassword";
            this.labelPassword.Size = new System.Drawing.Size(95, 27);
            this.labelPassword.TabIndex = 2;
            this.labelPassword.Text = "Password:";
            this.labelPassword.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
            // 
            // labelConnectionName
            // 
            this.labelConnectionName.AutoSize = true;
            this.labelConnectionName.Dock = System.Windows.Forms.DockStyle.Fill;
            this.labelConnectionName.Font = new System.Drawing.Font("Tahoma", 8.25F);
            this.labelConnectionName.Location = new System.Drawing.Point(23, 50);
            this.labelConnectionName.Name = "labelConnectionName";
            this.labelConnectionName.Size = new System.Drawing.Size(95, 27);
            this.labelConnectionName.TabIndex = 0;
            this.labelConnectionName.Text = "Connection Name:";
            this.labelConnectionName.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
            // 
            // boxConnectionName
            // 
            this.boxConnectionName.Dock = System.Windows.Forms.DockStyle.Fill;
            this.boxConnectionName.Font = new System.Drawing.Font("Tahoma", 8.25F);
            this.boxConnectionName.Location = new System.Drawing.Point(124, 53);
            this.boxConnectionName.MaxLength = 50;
            this.boxConnectionName.Name = "boxConnectionName";
            this.boxConnectionName.Size = new System.Drawing.Size(386, 21);
            this.boxConnectionName.TabIndex = 1;
            this.boxConnectionName.TextChanged += new System.EventHandler(this.boxConnectionName_TextChanged);
            // 
            // tableLayoutPanel
            // 
            this.tableLayoutPanel.ColumnCount = 4;
            this.tableLayoutPanel.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20F));
            this.tableLayoutPanel.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle());
            this.tableLayoutPanel.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100F));
            this.tableLayoutPanel.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20F));
            this.tableLayoutPanel.Controls.Add(this.tabControl, 0, 3);
            this.tableLayoutPanel.Controls.Add(this.panelButtons, 0, 4);
            this.tableLayoutPanel.Controls.Add(this.panelHints, 0, 0);
            this.tableLayoutPanel.Controls.Add(this.boxConnectionName, 2, 1);
            this.tableLayoutPanel.Controls.Add(this.labelPassword, 1, 2);
            this.tableLayoutPanel.Controls.Add(this.boxPassword, 2, 2);
            this.tableLayoutPanel.Controls.Add(this.labelConnectionName, 1, 1);
            this.tableLayoutPanel.Dock = System.Windows.Forms.DockStyle.Fill;
            this.tableLayoutPanel.Location = new System.Drawing.Point(0, 0);
            this.tableLayoutPanel.Name = "tableLayoutPanel";
            this.tableLayoutPanel.RowCount = 5;
            this.tableLayoutPanel.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.tableLayoutPanel.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.tableLayoutPanel.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.tableLayoutPanel.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100F));
            this.tableLayoutPanel.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.tableLayoutPanel.Size = new System.Drawing.Size(533, 400);
            this.tableLayoutPanel.TabIndex = 0;
            // 
            // mLblPort
            // 
            this.mLblPort.AutoSize = true;
            this.mLblPort.Dock = System.Windows.Forms.DockStyle.Fill;
            this.mLblPort.Location = new System.Drawing.Point(20, 59);
            this.mLblPort.Margin = new System.Windows.Forms.Padding(13, 3, 3, 3);
            this.mLblPort.Name = "mLblPort";
            this.mLblPort.Size = new System.Drawing.Size(104, 21);
            this.mLblPort.TabIndex = 20;
            this.mLblPort.Text = "Port:";
            this.mLblPort.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // mTBPort
            // 
            this.mTBPort.Location = new System.Drawing.Point(130, 59);
            this.mTBPort.MaxValue = ((long)(65535));
            this.mTBPort.MinValue = ((long)(0));
            this.mTBPort.Name = "mTBPort";
            this.mTBPort.Size = new System.Drawing.Size(94, 21);
            this.mTBPort.TabIndex = 45;
            this.mTBPort.Text = "0";
            this.mTBPort.Value = ((long)(0));
            // 
            // DialogConnections
            // 
            this.AcceptButton = this.buttonOK;
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.CancelButton = this.buttonCancel;
            this.ClientSize = new System.Drawing.Size(533, 400);
            this.Controls.Add(this.tableLayoutPanel);
            this.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(238)));
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "DialogConnections";
            this.ShowIcon = false;
            this.ShowInTaskbar = false;
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
            this.Text = "Communication Setup";
            ((System.ComponentModel.ISupportInitialize)(this.errorProvider)).EndInit();
            this.panelHints.ResumeLayout(false);
            this.panelButtons.ResumeLayout(false);
            this.tableLayoutPanel4.ResumeLayout(false);
            this.tabControl.ResumeLayout(false);
            this.tabPageSerial.ResumeLayout(false);
            this.groupBoxMainSettings.ResumeLayout(false);
            this.tableLayoutPanel5.ResumeLayout(false);
            this.tableLayoutPanel5.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.boxRelayAddress)).EndInit();
            this.groupBoxFraming.ResumeLayout(false);
            this.tableLayoutPanel6.ResumeLayout(false);
            this.tableLayoutPanel6.PerformLayout();
            this.tabPageTransactionValues.ResumeLayout(false);
            this.tableLayoutPanel8.ResumeLayout(false);
            this.tableLayoutPanel8.PerformLayout();
            this.tabPageModem.ResumeLayout(false);
            this.tableLayoutPanel2.ResumeLayout(false);
            this.tableLayoutPanel2.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.mDeviceAddressModem)).EndInit();
            this.tabPageEthernet.ResumeLayout(false);
            this.tableLayoutPanel3.ResumeLayout(false);
            this.tableLayoutPanel3.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.boxBayAddress)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.boxRelayAddressEth)).EndInit();
            this.tabPageCredentials.ResumeLayout(false);
            this.tableLayoutPanel1.ResumeLayout(false);
            this.tableLayoutPanel1.PerformLayout();
            this.tableLayoutPanel.ResumeLayout(false);
            this.tableLayoutPanel.PerformLayout();
            this.ResumeLayout(false);

        }
        #endregion
    }
}
