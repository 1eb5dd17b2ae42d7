<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmOptionsTab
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmOptionsTab))
        Me.tabPageCourierComms = New System.Windows.Forms.TabPage()
        Me.GCollapsableGroupBox3 = New gCollapsableGroupBox.gCollapsableGroupBox()
        Me.lblGlobalTransmitTime = New System.Windows.Forms.Label()
        Me.numGlobalTransmitTime = New System.Windows.Forms.NumericUpDown()
        Me.numBusyHoldOffTime = New System.Windows.Forms.NumericUpDown()
        Me.lblTransmitDelayTime = New System.Windows.Forms.Label()
        Me.lblBusyHoldOffTime = New System.Windows.Forms.Label()
        Me.numTransmitDelayTime = New System.Windows.Forms.NumericUpDown()
        Me.numBusyCount = New System.Windows.Forms.NumericUpDown()
        Me.lblTryCount = New System.Windows.Forms.Label()
        Me.lblBusyCount = New System.Windows.Forms.Label()
        Me.numTryCount = New System.Windows.Forms.NumericUpDown()
        Me.numResetResponseTime = New System.Windows.Forms.NumericUpDown()
        Me.lblResponseTime = New System.Windows.Forms.Label()
        Me.lblResetResponseTime = New System.Windows.Forms.Label()
        Me.numResponseTime = New System.Windows.Forms.NumericUpDown()
        Me.GCollapsableGroupBox2 = New gCollapsableGroupBox.gCollapsableGroupBox()
        Me.numDefaultAddress_Serial = New System.Windows.Forms.NumericUpDown()
        Me.chkUseDefaultAddress_Serial = New System.Windows.Forms.CheckBox()
        Me.cmbBaudRate = New System.Windows.Forms.ComboBox()
        Me.cmbPorts = New System.Windows.Forms.ComboBox()
        Me.cmbFrameType = New System.Windows.Forms.ComboBox()
        Me.lblComPort = New System.Windows.Forms.Label()
        Me.lblFrameType = New System.Windows.Forms.Label()
        Me.lblBaudRate = New System.Windows.Forms.Label()
        Me.GCollapsableGroupBox1 = New gCollapsableGroupBox.gCollapsableGroupBox()
        Me.cmbTransactionDefaults = New System.Windows.Forms.ComboBox()
        Me.tabOptions = New System.Windows.Forms.TabControl()
        Me.tabPageVDEWComms = New System.Windows.Forms.TabPage()
        Me.GCollapsableGroupBox6 = New gCollapsableGroupBox.gCollapsableGroupBox()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.numTimeout103 = New System.Windows.Forms.NumericUpDown()
        Me.GCollapsableGroupBox5 = New gCollapsableGroupBox.gCollapsableGroupBox()
        Me.numDefaultAddress_103 = New System.Windows.Forms.NumericUpDown()
        Me.chkUseDefaultAddress_103 = New System.Windows.Forms.CheckBox()
        Me.cmbBaudRate103 = New System.Windows.Forms.ComboBox()
        Me.cmbPorts103 = New System.Windows.Forms.ComboBox()
        Me.cmbParity103 = New System.Windows.Forms.ComboBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.tabPageFTPComms = New System.Windows.Forms.TabPage()
        Me.GCollapsableGroupBox4 = New gCollapsableGroupBox.gCollapsableGroupBox()
        Me.ipcFTPAddr = New IPAddressControlLib.IPAddressControl()
        Me.chkUseDefaultFTPAddr = New System.Windows.Forms.CheckBox()
        Me.MyHelpProvider = New System.Windows.Forms.HelpProvider()
        Me.tabPageCourierComms.SuspendLayout()
        Me.GCollapsableGroupBox3.SuspendLayout()
        CType(Me.numGlobalTransmitTime, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.numBusyHoldOffTime, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.numTransmitDelayTime, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.numBusyCount, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.numTryCount, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.numResetResponseTime, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.numResponseTime, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GCollapsableGroupBox2.SuspendLayout()
        CType(Me.numDefaultAddress_Serial, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GCollapsableGroupBox1.SuspendLayout()
        Me.tabOptions.SuspendLayout()
        Me.tabPageVDEWComms.SuspendLayout()
        Me.GCollapsableGroupBox6.SuspendLayout()
        CType(Me.numTimeout103, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GCollapsableGroupBox5.SuspendLayout()
        CType(Me.numDefaultAddress_103, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tabPageFTPComms.SuspendLayout()
        Me.GCollapsableGroupBox4.SuspendLayout()
        Me.SuspendLayout()
        '
        'tabPageCourierComms
        '
        Me.tabPageCourierComms.Controls.Add(Me.GCollapsableGroupBox3)
        Me.tabPageCourierComms.Controls.Add(Me.GCollapsableGroupBox2)
        Me.tabPageCourierComms.Controls.Add(Me.GCollapsableGroupBox1)
        Me.MyHelpProvider.SetHelpKeyword(Me.tabPageCourierComms, resources.GetString("tabPageCourierComms.HelpKeyword"))
        Me.MyHelpProvider.SetHelpNavigator(Me.tabPageCourierComms, CType(resources.GetObject("tabPageCourierComms.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        resources.ApplyResources(Me.tabPageCourierComms, "tabPageCourierComms")
        Me.tabPageCourierComms.Name = "tabPageCourierComms"
        Me.MyHelpProvider.SetShowHelp(Me.tabPageCourierComms, CType(resources.GetObject("tabPageCourierComms.ShowHelp"), Boolean))
        Me.tabPageCourierComms.UseVisualStyleBackColor = True
        '
        'GCollapsableGroupBox3
        '
        Me.GCollapsableGroupBox3.BackColor = System.Drawing.Color.Transparent
        resources.ApplyResources(Me.GCollapsableGroupBox3, "GCollapsableGroupBox3")
        Me.GCollapsableGroupBox3.BorderStyle = System.Windows.Forms.Border3DStyle.Flat
        Me.GCollapsableGroupBox3.CanToggle = False
        Me.GCollapsableGroupBox3.CaptionFont = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GCollapsableGroupBox3.CaptionFormatFlag = gCollapsableGroupBox.gCollapsableGroupBox.FormatFlag.Wrap
        Me.GCollapsableGroupBox3.CaptionHeight = 20
        Me.GCollapsableGroupBox3.CaptionStyle = gCollapsableGroupBox.gCollapsableGroupBox.CaptionStyleEnum.Normal
        Me.GCollapsableGroupBox3.CaptionTextAlign = gCollapsableGroupBox.gCollapsableGroupBox.CaptionTextAlignment.Left
        Me.GCollapsableGroupBox3.CollapsedHighlightImage = CType(resources.GetObject("GCollapsableGroupBox3.CollapsedHighlightImage"), System.Drawing.Bitmap)
        Me.GCollapsableGroupBox3.CollapsedImage = CType(resources.GetObject("GCollapsableGroupBox3.CollapsedImage"), System.Drawing.Bitmap)
        Me.GCollapsableGroupBox3.ControlBoxStyle = gCollapsableGroupBox.gCollapsableGroupBox.ControlBoxStyleEnum.PlusMinus
        Me.GCollapsableGroupBox3.Controls.Add(Me.lblGlobalTransmitTime)
        Me.GCollapsableGroupBox3.Controls.Add(Me.numGlobalTransmitTime)
        Me.GCollapsableGroupBox3.Controls.Add(Me.numBusyHoldOffTime)
        Me.GCollapsableGroupBox3.Controls.Add(Me.lblTransmitDelayTime)
        Me.GCollapsableGroupBox3.Controls.Add(Me.lblBusyHoldOffTime)
        Me.GCollapsableGroupBox3.Controls.Add(Me.numTransmitDelayTime)
        Me.GCollapsableGroupBox3.Controls.Add(Me.numBusyCount)
        Me.GCollapsableGroupBox3.Controls.Add(Me.lblTryCount)
        Me.GCollapsableGroupBox3.Controls.Add(Me.lblBusyCount)
        Me.GCollapsableGroupBox3.Controls.Add(Me.numTryCount)
        Me.GCollapsableGroupBox3.Controls.Add(Me.numResetResponseTime)
        Me.GCollapsableGroupBox3.Controls.Add(Me.lblResponseTime)
        Me.GCollapsableGroupBox3.Controls.Add(Me.lblResetResponseTime)
        Me.GCollapsableGroupBox3.Controls.Add(Me.numResponseTime)
        Me.GCollapsableGroupBox3.DynamicControl = False
        Me.GCollapsableGroupBox3.ExpandedHighlightImage = CType(resources.GetObject("GCollapsableGroupBox3.ExpandedHighlightImage"), System.Drawing.Bitmap)
        Me.GCollapsableGroupBox3.ExpandedImage = CType(resources.GetObject("GCollapsableGroupBox3.ExpandedImage"), System.Drawing.Bitmap)
        Me.GCollapsableGroupBox3.Name = "GCollapsableGroupBox3"
        Me.GCollapsableGroupBox3.PaneOutlineColor = System.Drawing.Color.Transparent
        Me.GCollapsableGroupBox3.PaneRenderMode = gCollapsableGroupBox.gCollapsableGroupBox.RenderMode.Professional
        Me.GCollapsableGroupBox3.PaneUsesGradient = True
        Me.GCollapsableGroupBox3.TooltipText = "Courier transaction values"
        '
        'lblGlobalTransmitTime
        '
        resources.ApplyResources(Me.lblGlobalTransmitTime, "lblGlobalTransmitTime")
        Me.lblGlobalTransmitTime.Name = "lblGlobalTransmitTime"
        '
        'numGlobalTransmitTime
        '
        resources.ApplyResources(Me.numGlobalTransmitTime, "numGlobalTransmitTime")
        Me.numGlobalTransmitTime.Maximum = New Decimal(New Integer() {100000, 0, 0, 0})
        Me.numGlobalTransmitTime.Name = "numGlobalTransmitTime"
        '
        'numBusyHoldOffTime
        '
        resources.ApplyResources(Me.numBusyHoldOffTime, "numBusyHoldOffTime")
        Me.numBusyHoldOffTime.Maximum = New Decimal(New Integer() {100000, 0, 0, 0})
        Me.numBusyHoldOffTime.Name = "numBusyHoldOffTime"
        '
        'lblTransmitDelayTime
        '
        resources.ApplyResources(Me.lblTransmitDelayTime, "lblTransmitDelayTime")
        Me.lblTransmitDelayTime.Name = "lblTransmitDelayTime"
        '
        'lblBusyHoldOffTime
        '
        resources.ApplyResources(Me.lblBusyHoldOffTime, "lblBusyHoldOffTime")
        Me.lblBusyHoldOffTime.Name = "lblBusyHoldOffTime"
        '
        'numTransmitDelayTime
        '
        resources.ApplyResources(Me.numTransmitDelayTime, "numTransmitDelayTime")
        Me.numTransmitDelayTime.Maximum = New Decimal(New Integer() {100000, 0, 0, 0})
        Me.numTransmitDelayTime.Name = "numTransmitDelayTime"
        '
        'numBusyCount
        '
        resources.ApplyResources(Me.numBusyCount, "numBusyCount")
        Me.numBusyCount.Maximum = New Decimal(New Integer() {100000, 0, 0, 0})
        Me.numBusyCount.Name = "numBusyCount"
        '
        'lblTryCount
        '
        resources.ApplyResources(Me.lblTryCount, "lblTryCount")
        Me.lblTryCount.Name = "lblTryCount"
        '
        'lblBusyCount
        '
        resources.ApplyResources(Me.lblBusyCount, "lblBusyCount")
        Me.lblBusyCount.Name = "lblBusyCount"
        '
        'numTryCount
        '
        resources.ApplyResources(Me.numTryCount, "numTryCount")
        Me.numTryCount.Maximum = New Decimal(New Integer() {100000, 0, 0, 0})
        Me.numTryCount.Name = "numTryCount"
        '
        'numResetResponseTime
        '
        resources.ApplyResources(Me.numResetResponseTime, "numResetResponseTime")
        Me.numResetResponseTime.Maximum = New Decimal(New Integer() {100000, 0, 0, 0})
        Me.numResetResponseTime.Name = "numResetResponseTime"
        '
        'lblResponseTime
        '
        resources.ApplyResources(Me.lblResponseTime, "lblResponseTime")
        Me.lblResponseTime.Name = "lblResponseTime"
        '
        'lblResetResponseTime
        '
        resources.ApplyResources(Me.lblResetResponseTime, "lblResetResponseTime")
        Me.lblResetResponseTime.Name = "lblResetResponseTime"
        '
        'numResponseTime
        '
        resources.ApplyResources(Me.numResponseTime, "numResponseTime")
        Me.numResponseTime.Maximum = New Decimal(New Integer() {100000, 0, 0, 0})
        Me.numResponseTime.Name = "numResponseTime"
        '
        'GCollapsableGroupBox2
        '
        Me.GCollapsableGroupBox2.BackColor = System.Drawing.Color.Transparent
        resources.ApplyResources(Me.GCollapsableGroupBox2, "GCollapsableGroupBox2")
        Me.GCollapsableGroupBox2.BorderStyle = System.Windows.Forms.Border3DStyle.Flat
        Me.GCollapsableGroupBox2.CanToggle = False
        Me.GCollapsableGroupBox2.CaptionFont = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GCollapsableGroupBox2.CaptionFormatFlag = gCollapsableGroupBox.gCollapsableGroupBox.FormatFlag.Wrap
        Me.GCollapsableGroupBox2.CaptionHeight = 20
        Me.GCollapsableGroupBox2.CaptionStyle = gCollapsableGroupBox.gCollapsableGroupBox.CaptionStyleEnum.Normal
        Me.GCollapsableGroupBox2.CaptionTextAlign = gCollapsableGroupBox.gCollapsableGroupBox.CaptionTextAlignment.Left
        Me.GCollapsableGroupBox2.CollapsedHighlightImage = CType(resources.GetObject("GCollapsableGroupBox2.CollapsedHighlightImage"), System.Drawing.Bitmap)
        Me.GCollapsableGroupBox2.CollapsedImage = CType(resources.GetObject("GCollapsableGroupBox2.CollapsedImage"), System.Drawing.Bitmap)
        Me.GCollapsableGroupBox2.ControlBoxStyle = gCollapsableGroupBox.gCollapsableGroupBox.ControlBoxStyleEnum.PlusMinus
        Me.GCollapsableGroupBox2.Controls.Add(Me.numDefaultAddress_Serial)
        Me.GCollapsableGroupBox2.Controls.Add(Me.chkUseDefaultAddress_Serial)
        Me.GCollapsableGroupBox2.Controls.Add(Me.cmbBaudRate)
        Me.GCollapsableGroupBox2.Controls.Add(Me.cmbPorts)
        Me.GCollapsableGroupBox2.Controls.Add(Me.cmbFrameType)
        Me.GCollapsableGroupBox2.Controls.Add(Me.lblComPort)
        Me.GCollapsableGroupBox2.Controls.Add(Me.lblFrameType)
        Me.GCollapsableGroupBox2.Controls.Add(Me.lblBaudRate)
        Me.GCollapsableGroupBox2.DynamicControl = False
        Me.GCollapsableGroupBox2.ExpandedHighlightImage = CType(resources.GetObject("GCollapsableGroupBox2.ExpandedHighlightImage"), System.Drawing.Bitmap)
        Me.GCollapsableGroupBox2.ExpandedImage = CType(resources.GetObject("GCollapsableGroupBox2.ExpandedImage"), System.Drawing.Bitmap)
        Me.GCollapsableGroupBox2.Name = "GCollapsableGroupBox2"
        Me.GCollapsableGroupBox2.PaneOutlineColor = System.Drawing.Color.Transparent
        Me.GCollapsableGroupBox2.PaneRenderMode = gCollapsableGroupBox.gCollapsableGroupBox.RenderMode.Professional
        Me.GCollapsableGroupBox2.PaneUsesGradient = True
        Me.GCollapsableGroupBox2.TooltipText = "Serial port connection parameters"
        '
        'numDefaultAddress_Serial
        '
        resources.ApplyResources(Me.numDefaultAddress_Serial, "numDefaultAddress_Serial")
        Me.numDefaultAddress_Serial.Maximum = New Decimal(New Integer() {254, 0, 0, 0})
        Me.numDefaultAddress_Serial.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.numDefaultAddress_Serial.Name = "numDefaultAddress_Serial"
        Me.numDefaultAddress_Serial.Value = New Decimal(New Integer() {1, 0, 0, 0})
        '
        'chkUseDefaultAddress_Serial
        '
        resources.ApplyResources(Me.chkUseDefaultAddress_Serial, "chkUseDefaultAddress_Serial")
        Me.chkUseDefaultAddress_Serial.Name = "chkUseDefaultAddress_Serial"
        Me.chkUseDefaultAddress_Serial.UseVisualStyleBackColor = True
        '
        'cmbBaudRate
        '
        Me.cmbBaudRate.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbBaudRate.FormattingEnabled = True
        resources.ApplyResources(Me.cmbBaudRate, "cmbBaudRate")
        Me.cmbBaudRate.Name = "cmbBaudRate"
        '
        'cmbPorts
        '
        Me.cmbPorts.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbPorts.FormattingEnabled = True
        resources.ApplyResources(Me.cmbPorts, "cmbPorts")
        Me.cmbPorts.Name = "cmbPorts"
        Me.cmbPorts.Sorted = True
        '
        'cmbFrameType
        '
        Me.cmbFrameType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbFrameType.FormattingEnabled = True
        resources.ApplyResources(Me.cmbFrameType, "cmbFrameType")
        Me.cmbFrameType.Name = "cmbFrameType"
        Me.cmbFrameType.Sorted = True
        '
        'lblComPort
        '
        resources.ApplyResources(Me.lblComPort, "lblComPort")
        Me.lblComPort.Name = "lblComPort"
        '
        'lblFrameType
        '
        resources.ApplyResources(Me.lblFrameType, "lblFrameType")
        Me.lblFrameType.Name = "lblFrameType"
        '
        'lblBaudRate
        '
        resources.ApplyResources(Me.lblBaudRate, "lblBaudRate")
        Me.lblBaudRate.Name = "lblBaudRate"
        '
        'GCollapsableGroupBox1
        '
        Me.GCollapsableGroupBox1.BackColor = System.Drawing.Color.Transparent
        resources.ApplyResources(Me.GCollapsableGroupBox1, "GCollapsableGroupBox1")
        Me.GCollapsableGroupBox1.BorderStyle = System.Windows.Forms.Border3DStyle.Flat
        Me.GCollapsableGroupBox1.CanToggle = False
        Me.GCollapsableGroupBox1.CaptionFont = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GCollapsableGroupBox1.CaptionFormatFlag = gCollapsableGroupBox.gCollapsableGroupBox.FormatFlag.Wrap
        Me.GCollapsableGroupBox1.CaptionHeight = 20
        Me.GCollapsableGroupBox1.CaptionStyle = gCollapsableGroupBox.gCollapsableGroupBox.CaptionStyleEnum.Normal
        Me.GCollapsableGroupBox1.CaptionTextAlign = gCollapsableGroupBox.gCollapsableGroupBox.CaptionTextAlignment.Left
        Me.GCollapsableGroupBox1.CollapsedHighlightImage = CType(resources.GetObject("GCollapsableGroupBox1.CollapsedHighlightImage"), System.Drawing.Bitmap)
        Me.GCollapsableGroupBox1.CollapsedImage = CType(resources.GetObject("GCollapsableGroupBox1.CollapsedImage"), System.Drawing.Bitmap)
        Me.GCollapsableGroupBox1.ControlBoxStyle = gCollapsableGroupBox.gCollapsableGroupBox.ControlBoxStyleEnum.PlusMinus
        Me.GCollapsableGroupBox1.Controls.Add(Me.cmbTransactionDefaults)
        Me.GCollapsableGroupBox1.DynamicControl = False
        Me.GCollapsableGroupBox1.ExpandedHighlightImage = CType(resources.GetObject("GCollapsableGroupBox1.ExpandedHighlightImage"), System.Drawing.Bitmap)
        Me.GCollapsableGroupBox1.ExpandedImage = CType(resources.GetObject("GCollapsableGroupBox1.ExpandedImage"), System.Drawing.Bitmap)
        Me.GCollapsableGroupBox1.Name = "GCollapsableGroupBox1"
        Me.GCollapsableGroupBox1.PaneOutlineColor = System.Drawing.Color.Transparent
        Me.GCollapsableGroupBox1.PaneRenderMode = gCollapsableGroupBox.gCollapsableGroupBox.RenderMode.Professional
        Me.GCollapsableGroupBox1.PaneUsesGradient = True
        Me.GCollapsableGroupBox1.TooltipText = "Default FennoZa S1 communication configurations"
        '
        'cmbTransactionDefaults
        '
        Me.cmbTransactionDefaults.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbTransactionDefaults.FormattingEnabled = True
        resources.ApplyResources(Me.cmbTransactionDefaults, "cmbTransactionDefaults")
        Me.cmbTransactionDefaults.Name = "cmbTransactionDefaults"
        '
        'tabOptions
        '
        Me.tabOptions.Controls.Add(Me.tabPageCourierComms)
        Me.tabOptions.Controls.Add(Me.tabPageVDEWComms)
        Me.tabOptions.Controls.Add(Me.tabPageFTPComms)
        resources.ApplyResources(Me.tabOptions, "tabOptions")
        Me.tabOptions.Multiline = True
        Me.tabOptions.Name = "tabOptions"
        Me.tabOptions.SelectedIndex = 0
        Me.MyHelpProvider.SetShowHelp(Me.tabOptions, CType(resources.GetObject("tabOptions.ShowHelp"), Boolean))
        Me.tabOptions.Tag = ""
        '
        'tabPageVDEWComms
        '
        Me.tabPageVDEWComms.Controls.Add(Me.GCollapsableGroupBox6)
        Me.tabPageVDEWComms.Controls.Add(Me.GCollapsableGroupBox5)
        resources.ApplyResources(Me.tabPageVDEWComms, "tabPageVDEWComms")
        Me.tabPageVDEWComms.Name = "tabPageVDEWComms"
        Me.tabPageVDEWComms.UseVisualStyleBackColor = True
        '
        'GCollapsableGroupBox6
        '
        Me.GCollapsableGroupBox6.BackColor = System.Drawing.Color.Transparent
        resources.ApplyResources(Me.GCollapsableGroupBox6, "GCollapsableGroupBox6")
        Me.GCollapsableGroupBox6.BorderStyle = System.Windows.Forms.Border3DStyle.Flat
        Me.GCollapsableGroupBox6.CanToggle = False
        Me.GCollapsableGroupBox6.CaptionFont = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GCollapsableGroupBox6.CaptionFormatFlag = gCollapsableGroupBox.gCollapsableGroupBox.FormatFlag.Wrap
        Me.GCollapsableGroupBox6.CaptionHeight = 20
        Me.GCollapsableGroupBox6.CaptionStyle = gCollapsableGroupBox.gCollapsableGroupBox.CaptionStyleEnum.Normal
        Me.GCollapsableGroupBox6.CaptionTextAlign = gCollapsableGroupBox.gCollapsableGroupBox.CaptionTextAlignment.Left
        Me.GCollapsableGroupBox6.CollapsedHighlightImage = CType(resources.GetObject("GCollapsableGroupBox6.CollapsedHighlightImage"), System.Drawing.Bitmap)
        Me.GCollapsableGroupBox6.CollapsedImage = CType(resources.GetObject("GCollapsableGroupBox6.CollapsedImage"), System.Drawing.Bitmap)
        Me.GCollapsableGroupBox6.ControlBoxStyle = gCollapsableGroupBox.gCollapsableGroupBox.ControlBoxStyleEnum.PlusMinus
        Me.GCollapsableGroupBox6.Controls.Add(Me.Label9)
        Me.GCollapsableGroupBox6.Controls.Add(Me.numTimeout103)
        Me.GCollapsableGroupBox6.DynamicControl = False
        Me.GCollapsableGroupBox6.ExpandedHighlightImage = CType(resources.GetObject("GCollapsableGroupBox6.ExpandedHighlightImage"), System.Drawing.Bitmap)
        Me.GCollapsableGroupBox6.ExpandedImage = CType(resources.GetObject("GCollapsableGroupBox6.ExpandedImage"), System.Drawing.Bitmap)
        Me.GCollapsableGroupBox6.Name = "GCollapsableGroupBox6"
        Me.GCollapsableGroupBox6.PaneOutlineColor = System.Drawing.Color.Transparent
        Me.GCollapsableGroupBox6.PaneRenderMode = gCollapsableGroupBox.gCollapsableGroupBox.RenderMode.Professional
        Me.GCollapsableGroupBox6.PaneUsesGradient = True
        Me.MyHelpProvider.SetShowHelp(Me.GCollapsableGroupBox6, CType(resources.GetObject("GCollapsableGroupBox6.ShowHelp"), Boolean))
        Me.GCollapsableGroupBox6.TooltipText = "Courier transaction values"
        '
        'Label9
        '
        resources.ApplyResources(Me.Label9, "Label9")
        Me.Label9.Name = "Label9"
        Me.MyHelpProvider.SetShowHelp(Me.Label9, CType(resources.GetObject("Label9.ShowHelp"), Boolean))
        '
        'numTimeout103
        '
        resources.ApplyResources(Me.numTimeout103, "numTimeout103")
        Me.numTimeout103.Maximum = New Decimal(New Integer() {100000, 0, 0, 0})
        Me.numTimeout103.Name = "numTimeout103"
        Me.MyHelpProvider.SetShowHelp(Me.numTimeout103, CType(resources.GetObject("numTimeout103.ShowHelp"), Boolean))
        '
        'GCollapsableGroupBox5
        '
        Me.GCollapsableGroupBox5.BackColor = System.Drawing.Color.Transparent
        resources.ApplyResources(Me.GCollapsableGroupBox5, "GCollapsableGroupBox5")
        Me.GCollapsableGroupBox5.BorderStyle = System.Windows.Forms.Border3DStyle.Flat
        Me.GCollapsableGroupBox5.CanToggle = False
        Me.GCollapsableGroupBox5.CaptionFont = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GCollapsableGroupBox5.CaptionFormatFlag = gCollapsableGroupBox.gCollapsableGroupBox.FormatFlag.Wrap
        Me.GCollapsableGroupBox5.CaptionHeight = 20
        Me.GCollapsableGroupBox5.CaptionStyle = gCollapsableGroupBox.gCollapsableGroupBox.CaptionStyleEnum.Normal
        Me.GCollapsableGroupBox5.CaptionTextAlign = gCollapsableGroupBox.gCollapsableGroupBox.CaptionTextAlignment.Left
        Me.GCollapsableGroupBox5.CollapsedHighlightImage = CType(resources.GetObject("GCollapsableGroupBox5.CollapsedHighlightImage"), System.Drawing.Bitmap)
        Me.GCollapsableGroupBox5.CollapsedImage = CType(resources.GetObject("GCollapsableGroupBox5.CollapsedImage"), System.Drawing.Bitmap)
        Me.GCollapsableGroupBox5.ControlBoxStyle = gCollapsableGroupBox.gCollapsableGroupBox.ControlBoxStyleEnum.PlusMinus
        Me.GCollapsableGroupBox5.Controls.Add(Me.numDefaultAddress_103)
        Me.GCollapsableGroupBox5.Controls.Add(Me.chkUseDefaultAddress_103)
        Me.GCollapsableGroupBox5.Controls.Add(Me.cmbBaudRate103)
        Me.GCollapsableGroupBox5.Controls.Add(Me.cmbPorts103)
        Me.GCollapsableGroupBox5.Controls.Add(Me.cmbParity103)
        Me.GCollapsableGroupBox5.Controls.Add(Me.Label1)
        Me.GCollapsableGroupBox5.Controls.Add(Me.Label2)
        Me.GCollapsableGroupBox5.Controls.Add(Me.Label3)
        Me.GCollapsableGroupBox5.DynamicControl = False
        Me.GCollapsableGroupBox5.ExpandedHighlightImage = CType(resources.GetObject("GCollapsableGroupBox5.ExpandedHighlightImage"), System.Drawing.Bitmap)
        Me.GCollapsableGroupBox5.ExpandedImage = CType(resources.GetObject("GCollapsableGroupBox5.ExpandedImage"), System.Drawing.Bitmap)
        Me.GCollapsableGroupBox5.Name = "GCollapsableGroupBox5"
        Me.GCollapsableGroupBox5.PaneOutlineColor = System.Drawing.Color.Transparent
        Me.GCollapsableGroupBox5.PaneRenderMode = gCollapsableGroupBox.gCollapsableGroupBox.RenderMode.Professional
        Me.GCollapsableGroupBox5.PaneUsesGradient = True
        Me.MyHelpProvider.SetShowHelp(Me.GCollapsableGroupBox5, CType(resources.GetObject("GCollapsableGroupBox5.ShowHelp"), Boolean))
        Me.GCollapsableGroupBox5.TooltipText = "Serial port connection parameters"
        '
        'numDefaultAddress_103
        '
        resources.ApplyResources(Me.numDefaultAddress_103, "numDefaultAddress_103")
        Me.numDefaultAddress_103.Maximum = New Decimal(New Integer() {255, 0, 0, 0})
        Me.numDefaultAddress_103.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.numDefaultAddress_103.Name = "numDefaultAddress_103"
        Me.MyHelpProvider.SetShowHelp(Me.numDefaultAddress_103, CType(resources.GetObject("numDefaultAddress_103.ShowHelp"), Boolean))
        Me.numDefaultAddress_103.Value = New Decimal(New Integer() {1, 0, 0, 0})
        '
        'chkUseDefaultAddress_103
        '
        resources.ApplyResources(Me.chkUseDefaultAddress_103, "chkUseDefaultAddress_103")
        Me.chkUseDefaultAddress_103.Name = "chkUseDefaultAddress_103"
        Me.MyHelpProvider.SetShowHelp(Me.chkUseDefaultAddress_103, CType(resources.GetObject("chkUseDefaultAddress_103.ShowHelp"), Boolean))
        Me.chkUseDefaultAddress_103.UseVisualStyleBackColor = True
        '
        'cmbBaudRate103
        '
        Me.cmbBaudRate103.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbBaudRate103.FormattingEnabled = True
        resources.ApplyResources(Me.cmbBaudRate103, "cmbBaudRate103")
        Me.cmbBaudRate103.Name = "cmbBaudRate103"
        Me.MyHelpProvider.SetShowHelp(Me.cmbBaudRate103, CType(resources.GetObject("cmbBaudRate103.ShowHelp"), Boolean))
        '
        'cmbPorts103
        '
        Me.cmbPorts103.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbPorts103.FormattingEnabled = True
        resources.ApplyResources(Me.cmbPorts103, "cmbPorts103")
        Me.cmbPorts103.Name = "cmbPorts103"
        Me.MyHelpProvider.SetShowHelp(Me.cmbPorts103, CType(resources.GetObject("cmbPorts103.ShowHelp"), Boolean))
        Me.cmbPorts103.Sorted = True
        '
        'cmbParity103
        '
        Me.cmbParity103.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbParity103.FormattingEnabled = True
        resources.ApplyResources(Me.cmbParity103, "cmbParity103")
        Me.cmbParity103.Name = "cmbParity103"
        Me.MyHelpProvider.SetShowHelp(Me.cmbParity103, CType(resources.GetObject("cmbParity103.ShowHelp"), Boolean))
        Me.cmbParity103.Sorted = True
        '
        'Label1
        '
        resources.ApplyResources(Me.Label1, "Label1")
        Me.Label1.Name = "Label1"
        Me.MyHelpProvider.SetShowHelp(Me.Label1, CType(resources.GetObject("Label1.ShowHelp"), Boolean))
        '
        'Label2
        '
        resources.ApplyResources(Me.Label2, "Label2")
        Me.Label2.Name = "Label2"
        Me.MyHelpProvider.SetShowHelp(Me.Label2, CType(resources.GetObject("Label2.ShowHelp"), Boolean))
        '
        'Label3
        '
        resources.ApplyResources(Me.Label3, "Label3")
        Me.Label3.Name = "Label3"
        Me.MyHelpProvider.SetShowHelp(Me.Label3, CType(resources.GetObject("Label3.ShowHelp"), Boolean))
        '
        'tabPageFTPComms
        '
        Me.tabPageFTPComms.Controls.Add(Me.GCollapsableGroupBox4)
        Me.MyHelpProvider.SetHelpKeyword(Me.tabPageFTPComms, resources.GetString("tabPageFTPComms.HelpKeyword"))
        Me.MyHelpProvider.SetHelpNavigator(Me.tabPageFTPComms, CType(resources.GetObject("tabPageFTPComms.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        resources.ApplyResources(Me.tabPageFTPComms, "tabPageFTPComms")
        Me.tabPageFTPComms.Name = "tabPageFTPComms"
        Me.MyHelpProvider.SetShowHelp(Me.tabPageFTPComms, CType(resources.GetObject("tabPageFTPComms.ShowHelp"), Boolean))
        Me.tabPageFTPComms.Tag = ""
        Me.tabPageFTPComms.UseVisualStyleBackColor = True
        '
        'GCollapsableGroupBox4
        '
        Me.GCollapsableGroupBox4.BackColor = System.Drawing.Color.Transparent
        resources.ApplyResources(Me.GCollapsableGroupBox4, "GCollapsableGroupBox4")
        Me.GCollapsableGroupBox4.BorderStyle = System.Windows.Forms.Border3DStyle.Flat
        Me.GCollapsableGroupBox4.CanToggle = False
        Me.GCollapsableGroupBox4.CaptionFont = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GCollapsableGroupBox4.CaptionFormatFlag = gCollapsableGroupBox.gCollapsableGroupBox.FormatFlag.Wrap
        Me.GCollapsableGroupBox4.CaptionHeight = 20
        Me.GCollapsableGroupBox4.CaptionStyle = gCollapsableGroupBox.gCollapsableGroupBox.CaptionStyleEnum.Normal
        Me.GCollapsableGroupBox4.CaptionTextAlign = gCollapsableGroupBox.gCollapsableGroupBox.CaptionTextAlignment.Left
        Me.GCollapsableGroupBox4.CollapsedHighlightImage = CType(resources.GetObject("GCollapsableGroupBox4.CollapsedHighlightImage"), System.Drawing.Bitmap)
        Me.GCollapsableGroupBox4.CollapsedImage = CType(resources.GetObject("GCollapsableGroupBox4.CollapsedImage"), System.Drawing.Bitmap)
        Me.GCollapsableGroupBox4.ControlBoxStyle = gCollapsableGroupBox.gCollapsableGroupBox.ControlBoxStyleEnum.PlusMinus
        Me.GCollapsableGroupBox4.Controls.Add(Me.ipcFTPAddr)
        Me.GCollapsableGroupBox4.Controls.Add(Me.chkUseDefaultFTPAddr)
        Me.GCollapsableGroupBox4.DynamicControl = False
        Me.GCollapsableGroupBox4.ExpandedHighlightImage = CType(resources.GetObject("GCollapsableGroupBox4.ExpandedHighlightImage"), System.Drawing.Bitmap)
        Me.GCollapsableGroupBox4.ExpandedImage = CType(resources.GetObject("GCollapsableGroupBox4.ExpandedImage"), System.Drawing.Bitmap)
        Me.GCollapsableGroupBox4.Name = "GCollapsableGroupBox4"
        Me.GCollapsableGroupBox4.PaneOutlineColor = System.Drawing.Color.Transparent
        Me.GCollapsableGroupBox4.PaneRenderMode = gCollapsableGroupBox.gCollapsableGroupBox.RenderMode.Professional
        Me.GCollapsableGroupBox4.PaneUsesGradient = True
        Me.GCollapsableGroupBox4.TooltipText = "Serial port connection parameters"
        '
        'ipcFTPAddr
        '
        resources.ApplyResources(Me.ipcFTPAddr, "ipcFTPAddr")
        Me.ipcFTPAddr.BackColor = System.Drawing.SystemColors.Window
        Me.ipcFTPAddr.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.ipcFTPAddr.Name = "ipcFTPAddr"
        Me.ipcFTPAddr.ReadOnly = False
        '
        'chkUseDefaultFTPAddr
        '
        resources.ApplyResources(Me.chkUseDefaultFTPAddr, "chkUseDefaultFTPAddr")
        Me.chkUseDefaultFTPAddr.Name = "chkUseDefaultFTPAddr"
        Me.chkUseDefaultFTPAddr.UseVisualStyleBackColor = True
        '
        'frmOptionsTab
        '
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.tabOptions)
        Me.Name = "frmOptionsTab"
        Me.tabPageCourierComms.ResumeLayout(False)
        Me.GCollapsableGroupBox3.ResumeLayout(False)
        CType(Me.numGlobalTransmitTime, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.numBusyHoldOffTime, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.numTransmitDelayTime, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.numBusyCount, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.numTryCount, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.numResetResponseTime, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.numResponseTime, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GCollapsableGroupBox2.ResumeLayout(False)
        Me.GCollapsableGroupBox2.PerformLayout()
        CType(Me.numDefaultAddress_Serial, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GCollapsableGroupBox1.ResumeLayout(False)
        Me.tabOptions.ResumeLayout(False)
        Me.tabPageVDEWComms.ResumeLayout(False)
        Me.GCollapsableGroupBox6.ResumeLayout(False)
        CType(Me.numTimeout103, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GCollapsableGroupBox5.ResumeLayout(False)
        Me.GCollapsableGroupBox5.PerformLayout()
        CType(Me.numDefaultAddress_103, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tabPageFTPComms.ResumeLayout(False)
        Me.GCollapsableGroupBox4.ResumeLayout(False)
        Me.GCollapsableGroupBox4.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents tabPageCourierComms As System.Windows.Forms.TabPage
    Friend WithEvents cmbTransactionDefaults As System.Windows.Forms.ComboBox
    Friend WithEvents lblGlobalTransmitTime As System.Windows.Forms.Label
    Friend WithEvents numGlobalTransmitTime As System.Windows.Forms.NumericUpDown
    Friend WithEvents lblTransmitDelayTime As System.Windows.Forms.Label
    Friend WithEvents numTransmitDelayTime As System.Windows.Forms.NumericUpDown
    Friend WithEvents lblTryCount As System.Windows.Forms.Label
    Friend WithEvents numTryCount As System.Windows.Forms.NumericUpDown
    Friend WithEvents lblResponseTime As System.Windows.Forms.Label
    Friend WithEvents numResponseTime As System.Windows.Forms.NumericUpDown
    Friend WithEvents lblResetResponseTime As System.Windows.Forms.Label
    Friend WithEvents numResetResponseTime As System.Windows.Forms.NumericUpDown
    Friend WithEvents lblBusyCount As System.Windows.Forms.Label
    Friend WithEvents numBusyCount As System.Windows.Forms.NumericUpDown
    Friend WithEvents lblBusyHoldOffTime As System.Windows.Forms.Label
    Friend WithEvents numBusyHoldOffTime As System.Windows.Forms.NumericUpDown
    Friend WithEvents chkUseDefaultAddress_Serial As System.Windows.Forms.CheckBox
    Friend WithEvents numDefaultAddress_Serial As System.Windows.Forms.NumericUpDown
    Friend WithEvents cmbFrameType As System.Windows.Forms.ComboBox
    Friend WithEvents lblFrameType As System.Windows.Forms.Label
    Friend WithEvents lblBaudRate As System.Windows.Forms.Label
    Friend WithEvents lblComPort As System.Windows.Forms.Label
    Friend WithEvents cmbPorts As System.Windows.Forms.ComboBox
    Friend WithEvents cmbBaudRate As System.Windows.Forms.ComboBox
    Friend WithEvents tabOptions As System.Windows.Forms.TabControl
    Friend WithEvents tabPageFTPComms As System.Windows.Forms.TabPage
    Friend WithEvents GCollapsableGroupBox2 As gCollapsableGroupBox.gCollapsableGroupBox
    Friend WithEvents GCollapsableGroupBox1 As gCollapsableGroupBox.gCollapsableGroupBox
    Friend WithEvents GCollapsableGroupBox3 As gCollapsableGroupBox.gCollapsableGroupBox
    Friend WithEvents GCollapsableGroupBox4 As gCollapsableGroupBox.gCollapsableGroupBox
    Friend WithEvents ipcFTPAddr As IPAddressControlLib.IPAddressControl
    Friend WithEvents chkUseDefaultFTPAddr As System.Windows.Forms.CheckBox
    Public WithEvents MyHelpProvider As System.Windows.Forms.HelpProvider
    Friend WithEvents tabPageVDEWComms As System.Windows.Forms.TabPage

    'these relate to IEC103 settings
    Friend WithEvents GCollapsableGroupBox5 As gCollapsableGroupBox.gCollapsableGroupBox
    Friend WithEvents numDefaultAddress_103 As System.Windows.Forms.NumericUpDown
    Friend WithEvents chkUseDefaultAddress_103 As System.Windows.Forms.CheckBox
    Friend WithEvents cmbBaudRate103 As System.Windows.Forms.ComboBox
    Friend WithEvents cmbPorts103 As System.Windows.Forms.ComboBox
    Friend WithEvents cmbParity103 As System.Windows.Forms.ComboBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents GCollapsableGroupBox6 As gCollapsableGroupBox.gCollapsableGroupBox
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents numTimeout103 As System.Windows.Forms.NumericUpDown

End Class
