Partial Class DeviceAuthenticationDialog
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.errorProvider = New System.Windows.Forms.ErrorProvider(Me.components)
        Me.mWarningLabel = New System.Windows.Forms.Label()
        Me.TableLayoutPanel2 = New System.Windows.Forms.TableLayoutPanel()
        Me.TableLayoutPanel4 = New System.Windows.Forms.TableLayoutPanel()
        Me.mFailedLoginCntValue = New System.Windows.Forms.Label()
        Me.mLastFailedLoginValue = New System.Windows.Forms.Label()
        Me.mFailedLoginCntLabel = New System.Windows.Forms.Label()
        Me.mLastSuccessfulLoginValue = New System.Windows.Forms.Label()
        Me.mLastFailedLoginLabel = New System.Windows.Forms.Label()
        Me.mLastSuccessfulLoginLabel = New System.Windows.Forms.Label()
        Me.tableLayoutPanel5 = New System.Windows.Forms.TableLayoutPanel()
        Me.mInfoLabel = New System.Windows.Forms.Label()
        Me.mTitleLabel = New System.Windows.Forms.Label()
        Me.TableLayoutPanel6 = New System.Windows.Forms.TableLayoutPanel()
        Me.mFNumberValueLabel = New System.Windows.Forms.Label()
        Me.mDeviceBannerValueLabel = New System.Windows.Forms.Label()
        Me.mModelValueLabel = New System.Windows.Forms.Label()
        Me.mSoftwareReferenceValueLabel = New System.Windows.Forms.Label()
        Me.mModelLabel = New System.Windows.Forms.Label()
        Me.mTypeLabel = New System.Windows.Forms.Label()
        Me.mSerialNumberValueLabel = New System.Windows.Forms.Label()
        Me.mDeviceBannerLabel = New System.Windows.Forms.Label()
        Me.mFNumberLabel = New System.Windows.Forms.Label()
        Me.mSoftwareReferenceLabel = New System.Windows.Forms.Label()
        Me.mPlantReferenceLabel = New System.Windows.Forms.Label()
        Me.mSerialNumberLabel = New System.Windows.Forms.Label()
        Me.mTypeValueLabel = New System.Windows.Forms.Label()
        Me.mDescriptionLabel = New System.Windows.Forms.Label()
        Me.mPlantReferenceValueLabel = New System.Windows.Forms.Label()
        Me.mDescriptionValueLabel = New System.Windows.Forms.Label()
        Me.mButtonsPanel = New System.Windows.Forms.FlowLayoutPanel()
        Me.mButtonCancel = New System.Windows.Forms.Button()
        Me.mButtonOK = New System.Windows.Forms.Button()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.mPasswordControlsPanel = New System.Windows.Forms.Panel()
        Me.mPasswordPanel = New System.Windows.Forms.Panel()
        Me.mCredentialsTableLayoutPanel = New System.Windows.Forms.TableLayoutPanel()
        Me.mCredentialControlsFlowLayoutPanel = New System.Windows.Forms.FlowLayoutPanel()
        Me.mUsernameLabel = New System.Windows.Forms.Label()
        Me.mUsernameComboBox = New System.Windows.Forms.ComboBox()
        Me.mPasswordLabel = New System.Windows.Forms.Label()
        Me.mPasswordBox = New System.Windows.Forms.TextBox()
        Me.mKeysFlowLayoutPanel = New System.Windows.Forms.FlowLayoutPanel()
        Me.mKeysRoundedPanel = New System.Windows.Forms.Panel()
        Me.mKeysPictureBox = New System.Windows.Forms.PictureBox()
        Me.mSignatureKeysSupportLabel = New System.Windows.Forms.Label()
        CType(Me.errorProvider, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TableLayoutPanel2.SuspendLayout()
        Me.TableLayoutPanel4.SuspendLayout()
        Me.tableLayoutPanel5.SuspendLayout()
        Me.TableLayoutPanel6.SuspendLayout()
        Me.mButtonsPanel.SuspendLayout()
        Me.mPasswordControlsPanel.SuspendLayout()
        Me.mPasswordPanel.SuspendLayout()
        Me.mCredentialsTableLayoutPanel.SuspendLayout()
        Me.mCredentialControlsFlowLayoutPanel.SuspendLayout()
        Me.mKeysFlowLayoutPanel.SuspendLayout()
        Me.mKeysRoundedPanel.SuspendLayout()
        CType(Me.mKeysPictureBox, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'errorProvider
        '
        Me.errorProvider.ContainerControl = Me
        '
        'mWarningLabel
        '
        Me.mWarningLabel.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.mWarningLabel.AutoSize = True
        Me.TableLayoutPanel2.SetColumnSpan(Me.mWarningLabel, 2)
        Me.mWarningLabel.Font = New System.Drawing.Font("Tahoma", 9.0!, CType((System.Drawing.FontStyle.Bold Or System.Drawing.FontStyle.Italic), System.Drawing.FontStyle), System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.mWarningLabel.ForeColor = System.Drawing.Color.Red
        Me.mWarningLabel.Location = New System.Drawing.Point(298, 413)
        Me.mWarningLabel.Margin = New System.Windows.Forms.Padding(3, 10, 3, 15)
        Me.mWarningLabel.MaximumSize = New System.Drawing.Size(450, 0)
        Me.mWarningLabel.Name = "mWarningLabel"
        Me.mWarningLabel.Size = New System.Drawing.Size(58, 14)
        Me.mWarningLabel.TabIndex = 17
        Me.mWarningLabel.Text = "Warning"
        Me.mWarningLabel.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'TableLayoutPanel2
        '
        Me.TableLayoutPanel2.AutoSize = True
        Me.TableLayoutPanel2.ColumnCount = 2
        Me.TableLayoutPanel2.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.TableLayoutPanel2.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.TableLayoutPanel2.Controls.Add(Me.mWarningLabel, 0, 6)
        Me.TableLayoutPanel2.Controls.Add(Me.TableLayoutPanel4, 1, 1)
        Me.TableLayoutPanel2.Controls.Add(Me.tableLayoutPanel5, 0, 0)
        Me.TableLayoutPanel2.Controls.Add(Me.TableLayoutPanel6, 0, 1)
        Me.TableLayoutPanel2.Controls.Add(Me.mButtonsPanel, 1, 9)
        Me.TableLayoutPanel2.Controls.Add(Me.Panel1, 0, 4)
        Me.TableLayoutPanel2.Controls.Add(Me.mPasswordControlsPanel, 0, 5)
        Me.TableLayoutPanel2.Controls.Add(Me.mSignatureKeysSupportLabel, 0, 3)
        Me.TableLayoutPanel2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel2.Location = New System.Drawing.Point(0, 0)
        Me.TableLayoutPanel2.Name = "TableLayoutPanel2"
        Me.TableLayoutPanel2.RowCount = 8
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 10.0!))
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 10.0!))
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 9.0!))
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 1.0!))
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 31.0!))
        Me.TableLayoutPanel2.Size = New System.Drawing.Size(655, 485)
        Me.TableLayoutPanel2.TabIndex = 22
        '
        'TableLayoutPanel4
        '
        Me.TableLayoutPanel4.AutoSize = True
        Me.TableLayoutPanel4.ColumnCount = 2
        Me.TableLayoutPanel4.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.TableLayoutPanel4.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.TableLayoutPanel4.Controls.Add(Me.mFailedLoginCntValue, 1, 5)
        Me.TableLayoutPanel4.Controls.Add(Me.mLastFailedLoginValue, 1, 4)
        Me.TableLayoutPanel4.Controls.Add(Me.mFailedLoginCntLabel, 0, 5)
        Me.TableLayoutPanel4.Controls.Add(Me.mLastSuccessfulLoginValue, 1, 2)
        Me.TableLayoutPanel4.Controls.Add(Me.mLastFailedLoginLabel, 0, 4)
        Me.TableLayoutPanel4.Controls.Add(Me.mLastSuccessfulLoginLabel, 0, 2)
        Me.TableLayoutPanel4.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel4.Location = New System.Drawing.Point(335, 62)
        Me.TableLayoutPanel4.Name = "TableLayoutPanel4"
        Me.TableLayoutPanel4.RowCount = 8
        Me.TableLayoutPanel4.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel4.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel4.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel4.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel4.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel4.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel4.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanel4.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanel4.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanel4.Size = New System.Drawing.Size(317, 208)
        Me.TableLayoutPanel4.TabIndex = 18
        '
        'mFailedLoginCntValue
        '
        Me.mFailedLoginCntValue.AutoSize = True
        Me.mFailedLoginCntValue.Dock = System.Windows.Forms.DockStyle.Fill
        Me.mFailedLoginCntValue.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.mFailedLoginCntValue.Location = New System.Drawing.Point(166, 55)
        Me.mFailedLoginCntValue.Margin = New System.Windows.Forms.Padding(3)
        Me.mFailedLoginCntValue.Name = "mFailedLoginCntValue"
        Me.mFailedLoginCntValue.Padding = New System.Windows.Forms.Padding(3, 3, 20, 3)
        Me.mFailedLoginCntValue.Size = New System.Drawing.Size(148, 20)
        Me.mFailedLoginCntValue.TabIndex = 3
        Me.mFailedLoginCntValue.Text = "0"
        Me.mFailedLoginCntValue.UseMnemonic = False
        Me.mFailedLoginCntValue.Visible = False
        '
        'mLastFailedLoginValue
        '
        Me.mLastFailedLoginValue.AutoSize = True
        Me.mLastFailedLoginValue.Dock = System.Windows.Forms.DockStyle.Fill
        Me.mLastFailedLoginValue.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold)
        Me.mLastFailedLoginValue.Location = New System.Drawing.Point(166, 29)
        Me.mLastFailedLoginValue.Margin = New System.Windows.Forms.Padding(3)
        Me.mLastFailedLoginValue.Name = "mLastFailedLoginValue"
        Me.mLastFailedLoginValue.Padding = New System.Windows.Forms.Padding(3, 3, 20, 3)
        Me.mLastFailedLoginValue.Size = New System.Drawing.Size(148, 20)
        Me.mLastFailedLoginValue.TabIndex = 9
        Me.mLastFailedLoginValue.Text = "-"
        Me.mLastFailedLoginValue.Visible = False
        '
        'mFailedLoginCntLabel
        '
        Me.mFailedLoginCntLabel.AutoSize = True
        Me.mFailedLoginCntLabel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.mFailedLoginCntLabel.ForeColor = System.Drawing.Color.Gray
        Me.mFailedLoginCntLabel.Location = New System.Drawing.Point(3, 55)
        Me.mFailedLoginCntLabel.Margin = New System.Windows.Forms.Padding(3)
        Me.mFailedLoginCntLabel.Name = "mFailedLoginCntLabel"
        Me.mFailedLoginCntLabel.Padding = New System.Windows.Forms.Padding(20, 3, 3, 3)
        Me.mFailedLoginCntLabel.Size = New System.Drawing.Size(157, 20)
        Me.mFailedLoginCntLabel.TabIndex = 2
        Me.mFailedLoginCntLabel.Text = "Unsuccessful login counter"
        Me.mFailedLoginCntLabel.Visible = False
        '
        'mLastSuccessfulLoginValue
        '
        Me.mLastSuccessfulLoginValue.AutoSize = True
        Me.mLastSuccessfulLoginValue.Dock = System.Windows.Forms.DockStyle.Fill
        Me.mLastSuccessfulLoginValue.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.mLastSuccessfulLoginValue.Location = New System.Drawing.Point(166, 3)
        Me.mLastSuccessfulLoginValue.Margin = New System.Windows.Forms.Padding(3)
        Me.mLastSuccessfulLoginValue.Name = "mLastSuccessfulLoginValue"
        Me.mLastSuccessfulLoginValue.Padding = New System.Windows.Forms.Padding(3, 3, 20, 3)
        Me.mLastSuccessfulLoginValue.Size = New System.Drawing.Size(148, 20)
        Me.mLastSuccessfulLoginValue.TabIndex = 5
        Me.mLastSuccessfulLoginValue.Text = "-"
        Me.mLastSuccessfulLoginValue.UseMnemonic = False
        Me.mLastSuccessfulLoginValue.Visible = False
        '
        'mLastFailedLoginLabel
        '
        Me.mLastFailedLoginLabel.AutoSize = True
        Me.mLastFailedLoginLabel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.mLastFailedLoginLabel.ForeColor = System.Drawing.Color.Gray
        Me.mLastFailedLoginLabel.Location = New System.Drawing.Point(3, 29)
        Me.mLastFailedLoginLabel.Margin = New System.Windows.Forms.Padding(3)
        Me.mLastFailedLoginLabel.Name = "mLastFailedLoginLabel"
        Me.mLastFailedLoginLabel.Padding = New System.Windows.Forms.Padding(20, 3, 3, 3)
        Me.mLastFailedLoginLabel.Size = New System.Drawing.Size(157, 20)
        Me.mLastFailedLoginLabel.TabIndex = 8
        Me.mLastFailedLoginLabel.Text = "Last unsuccessful login"
        Me.mLastFailedLoginLabel.Visible = False
        '
        'mLastSuccessfulLoginLabel
        '
        Me.mLastSuccessfulLoginLabel.AutoSize = True
        Me.mLastSuccessfulLoginLabel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.mLastSuccessfulLoginLabel.ForeColor = System.Drawing.Color.Gray
        Me.mLastSuccessfulLoginLabel.Location = New System.Drawing.Point(3, 3)
        Me.mLastSuccessfulLoginLabel.Margin = New System.Windows.Forms.Padding(3)
        Me.mLastSuccessfulLoginLabel.Name = "mLastSuccessfulLoginLabel"
        Me.mLastSuccessfulLoginLabel.Padding = New System.Windows.Forms.Padding(20, 3, 3, 3)
        Me.mLastSuccessfulLoginLabel.Size = New System.Drawing.Size(157, 20)
        Me.mLastSuccessfulLoginLabel.TabIndex = 4
        Me.mLastSuccessfulLoginLabel.Text = "Last successful login"
        Me.mLastSuccessfulLoginLabel.Visible = False
        '
        'tableLayoutPanel5
        '
        Me.tableLayoutPanel5.AutoSize = True
        Me.tableLayoutPanel5.ColumnCount = 1
        Me.TableLayoutPanel2.SetColumnSpan(Me.tableLayoutPanel5, 2)
        Me.tableLayoutPanel5.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tableLayoutPanel5.Controls.Add(Me.mInfoLabel, 0, 1)
        Me.tableLayoutPanel5.Controls.Add(Me.mTitleLabel, 0, 0)
        Me.tableLayoutPanel5.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tableLayoutPanel5.Location = New System.Drawing.Point(3, 3)
        Me.tableLayoutPanel5.Name = "tableLayoutPanel5"
        Me.tableLayoutPanel5.RowCount = 2
        Me.tableLayoutPanel5.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tableLayoutPanel5.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tableLayoutPanel5.Size = New System.Drawing.Size(649, 53)
        Me.tableLayoutPanel5.TabIndex = 4
        '
        'mInfoLabel
        '
        Me.mInfoLabel.AutoSize = True
        Me.mInfoLabel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.mInfoLabel.Font = New System.Drawing.Font("Tahoma", 8.25!)
        Me.mInfoLabel.ForeColor = System.Drawing.Color.Gray
        Me.mInfoLabel.Location = New System.Drawing.Point(3, 26)
        Me.mInfoLabel.Name = "mInfoLabel"
        Me.mInfoLabel.Padding = New System.Windows.Forms.Padding(10, 7, 10, 7)
        Me.mInfoLabel.Size = New System.Drawing.Size(643, 27)
        Me.mInfoLabel.TabIndex = 1
        Me.mInfoLabel.Text = "Please type the password for the device:"
        Me.mInfoLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'mTitleLabel
        '
        Me.mTitleLabel.AutoSize = True
        Me.mTitleLabel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.mTitleLabel.Font = New System.Drawing.Font("Tahoma", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.mTitleLabel.Location = New System.Drawing.Point(3, 0)
        Me.mTitleLabel.Name = "mTitleLabel"
        Me.mTitleLabel.Padding = New System.Windows.Forms.Padding(7, 7, 7, 0)
        Me.mTitleLabel.Size = New System.Drawing.Size(643, 26)
        Me.mTitleLabel.TabIndex = 0
        Me.mTitleLabel.Text = "Enter Device Password"
        Me.mTitleLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'TableLayoutPanel6
        '
        Me.TableLayoutPanel6.AutoSize = True
        Me.TableLayoutPanel6.ColumnCount = 2
        Me.TableLayoutPanel6.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel6.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel6.Controls.Add(Me.mFNumberValueLabel, 1, 7)
        Me.TableLayoutPanel6.Controls.Add(Me.mDeviceBannerValueLabel, 1, 6)
        Me.TableLayoutPanel6.Controls.Add(Me.mModelValueLabel, 1, 1)
        Me.TableLayoutPanel6.Controls.Add(Me.mSoftwareReferenceValueLabel, 1, 5)
        Me.TableLayoutPanel6.Controls.Add(Me.mModelLabel, 0, 1)
        Me.TableLayoutPanel6.Controls.Add(Me.mTypeLabel, 0, 0)
        Me.TableLayoutPanel6.Controls.Add(Me.mSerialNumberValueLabel, 1, 4)
        Me.TableLayoutPanel6.Controls.Add(Me.mDeviceBannerLabel, 0, 6)
        Me.TableLayoutPanel6.Controls.Add(Me.mFNumberLabel, 0, 7)
        Me.TableLayoutPanel6.Controls.Add(Me.mSoftwareReferenceLabel, 0, 5)
        Me.TableLayoutPanel6.Controls.Add(Me.mPlantReferenceLabel, 0, 2)
        Me.TableLayoutPanel6.Controls.Add(Me.mSerialNumberLabel, 0, 4)
        Me.TableLayoutPanel6.Controls.Add(Me.mTypeValueLabel, 1, 0)
        Me.TableLayoutPanel6.Controls.Add(Me.mDescriptionLabel, 0, 3)
        Me.TableLayoutPanel6.Controls.Add(Me.mPlantReferenceValueLabel, 1, 2)
        Me.TableLayoutPanel6.Controls.Add(Me.mDescriptionValueLabel, 1, 3)
        Me.TableLayoutPanel6.Location = New System.Drawing.Point(3, 62)
        Me.TableLayoutPanel6.Name = "TableLayoutPanel6"
        Me.TableLayoutPanel6.RowCount = 8
        Me.TableLayoutPanel6.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel6.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel6.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel6.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel6.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel6.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel6.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel6.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel6.Size = New System.Drawing.Size(326, 208)
        Me.TableLayoutPanel6.TabIndex = 0
        '
        'mFNumberValueLabel
        '
        Me.mFNumberValueLabel.AutoSize = True
        Me.mFNumberValueLabel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.mFNumberValueLabel.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold)
        Me.mFNumberValueLabel.Location = New System.Drawing.Point(166, 185)
        Me.mFNumberValueLabel.Margin = New System.Windows.Forms.Padding(3)
        Me.mFNumberValueLabel.Name = "mFNumberValueLabel"
        Me.mFNumberValueLabel.Padding = New System.Windows.Forms.Padding(3, 3, 20, 3)
        Me.mFNumberValueLabel.Size = New System.Drawing.Size(157, 20)
        Me.mFNumberValueLabel.TabIndex = 15
        Me.mFNumberValueLabel.Text = "F Number"
        Me.mFNumberValueLabel.Visible = False
        '
        'mDeviceBannerValueLabel
        '
        Me.mDeviceBannerValueLabel.AutoSize = True
        Me.mDeviceBannerValueLabel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.mDeviceBannerValueLabel.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold)
        Me.mDeviceBannerValueLabel.Location = New System.Drawing.Point(166, 159)
        Me.mDeviceBannerValueLabel.Margin = New System.Windows.Forms.Padding(3)
        Me.mDeviceBannerValueLabel.Name = "mDeviceBannerValueLabel"
        Me.mDeviceBannerValueLabel.Padding = New System.Windows.Forms.Padding(3, 3, 20, 3)
        Me.mDeviceBannerValueLabel.Size = New System.Drawing.Size(157, 20)
        Me.mDeviceBannerValueLabel.TabIndex = 13
        Me.mDeviceBannerValueLabel.Text = "Device banner"
        Me.mDeviceBannerValueLabel.Visible = False
        '
        'mModelValueLabel
        '
        Me.mModelValueLabel.AutoSize = True
        Me.mModelValueLabel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.mModelValueLabel.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.mModelValueLabel.Location = New System.Drawing.Point(166, 29)
        Me.mModelValueLabel.Margin = New System.Windows.Forms.Padding(3)
        Me.mModelValueLabel.Name = "mModelValueLabel"
        Me.mModelValueLabel.Padding = New System.Windows.Forms.Padding(3, 3, 20, 3)
        Me.mModelValueLabel.Size = New System.Drawing.Size(157, 20)
        Me.mModelValueLabel.TabIndex = 3
        Me.mModelValueLabel.Text = "Device Model"
        Me.mModelValueLabel.UseMnemonic = False
        Me.mModelValueLabel.Visible = False
        '
        'mSoftwareReferenceValueLabel
        '
        Me.mSoftwareReferenceValueLabel.AutoSize = True
        Me.mSoftwareReferenceValueLabel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.mSoftwareReferenceValueLabel.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold)
        Me.mSoftwareReferenceValueLabel.Location = New System.Drawing.Point(166, 133)
        Me.mSoftwareReferenceValueLabel.Margin = New System.Windows.Forms.Padding(3)
        Me.mSoftwareReferenceValueLabel.Name = "mSoftwareReferenceValueLabel"
        Me.mSoftwareReferenceValueLabel.Padding = New System.Windows.Forms.Padding(3, 3, 20, 3)
        Me.mSoftwareReferenceValueLabel.Size = New System.Drawing.Size(157, 20)
        Me.mSoftwareReferenceValueLabel.TabIndex = 11
        Me.mSoftwareReferenceValueLabel.Text = "Software reference"
        Me.mSoftwareReferenceValueLabel.Visible = False
        '
        'mModelLabel
        '
        Me.mModelLabel.AutoSize = True
        Me.mModelLabel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.mModelLabel.ForeColor = System.Drawing.Color.Gray
        Me.mModelLabel.Location = New System.Drawing.Point(3, 29)
        Me.mModelLabel.Margin = New System.Windows.Forms.Padding(3)
        Me.mModelLabel.Name = "mModelLabel"
        Me.mModelLabel.Padding = New System.Windows.Forms.Padding(20, 3, 3, 3)
        Me.mModelLabel.Size = New System.Drawing.Size(157, 20)
        Me.mModelLabel.TabIndex = 2
        Me.mModelLabel.Text = "Model:"
        Me.mModelLabel.Visible = False
        '
        'mTypeLabel
        '
        Me.mTypeLabel.AutoSize = True
        Me.mTypeLabel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.mTypeLabel.ForeColor = System.Drawing.Color.Gray
        Me.mTypeLabel.Location = New System.Drawing.Point(3, 3)
        Me.mTypeLabel.Margin = New System.Windows.Forms.Padding(3)
        Me.mTypeLabel.Name = "mTypeLabel"
        Me.mTypeLabel.Padding = New System.Windows.Forms.Padding(20, 3, 3, 3)
        Me.mTypeLabel.Size = New System.Drawing.Size(157, 20)
        Me.mTypeLabel.TabIndex = 0
        Me.mTypeLabel.Text = "Type:"
        Me.mTypeLabel.Visible = False
        '
        'mSerialNumberValueLabel
        '
        Me.mSerialNumberValueLabel.AutoSize = True
        Me.mSerialNumberValueLabel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.mSerialNumberValueLabel.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold)
        Me.mSerialNumberValueLabel.Location = New System.Drawing.Point(166, 107)
        Me.mSerialNumberValueLabel.Margin = New System.Windows.Forms.Padding(3)
        Me.mSerialNumberValueLabel.Name = "mSerialNumberValueLabel"
        Me.mSerialNumberValueLabel.Padding = New System.Windows.Forms.Padding(3, 3, 20, 3)
        Me.mSerialNumberValueLabel.Size = New System.Drawing.Size(157, 20)
        Me.mSerialNumberValueLabel.TabIndex = 9
        Me.mSerialNumberValueLabel.Text = "Device Serial number"
        Me.mSerialNumberValueLabel.Visible = False
        '
        'mDeviceBannerLabel
        '
        Me.mDeviceBannerLabel.AutoSize = True
        Me.mDeviceBannerLabel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.mDeviceBannerLabel.ForeColor = System.Drawing.Color.Gray
        Me.mDeviceBannerLabel.Location = New System.Drawing.Point(3, 159)
        Me.mDeviceBannerLabel.Margin = New System.Windows.Forms.Padding(3)
        Me.mDeviceBannerLabel.Name = "mDeviceBannerLabel"
        Me.mDeviceBannerLabel.Padding = New System.Windows.Forms.Padding(20, 3, 3, 3)
        Me.mDeviceBannerLabel.Size = New System.Drawing.Size(157, 20)
        Me.mDeviceBannerLabel.TabIndex = 12
        Me.mDeviceBannerLabel.Text = "Device banner"
        Me.mDeviceBannerLabel.Visible = False
        '
        'mFNumberLabel
        '
        Me.mFNumberLabel.AutoSize = True
        Me.mFNumberLabel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.mFNumberLabel.ForeColor = System.Drawing.Color.Gray
        Me.mFNumberLabel.Location = New System.Drawing.Point(3, 185)
        Me.mFNumberLabel.Margin = New System.Windows.Forms.Padding(3)
        Me.mFNumberLabel.Name = "mFNumberLabel"
        Me.mFNumberLabel.Padding = New System.Windows.Forms.Padding(20, 3, 3, 3)
        Me.mFNumberLabel.Size = New System.Drawing.Size(157, 20)
        Me.mFNumberLabel.TabIndex = 14
        Me.mFNumberLabel.Text = "F Number"
        Me.mFNumberLabel.Visible = False
        '
        'mSoftwareReferenceLabel
        '
        Me.mSoftwareReferenceLabel.AutoSize = True
        Me.mSoftwareReferenceLabel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.mSoftwareReferenceLabel.ForeColor = System.Drawing.Color.Gray
        Me.mSoftwareReferenceLabel.Location = New System.Drawing.Point(3, 133)
        Me.mSoftwareReferenceLabel.Margin = New System.Windows.Forms.Padding(3)
        Me.mSoftwareReferenceLabel.Name = "mSoftwareReferenceLabel"
        Me.mSoftwareReferenceLabel.Padding = New System.Windows.Forms.Padding(20, 3, 3, 3)
        Me.mSoftwareReferenceLabel.Size = New System.Drawing.Size(157, 20)
        Me.mSoftwareReferenceLabel.TabIndex = 10
        Me.mSoftwareReferenceLabel.Text = "Software reference"
        Me.mSoftwareReferenceLabel.Visible = False
        '
        'mPlantReferenceLabel
        '
        Me.mPlantReferenceLabel.AutoSize = True
        Me.mPlantReferenceLabel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.mPlantReferenceLabel.ForeColor = System.Drawing.Color.Gray
        Me.mPlantReferenceLabel.Location = New System.Drawing.Point(3, 55)
        Me.mPlantReferenceLabel.Margin = New System.Windows.Forms.Padding(3)
        Me.mPlantReferenceLabel.Name = "mPlantReferenceLabel"
        Me.mPlantReferenceLabel.Padding = New System.Windows.Forms.Padding(20, 3, 3, 3)
        Me.mPlantReferenceLabel.Size = New System.Drawing.Size(157, 20)
        Me.mPlantReferenceLabel.TabIndex = 4
        Me.mPlantReferenceLabel.Text = "Plan reference:"
        Me.mPlantReferenceLabel.Visible = False
        '
        'mSerialNumberLabel
        '
        Me.mSerialNumberLabel.AutoSize = True
        Me.mSerialNumberLabel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.mSerialNumberLabel.ForeColor = System.Drawing.Color.Gray
        Me.mSerialNumberLabel.Location = New System.Drawing.Point(3, 107)
        Me.mSerialNumberLabel.Margin = New System.Windows.Forms.Padding(3)
        Me.mSerialNumberLabel.Name = "mSerialNumberLabel"
        Me.mSerialNumberLabel.Padding = New System.Windows.Forms.Padding(20, 3, 3, 3)
        Me.mSerialNumberLabel.Size = New System.Drawing.Size(157, 20)
        Me.mSerialNumberLabel.TabIndex = 8
        Me.mSerialNumberLabel.Text = "Serial number"
        Me.mSerialNumberLabel.Visible = False
        '
        'mTypeValueLabel
        '
        Me.mTypeValueLabel.AutoSize = True
        Me.mTypeValueLabel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.mTypeValueLabel.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.mTypeValueLabel.Location = New System.Drawing.Point(166, 3)
        Me.mTypeValueLabel.Margin = New System.Windows.Forms.Padding(3)
        Me.mTypeValueLabel.Name = "mTypeValueLabel"
        Me.mTypeValueLabel.Padding = New System.Windows.Forms.Padding(3, 3, 20, 3)
        Me.mTypeValueLabel.Size = New System.Drawing.Size(157, 20)
        Me.mTypeValueLabel.TabIndex = 1
        Me.mTypeValueLabel.Text = "Device Type"
        Me.mTypeValueLabel.UseMnemonic = False
        Me.mTypeValueLabel.Visible = False
        '
        'mDescriptionLabel
        '
        Me.mDescriptionLabel.AutoSize = True
        Me.mDescriptionLabel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.mDescriptionLabel.ForeColor = System.Drawing.Color.Gray
        Me.mDescriptionLabel.Location = New System.Drawing.Point(3, 81)
        Me.mDescriptionLabel.Margin = New System.Windows.Forms.Padding(3)
        Me.mDescriptionLabel.Name = "mDescriptionLabel"
        Me.mDescriptionLabel.Padding = New System.Windows.Forms.Padding(20, 3, 3, 3)
        Me.mDescriptionLabel.Size = New System.Drawing.Size(157, 20)
        Me.mDescriptionLabel.TabIndex = 6
        Me.mDescriptionLabel.Text = "Description"
        Me.mDescriptionLabel.Visible = False
        '
        'mPlantReferenceValueLabel
        '
        Me.mPlantReferenceValueLabel.AutoSize = True
        Me.mPlantReferenceValueLabel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.mPlantReferenceValueLabel.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.mPlantReferenceValueLabel.Location = New System.Drawing.Point(166, 55)
        Me.mPlantReferenceValueLabel.Margin = New System.Windows.Forms.Padding(3)
        Me.mPlantReferenceValueLabel.Name = "mPlantReferenceValueLabel"
        Me.mPlantReferenceValueLabel.Padding = New System.Windows.Forms.Padding(3, 3, 20, 3)
        Me.mPlantReferenceValueLabel.Size = New System.Drawing.Size(157, 20)
        Me.mPlantReferenceValueLabel.TabIndex = 5
        Me.mPlantReferenceValueLabel.Text = "Plant reference"
        Me.mPlantReferenceValueLabel.UseMnemonic = False
        Me.mPlantReferenceValueLabel.Visible = False
        '
        'mDescriptionValueLabel
        '
        Me.mDescriptionValueLabel.AutoSize = True
        Me.mDescriptionValueLabel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.mDescriptionValueLabel.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold)
        Me.mDescriptionValueLabel.Location = New System.Drawing.Point(166, 81)
        Me.mDescriptionValueLabel.Margin = New System.Windows.Forms.Padding(3)
        Me.mDescriptionValueLabel.Name = "mDescriptionValueLabel"
        Me.mDescriptionValueLabel.Padding = New System.Windows.Forms.Padding(3, 3, 20, 3)
        Me.mDescriptionValueLabel.Size = New System.Drawing.Size(157, 20)
        Me.mDescriptionValueLabel.TabIndex = 7
        Me.mDescriptionValueLabel.Text = "Device Description"
        Me.mDescriptionValueLabel.Visible = False
        '
        'mButtonsPanel
        '
        Me.mButtonsPanel.AutoSize = True
        Me.mButtonsPanel.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.mButtonsPanel.BackColor = System.Drawing.SystemColors.Control
        Me.TableLayoutPanel2.SetColumnSpan(Me.mButtonsPanel, 2)
        Me.mButtonsPanel.Controls.Add(Me.mButtonCancel)
        Me.mButtonsPanel.Controls.Add(Me.mButtonOK)
        Me.mButtonsPanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.mButtonsPanel.FlowDirection = System.Windows.Forms.FlowDirection.RightToLeft
        Me.mButtonsPanel.Location = New System.Drawing.Point(0, 452)
        Me.mButtonsPanel.Margin = New System.Windows.Forms.Padding(0)
        Me.mButtonsPanel.Name = "mButtonsPanel"
        Me.mButtonsPanel.Size = New System.Drawing.Size(655, 33)
        Me.mButtonsPanel.TabIndex = 9
        '
        'mButtonCancel
        '
        Me.mButtonCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.mButtonCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.mButtonCancel.Location = New System.Drawing.Point(577, 3)
        Me.mButtonCancel.Name = "mButtonCancel"
        Me.mButtonCancel.Size = New System.Drawing.Size(75, 25)
        Me.mButtonCancel.TabIndex = 0
        Me.mButtonCancel.Text = "Cancel"
        Me.mButtonCancel.UseVisualStyleBackColor = True
        '
        'mButtonOK
        '
        Me.mButtonOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.mButtonOK.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.mButtonOK.Location = New System.Drawing.Point(499, 3)
        Me.mButtonOK.Margin = New System.Windows.Forms.Padding(3, 3, 0, 3)
        Me.mButtonOK.Name = "mButtonOK"
        Me.mButtonOK.Size = New System.Drawing.Size(75, 25)
        Me.mButtonOK.TabIndex = 0
        Me.mButtonOK.Text = "OK"
        Me.mButtonOK.UseVisualStyleBackColor = True
        '
        'Panel1
        '
        Me.Panel1.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.Panel1.AutoSize = True
        Me.Panel1.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.TableLayoutPanel2.SetColumnSpan(Me.Panel1, 2)
        Me.Panel1.Location = New System.Drawing.Point(327, 301)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(0, 0)
        Me.Panel1.TabIndex = 16
        '
        'mPasswordControlsPanel
        '
        Me.mPasswordControlsPanel.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.mPasswordControlsPanel.AutoSize = True
        Me.mPasswordControlsPanel.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.TableLayoutPanel2.SetColumnSpan(Me.mPasswordControlsPanel, 2)
        Me.mPasswordControlsPanel.Controls.Add(Me.mPasswordPanel)
        Me.mPasswordControlsPanel.Location = New System.Drawing.Point(171, 309)
        Me.mPasswordControlsPanel.Name = "mPasswordControlsPanel"
        Me.mPasswordControlsPanel.Size = New System.Drawing.Size(312, 91)
        Me.mPasswordControlsPanel.TabIndex = 16
        '
        'mPasswordPanel
        '
        Me.mPasswordPanel.AutoSize = True
        Me.mPasswordPanel.BackColor = System.Drawing.Color.WhiteSmoke
        Me.mPasswordPanel.Controls.Add(Me.mCredentialsTableLayoutPanel)
        Me.mPasswordPanel.Location = New System.Drawing.Point(3, 0)
        Me.mPasswordPanel.Name = "mPasswordPanel"
        Me.mPasswordPanel.Size = New System.Drawing.Size(306, 88)
        Me.mPasswordPanel.TabIndex = 4
        '
        'mCredentialsTableLayoutPanel
        '
        Me.mCredentialsTableLayoutPanel.AutoSize = True
        Me.mCredentialsTableLayoutPanel.BackColor = System.Drawing.Color.Transparent
        Me.mCredentialsTableLayoutPanel.ColumnCount = 2
        Me.mCredentialsTableLayoutPanel.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 25.47771!))
        Me.mCredentialsTableLayoutPanel.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 74.52229!))
        Me.mCredentialsTableLayoutPanel.Controls.Add(Me.mCredentialControlsFlowLayoutPanel, 1, 0)
        Me.mCredentialsTableLayoutPanel.Controls.Add(Me.mKeysFlowLayoutPanel, 0, 0)
        Me.mCredentialsTableLayoutPanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.mCredentialsTableLayoutPanel.Location = New System.Drawing.Point(0, 0)
        Me.mCredentialsTableLayoutPanel.Name = "mCredentialsTableLayoutPanel"
        Me.mCredentialsTableLayoutPanel.RowCount = 1
        Me.mCredentialsTableLayoutPanel.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.mCredentialsTableLayoutPanel.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 88.0!))
        Me.mCredentialsTableLayoutPanel.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 88.0!))
        Me.mCredentialsTableLayoutPanel.Size = New System.Drawing.Size(306, 88)
        Me.mCredentialsTableLayoutPanel.TabIndex = 6
        '
        'mCredentialControlsFlowLayoutPanel
        '
        Me.mCredentialControlsFlowLayoutPanel.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.mCredentialControlsFlowLayoutPanel.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.mCredentialControlsFlowLayoutPanel.Controls.Add(Me.mUsernameLabel)
        Me.mCredentialControlsFlowLayoutPanel.Controls.Add(Me.mUsernameComboBox)
        Me.mCredentialControlsFlowLayoutPanel.Controls.Add(Me.mPasswordLabel)
        Me.mCredentialControlsFlowLayoutPanel.Controls.Add(Me.mPasswordBox)
        Me.mCredentialControlsFlowLayoutPanel.Location = New System.Drawing.Point(82, 3)
        Me.mCredentialControlsFlowLayoutPanel.Name = "mCredentialControlsFlowLayoutPanel"
        Me.mCredentialControlsFlowLayoutPanel.Size = New System.Drawing.Size(219, 82)
        Me.mCredentialControlsFlowLayoutPanel.TabIndex = 0
        '
        'mUsernameLabel
        '
        Me.mUsernameLabel.AutoSize = True
        Me.mUsernameLabel.Location = New System.Drawing.Point(3, 0)
        Me.mUsernameLabel.Name = "mUsernameLabel"
        Me.mUsernameLabel.Size = New System.Drawing.Size(59, 13)
        Me.mUsernameLabel.TabIndex = 23
        Me.mUsernameLabel.Text = "Username:"
        Me.mUsernameLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'mUsernameComboBox
        '
        Me.mUsernameComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.mUsernameComboBox.FormattingEnabled = True
        Me.mUsernameComboBox.Location = New System.Drawing.Point(3, 16)
        Me.mUsernameComboBox.Name = "mUsernameComboBox"
        Me.mUsernameComboBox.Size = New System.Drawing.Size(199, 21)
        Me.mUsernameComboBox.TabIndex = 22
        '
        'mPasswordLabel
        '
        Me.mPasswordLabel.AutoSize = True
        Me.mPasswordLabel.Location = New System.Drawing.Point(3, 40)
        Me.mPasswordLabel.Name = "mPasswordLabel"
        Me.mPasswordLabel.Size = New System.Drawing.Size(57, 13)
        Me.mPasswordLabel.TabIndex = 19
        Me.mPasswordLabel.Text = "Password:"
        Me.mPasswordLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'mPasswordBox
        '
        Me.mPasswordBox.Location = New System.Drawing.Point(3, 56)
        Me.mPasswordBox.Name = "mPasswordBox"
        Me.mPasswordBox.Size = New System.Drawing.Size(199, 21)
        Me.mPasswordBox.TabIndex = 20
        Me.mPasswordBox.UseSystemPasswordChar = True
        '
        'mKeysFlowLayoutPanel
        '
        Me.mKeysFlowLayoutPanel.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.mKeysFlowLayoutPanel.AutoSize = True
        Me.mKeysFlowLayoutPanel.Controls.Add(Me.mKeysRoundedPanel)
        Me.mKeysFlowLayoutPanel.Location = New System.Drawing.Point(3, 12)
        Me.mKeysFlowLayoutPanel.Name = "mKeysFlowLayoutPanel"
        Me.mKeysFlowLayoutPanel.Size = New System.Drawing.Size(71, 64)
        Me.mKeysFlowLayoutPanel.TabIndex = 1
        '
        'mKeysRoundedPanel
        '
        Me.mKeysRoundedPanel.AutoSize = True
        Me.mKeysRoundedPanel.BackColor = System.Drawing.Color.White
        Me.mKeysRoundedPanel.Controls.Add(Me.mKeysPictureBox)
        Me.mKeysRoundedPanel.Dock = System.Windows.Forms.DockStyle.Top
        Me.mKeysRoundedPanel.Location = New System.Drawing.Point(3, 3)
        Me.mKeysRoundedPanel.Name = "mKeysRoundedPanel"
        Me.mKeysRoundedPanel.Size = New System.Drawing.Size(66, 58)
        Me.mKeysRoundedPanel.TabIndex = 18
        '
        'mKeysPictureBox
        '
        Me.mKeysPictureBox.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.mKeysPictureBox.Image = My.Resources.Resources.GetPermission
        Me.mKeysPictureBox.Location = New System.Drawing.Point(6, 1)
        Me.mKeysPictureBox.Name = "mKeysPictureBox"
        Me.mKeysPictureBox.Padding = New System.Windows.Forms.Padding(3)
        Me.mKeysPictureBox.Size = New System.Drawing.Size(54, 54)
        Me.mKeysPictureBox.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.mKeysPictureBox.TabIndex = 21
        Me.mKeysPictureBox.TabStop = False
        '
        'mSignatureKeysSupportLabel
        '
        Me.mSignatureKeysSupportLabel.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.mSignatureKeysSupportLabel.AutoSize = True
        Me.TableLayoutPanel2.SetColumnSpan(Me.mSignatureKeysSupportLabel, 2)
        Me.mSignatureKeysSupportLabel.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.mSignatureKeysSupportLabel.Location = New System.Drawing.Point(257, 283)
        Me.mSignatureKeysSupportLabel.Name = "mSignatureKeysSupportLabel"
        Me.mSignatureKeysSupportLabel.Size = New System.Drawing.Size(140, 13)
        Me.mSignatureKeysSupportLabel.TabIndex = 19
        Me.mSignatureKeysSupportLabel.Text = "Signature Keys Support"
        Me.mSignatureKeysSupportLabel.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'DeviceAuthenticationDialog
        '
        Me.AcceptButton = Me.mButtonOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.AutoSize = True
        Me.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.BackColor = System.Drawing.Color.White
        Me.CancelButton = Me.mButtonCancel
        Me.ClientSize = New System.Drawing.Size(655, 485)
        Me.Controls.Add(Me.TableLayoutPanel2)
        Me.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = My.Resources.Resources.Application
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "DeviceAuthenticationDialog"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Device Password"
        CType(Me.errorProvider, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TableLayoutPanel2.ResumeLayout(False)
        Me.TableLayoutPanel2.PerformLayout()
        Me.TableLayoutPanel4.ResumeLayout(False)
        Me.TableLayoutPanel4.PerformLayout()
        Me.tableLayoutPanel5.ResumeLayout(False)
        Me.tableLayoutPanel5.PerformLayout()
        Me.TableLayoutPanel6.ResumeLayout(False)
        Me.TableLayoutPanel6.PerformLayout()
        Me.mButtonsPanel.ResumeLayout(False)
        Me.mPasswordControlsPanel.ResumeLayout(False)
        Me.mPasswordControlsPanel.PerformLayout()
        Me.mPasswordPanel.ResumeLayout(False)
        Me.mPasswordPanel.PerformLayout()
        Me.mCredentialsTableLayoutPanel.ResumeLayout(False)
        Me.mCredentialsTableLayoutPanel.PerformLayout()
        Me.mCredentialControlsFlowLayoutPanel.ResumeLayout(False)
        Me.mCredentialControlsFlowLayoutPanel.PerformLayout()
        Me.mKeysFlowLayoutPanel.ResumeLayout(False)
        Me.mKeysFlowLayoutPanel.PerformLayout()
        Me.mKeysRoundedPanel.ResumeLayout(False)
        Me.mKeysRoundedPanel.PerformLayout()
        CType(Me.mKeysPictureBox, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Private errorProvider As System.Windows.Forms.ErrorProvider
    Private WithEvents mWarningLabel As System.Windows.Forms.Label
    Private WithEvents TableLayoutPanel2 As System.Windows.Forms.TableLayoutPanel
    Private WithEvents TableLayoutPanel4 As System.Windows.Forms.TableLayoutPanel
    Private WithEvents mFailedLoginCntValue As System.Windows.Forms.Label
    Private WithEvents mLastFailedLoginValue As System.Windows.Forms.Label
    Private WithEvents mFailedLoginCntLabel As System.Windows.Forms.Label
    Private WithEvents mLastSuccessfulLoginValue As System.Windows.Forms.Label
    Private WithEvents mLastFailedLoginLabel As System.Windows.Forms.Label
    Private WithEvents mLastSuccessfulLoginLabel As System.Windows.Forms.Label
    Private WithEvents tableLayoutPanel5 As System.Windows.Forms.TableLayoutPanel
    Private WithEvents mInfoLabel As System.Windows.Forms.Label
    Private WithEvents mTitleLabel As System.Windows.Forms.Label
    Private WithEvents TableLayoutPanel6 As System.Windows.Forms.TableLayoutPanel
    Private WithEvents mFNumberValueLabel As System.Windows.Forms.Label
    Private WithEvents mDeviceBannerValueLabel As System.Windows.Forms.Label
    Private WithEvents mModelValueLabel As System.Windows.Forms.Label
    Private WithEvents mSoftwareReferenceValueLabel As System.Windows.Forms.Label
    Private WithEvents mModelLabel As System.Windows.Forms.Label
    Private WithEvents mTypeLabel As System.Windows.Forms.Label
    Private WithEvents mSerialNumberValueLabel As System.Windows.Forms.Label
    Private WithEvents mDeviceBannerLabel As System.Windows.Forms.Label
    Private WithEvents mFNumberLabel As System.Windows.Forms.Label
    Private WithEvents mSoftwareReferenceLabel As System.Windows.Forms.Label
    Private WithEvents mPlantReferenceLabel As System.Windows.Forms.Label
    Private WithEvents mSerialNumberLabel As System.Windows.Forms.Label
    Private WithEvents mTypeValueLabel As System.Windows.Forms.Label
    Private WithEvents mDescriptionLabel As System.Windows.Forms.Label
    Private WithEvents mPlantReferenceValueLabel As System.Windows.Forms.Label
    Private WithEvents mDescriptionValueLabel As System.Windows.Forms.Label
    Private WithEvents Panel1 As System.Windows.Forms.Panel
    Private WithEvents mPasswordControlsPanel As System.Windows.Forms.Panel
    Private WithEvents mPasswordPanel As System.Windows.Forms.Panel
    Private WithEvents mCredentialsTableLayoutPanel As System.Windows.Forms.TableLayoutPanel
    Private WithEvents mCredentialControlsFlowLayoutPanel As System.Windows.Forms.FlowLayoutPanel
    Private WithEvents mUsernameLabel As System.Windows.Forms.Label
    Private WithEvents mUsernameComboBox As System.Windows.Forms.ComboBox
    Private WithEvents mPasswordLabel As System.Windows.Forms.Label
    Private WithEvents mPasswordBox As System.Windows.Forms.TextBox
    Private WithEvents mKeysFlowLayoutPanel As System.Windows.Forms.FlowLayoutPanel
    Private WithEvents mKeysRoundedPanel As System.Windows.Forms.Panel
    Private WithEvents mKeysPictureBox As System.Windows.Forms.PictureBox
    Protected WithEvents mButtonOK As System.Windows.Forms.Button
    Protected WithEvents mButtonCancel As System.Windows.Forms.Button
    Protected WithEvents mButtonsPanel As System.Windows.Forms.FlowLayoutPanel
    Friend WithEvents mSignatureKeysSupportLabel As System.Windows.Forms.Label
End Class
