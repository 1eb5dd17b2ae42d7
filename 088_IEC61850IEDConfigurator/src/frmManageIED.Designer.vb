<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmManageIED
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmManageIED))
        Me.TableLayoutPanel1 = New IEC61850_IED_Configurator.gTLP()
        Me.Wizard_ToolStrip = New System.Windows.Forms.ToolStrip()
        Me.Logoff_ToolStripButton = New System.Windows.Forms.ToolStripButton()
        Me.Close_ToolStripButton = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator()
        Me.Refresh_ToolStripButton = New System.Windows.Forms.ToolStripButton()
        Me.Switch_banksToolStripButton = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.ExtractICD_ToolStripButton = New System.Windows.Forms.ToolStripButton()
        Me.cgBoxList = New gCollapsableGroupBox.gCollapsableGroupBoxList()
        Me.cgBoxInactive = New gCollapsableGroupBox.gCollapsableGroupBox()
        Me.cmdExtractInActive = New System.Windows.Forms.Button()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.txtSCLFileVersion_InActive = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.txtSCLFileID_InActive = New System.Windows.Forms.TextBox()
        Me.cgBoxActive = New gCollapsableGroupBox.gCollapsableGroupBox()
        Me.cmdExtractActive = New System.Windows.Forms.Button()
        Me.lblSCLFileVersion_Active_Title = New System.Windows.Forms.Label()
        Me.txtSCLFileVersion_Active = New System.Windows.Forms.TextBox()
        Me.txtSCLFileID_Active = New System.Windows.Forms.TextBox()
        Me.lblSCLFileID_Active_Title = New System.Windows.Forms.Label()
        Me.KeepAlive_Timer = New System.Windows.Forms.Timer(Me.components)
        Me.MyHelpProvider = New System.Windows.Forms.HelpProvider()
        Me.TableLayoutPanel1.SuspendLayout()
        Me.Wizard_ToolStrip.SuspendLayout()
        Me.cgBoxList.SuspendLayout()
        Me.cgBoxInactive.SuspendLayout()
        Me.cgBoxActive.SuspendLayout()
        Me.SuspendLayout()
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.BackColor = System.Drawing.SystemColors.Window
        Me.TableLayoutPanel1.CellBorderStyle = System.Windows.Forms.TableLayoutPanelCellBorderStyle.[Single]
        Me.TableLayoutPanel1.ColumnCount = 1
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel1.Controls.Add(Me.Wizard_ToolStrip, 0, 1)
        Me.TableLayoutPanel1.Controls.Add(Me.cgBoxList, 0, 0)
        Me.TableLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(0, 0)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 2
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 35.0!))
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(568, 367)
        Me.TableLayoutPanel1.TabIndex = 0
        '
        'Wizard_ToolStrip
        '
        Me.Wizard_ToolStrip.AllowMerge = False
        Me.Wizard_ToolStrip.AutoSize = False
        Me.Wizard_ToolStrip.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Wizard_ToolStrip.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.Wizard_ToolStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.Logoff_ToolStripButton, Me.Close_ToolStripButton, Me.ToolStripSeparator2, Me.Refresh_ToolStripButton, Me.Switch_banksToolStripButton, Me.ToolStripSeparator1, Me.ExtractICD_ToolStripButton})
        Me.Wizard_ToolStrip.Location = New System.Drawing.Point(1, 331)
        Me.Wizard_ToolStrip.Name = "Wizard_ToolStrip"
        Me.Wizard_ToolStrip.Size = New System.Drawing.Size(566, 35)
        Me.Wizard_ToolStrip.Stretch = True
        Me.Wizard_ToolStrip.TabIndex = 3
        Me.Wizard_ToolStrip.TabStop = True
        '
        'Logoff_ToolStripButton
        '
        Me.Logoff_ToolStripButton.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right
        Me.Logoff_ToolStripButton.AutoSize = False
        Me.Logoff_ToolStripButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.Logoff_ToolStripButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.Logoff_ToolStripButton.Margin = New System.Windows.Forms.Padding(0, 1, 3, 2)
        Me.Logoff_ToolStripButton.Name = "Logoff_ToolStripButton"
        Me.Logoff_ToolStripButton.Size = New System.Drawing.Size(82, 28)
        Me.Logoff_ToolStripButton.Text = "Log Off"
        Me.Logoff_ToolStripButton.ToolTipText = "Log Off"
        '
        'Close_ToolStripButton
        '
        Me.Close_ToolStripButton.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right
        Me.Close_ToolStripButton.AutoSize = False
        Me.Close_ToolStripButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.Close_ToolStripButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.Close_ToolStripButton.Margin = New System.Windows.Forms.Padding(0, 1, 3, 2)
        Me.Close_ToolStripButton.Name = "Close_ToolStripButton"
        Me.Close_ToolStripButton.Size = New System.Drawing.Size(82, 28)
        Me.Close_ToolStripButton.Text = "Close"
        Me.Close_ToolStripButton.ToolTipText = "Close window"
        '
        'ToolStripSeparator2
        '
        Me.ToolStripSeparator2.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right
        Me.ToolStripSeparator2.AutoSize = False
        Me.ToolStripSeparator2.Margin = New System.Windows.Forms.Padding(0, 0, 10, 0)
        Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
        Me.ToolStripSeparator2.Size = New System.Drawing.Size(6, 31)
        '
        'Refresh_ToolStripButton
        '
        Me.Refresh_ToolStripButton.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right
        Me.Refresh_ToolStripButton.Image = My.Resources.mobsync
        Me.Refresh_ToolStripButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.Refresh_ToolStripButton.Margin = New System.Windows.Forms.Padding(0, 1, 25, 2)
        Me.Refresh_ToolStripButton.Name = "Refresh_ToolStripButton"
        Me.Refresh_ToolStripButton.Size = New System.Drawing.Size(96, 32)
        Me.Refresh_ToolStripButton.Text = "Refresh banks"
        Me.Refresh_ToolStripButton.ToolTipText = "Refresh configuration bank details"
        '
        'Switch_banksToolStripButton
        '
        Me.Switch_banksToolStripButton.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right
        Me.Switch_banksToolStripButton.Image = My.Resources.Switch_banks
        Me.Switch_banksToolStripButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.Switch_banksToolStripButton.Margin = New System.Windows.Forms.Padding(0, 1, 2, 2)
        Me.Switch_banksToolStripButton.Name = "Switch_banksToolStripButton"
        Me.Switch_banksToolStripButton.Size = New System.Drawing.Size(89, 32)
        Me.Switch_banksToolStripButton.Text = "Switch banks"
        Me.Switch_banksToolStripButton.ToolTipText = "Switch configuration banks in IED"
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right
        Me.ToolStripSeparator1.Margin = New System.Windows.Forms.Padding(0, 0, 25, 0)
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(6, 35)
        '
        'ExtractICD_ToolStripButton
        '
        Me.ExtractICD_ToolStripButton.Image = My.Resources.ICDSelect
        Me.ExtractICD_ToolStripButton.ImageTransparentColor = System.Drawing.Color.White
        Me.ExtractICD_ToolStripButton.Name = "ExtractICD_ToolStripButton"
        Me.ExtractICD_ToolStripButton.Size = New System.Drawing.Size(100, 32)
        Me.ExtractICD_ToolStripButton.Text = "Extract ICD file"
        Me.ExtractICD_ToolStripButton.ToolTipText = "Extract ICD file from IED"
        '
        'cgBoxList
        '
        Me.cgBoxList.AutoScroll = True
        Me.cgBoxList.BackColor = System.Drawing.Color.White
        Me.cgBoxList.BackColorDark = System.Drawing.Color.White
        Me.cgBoxList.BackColorLight = System.Drawing.Color.White
        Me.cgBoxList.BackgroundRenderMode = gCollapsableGroupBox.gCollapsableGroupBoxList.RenderMode.Professional
        Me.cgBoxList.Controls.Add(Me.cgBoxInactive)
        Me.cgBoxList.Controls.Add(Me.cgBoxActive)
        Me.cgBoxList.Dock = System.Windows.Forms.DockStyle.Fill
        Me.cgBoxList.Location = New System.Drawing.Point(1, 1)
        Me.cgBoxList.Margin = New System.Windows.Forms.Padding(0)
        Me.cgBoxList.Name = "cgBoxList"
        Me.cgBoxList.Size = New System.Drawing.Size(566, 329)
        Me.cgBoxList.TabIndex = 4
        Me.cgBoxList.TitleColorBegin = System.Drawing.Color.FromArgb(CType(CType(123, Byte), Integer), CType(CType(162, Byte), Integer), CType(CType(239, Byte), Integer))
        Me.cgBoxList.TitleColorEnd = System.Drawing.Color.White
        Me.cgBoxList.TitleFont = Nothing
        '
        'cgBoxInactive
        '
        Me.cgBoxInactive.BackColor = System.Drawing.Color.Transparent
        Me.cgBoxInactive.BackgroundImage = CType(resources.GetObject("cgBoxInactive.BackgroundImage"), System.Drawing.Image)
        Me.cgBoxInactive.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.cgBoxInactive.BorderStyle = System.Windows.Forms.Border3DStyle.Flat
        Me.cgBoxInactive.CaptionFont = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cgBoxInactive.CaptionFormatFlag = gCollapsableGroupBox.gCollapsableGroupBox.FormatFlag.NoWrap
        Me.cgBoxInactive.CaptionHeight = 20
        Me.cgBoxInactive.CaptionStyle = gCollapsableGroupBox.gCollapsableGroupBox.CaptionStyleEnum.Normal
        Me.cgBoxInactive.CaptionText = "Inactive bank"
        Me.cgBoxInactive.CaptionTextAlign = gCollapsableGroupBox.gCollapsableGroupBox.CaptionTextAlignment.Left
        Me.cgBoxInactive.CollapsedHighlightImage = CType(resources.GetObject("cgBoxInactive.CollapsedHighlightImage"), System.Drawing.Bitmap)
        Me.cgBoxInactive.CollapsedImage = CType(resources.GetObject("cgBoxInactive.CollapsedImage"), System.Drawing.Bitmap)
        Me.cgBoxInactive.ControlBoxStyle = gCollapsableGroupBox.gCollapsableGroupBox.ControlBoxStyleEnum.PlusMinus
        Me.cgBoxInactive.Controls.Add(Me.cmdExtractInActive)
        Me.cgBoxInactive.Controls.Add(Me.Label2)
        Me.cgBoxInactive.Controls.Add(Me.txtSCLFileVersion_InActive)
        Me.cgBoxInactive.Controls.Add(Me.Label1)
        Me.cgBoxInactive.Controls.Add(Me.txtSCLFileID_InActive)
        Me.cgBoxInactive.ExpandedHighlightImage = CType(resources.GetObject("cgBoxInactive.ExpandedHighlightImage"), System.Drawing.Bitmap)
        Me.cgBoxInactive.ExpandedImage = CType(resources.GetObject("cgBoxInactive.ExpandedImage"), System.Drawing.Bitmap)
        Me.cgBoxInactive.Location = New System.Drawing.Point(20, 163)
        Me.cgBoxInactive.Name = "cgBoxInactive"
        Me.cgBoxInactive.Padding = New System.Windows.Forms.Padding(0, 20, 0, 0)
        Me.cgBoxInactive.PaneOutlineColor = System.Drawing.Color.Transparent
        Me.cgBoxInactive.PaneRenderMode = gCollapsableGroupBox.gCollapsableGroupBox.RenderMode.Professional
        Me.cgBoxInactive.PaneUsesGradient = True
        Me.cgBoxInactive.Size = New System.Drawing.Size(526, 148)
        Me.cgBoxInactive.TabIndex = 1
        Me.cgBoxInactive.Tag = 0
        Me.cgBoxInactive.TooltipText = "Inactive configuration bank details"
        '
        'cmdExtractInActive
        '
        Me.cmdExtractInActive.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdExtractInActive.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.cmdExtractInActive.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.cmdExtractInActive.Location = New System.Drawing.Point(378, 112)
        Me.cmdExtractInActive.Name = "cmdExtractInActive"
        Me.cmdExtractInActive.Size = New System.Drawing.Size(125, 23)
        Me.cmdExtractInActive.TabIndex = 9
        Me.cmdExtractInActive.Text = "Extract Configuration"
        '
        'Label2
        '
        Me.Label2.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.Label2.AutoSize = True
        Me.Label2.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.Label2.Location = New System.Drawing.Point(81, 66)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(87, 13)
        Me.Label2.TabIndex = 3
        Me.Label2.Text = "SCL File Version:"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtSCLFileVersion_InActive
        '
        Me.txtSCLFileVersion_InActive.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.txtSCLFileVersion_InActive.Location = New System.Drawing.Point(184, 63)
        Me.txtSCLFileVersion_InActive.Name = "txtSCLFileVersion_InActive"
        Me.txtSCLFileVersion_InActive.Size = New System.Drawing.Size(269, 20)
        Me.txtSCLFileVersion_InActive.TabIndex = 11
        '
        'Label1
        '
        Me.Label1.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.Label1.AutoSize = True
        Me.Label1.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.Label1.Location = New System.Drawing.Point(81, 31)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(63, 13)
        Me.Label1.TabIndex = 2
        Me.Label1.Text = "SCL File ID:"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtSCLFileID_InActive
        '
        Me.txtSCLFileID_InActive.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.txtSCLFileID_InActive.Location = New System.Drawing.Point(184, 28)
        Me.txtSCLFileID_InActive.Name = "txtSCLFileID_InActive"
        Me.txtSCLFileID_InActive.Size = New System.Drawing.Size(269, 20)
        Me.txtSCLFileID_InActive.TabIndex = 10
        '
        'cgBoxActive
        '
        Me.cgBoxActive.BackColor = System.Drawing.Color.Transparent
        Me.cgBoxActive.BackgroundImage = CType(resources.GetObject("cgBoxActive.BackgroundImage"), System.Drawing.Image)
        Me.cgBoxActive.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.cgBoxActive.BorderStyle = System.Windows.Forms.Border3DStyle.Flat
        Me.cgBoxActive.CaptionFont = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cgBoxActive.CaptionFormatFlag = gCollapsableGroupBox.gCollapsableGroupBox.FormatFlag.NoWrap
        Me.cgBoxActive.CaptionHeight = 20
        Me.cgBoxActive.CaptionStyle = gCollapsableGroupBox.gCollapsableGroupBox.CaptionStyleEnum.Normal
        Me.cgBoxActive.CaptionText = "Active bank"
        Me.cgBoxActive.CaptionTextAlign = gCollapsableGroupBox.gCollapsableGroupBox.CaptionTextAlignment.Left
        Me.cgBoxActive.CollapsedHighlightImage = CType(resources.GetObject("cgBoxActive.CollapsedHighlightImage"), System.Drawing.Bitmap)
        Me.cgBoxActive.CollapsedImage = CType(resources.GetObject("cgBoxActive.CollapsedImage"), System.Drawing.Bitmap)
        Me.cgBoxActive.ControlBoxStyle = gCollapsableGroupBox.gCollapsableGroupBox.ControlBoxStyleEnum.PlusMinus
        Me.cgBoxActive.Controls.Add(Me.cmdExtractActive)
        Me.cgBoxActive.Controls.Add(Me.lblSCLFileVersion_Active_Title)
        Me.cgBoxActive.Controls.Add(Me.txtSCLFileVersion_Active)
        Me.cgBoxActive.Controls.Add(Me.txtSCLFileID_Active)
        Me.cgBoxActive.Controls.Add(Me.lblSCLFileID_Active_Title)
        Me.cgBoxActive.ExpandedHighlightImage = CType(resources.GetObject("cgBoxActive.ExpandedHighlightImage"), System.Drawing.Bitmap)
        Me.cgBoxActive.ExpandedImage = CType(resources.GetObject("cgBoxActive.ExpandedImage"), System.Drawing.Bitmap)
        Me.cgBoxActive.Location = New System.Drawing.Point(20, 9)
        Me.cgBoxActive.Name = "cgBoxActive"
        Me.cgBoxActive.Padding = New System.Windows.Forms.Padding(0, 20, 0, 0)
        Me.cgBoxActive.PaneOutlineColor = System.Drawing.Color.Transparent
        Me.cgBoxActive.PaneRenderMode = gCollapsableGroupBox.gCollapsableGroupBox.RenderMode.Professional
        Me.cgBoxActive.PaneUsesGradient = True
        Me.cgBoxActive.Size = New System.Drawing.Size(526, 148)
        Me.cgBoxActive.TabIndex = 0
        Me.cgBoxActive.Tag = 1
        Me.cgBoxActive.TooltipText = "Active configuration bank details"
        '
        'cmdExtractActive
        '
        Me.cmdExtractActive.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdExtractActive.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.cmdExtractActive.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.cmdExtractActive.Location = New System.Drawing.Point(378, 113)
        Me.cmdExtractActive.Name = "cmdExtractActive"
        Me.cmdExtractActive.Size = New System.Drawing.Size(125, 23)
        Me.cmdExtractActive.TabIndex = 6
        Me.cmdExtractActive.Text = "Extract Configuration"
        '
        'lblSCLFileVersion_Active_Title
        '
        Me.lblSCLFileVersion_Active_Title.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.lblSCLFileVersion_Active_Title.AutoSize = True
        Me.lblSCLFileVersion_Active_Title.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.lblSCLFileVersion_Active_Title.Location = New System.Drawing.Point(81, 67)
        Me.lblSCLFileVersion_Active_Title.Name = "lblSCLFileVersion_Active_Title"
        Me.lblSCLFileVersion_Active_Title.Size = New System.Drawing.Size(87, 13)
        Me.lblSCLFileVersion_Active_Title.TabIndex = 2
        Me.lblSCLFileVersion_Active_Title.Text = "SCL File Version:"
        Me.lblSCLFileVersion_Active_Title.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtSCLFileVersion_Active
        '
        Me.txtSCLFileVersion_Active.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.txtSCLFileVersion_Active.Location = New System.Drawing.Point(184, 64)
        Me.txtSCLFileVersion_Active.Name = "txtSCLFileVersion_Active"
        Me.txtSCLFileVersion_Active.Size = New System.Drawing.Size(269, 20)
        Me.txtSCLFileVersion_Active.TabIndex = 8
        '
        'txtSCLFileID_Active
        '
        Me.txtSCLFileID_Active.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.txtSCLFileID_Active.Location = New System.Drawing.Point(184, 28)
        Me.txtSCLFileID_Active.Name = "txtSCLFileID_Active"
        Me.txtSCLFileID_Active.Size = New System.Drawing.Size(269, 20)
        Me.txtSCLFileID_Active.TabIndex = 7
        '
        'lblSCLFileID_Active_Title
        '
        Me.lblSCLFileID_Active_Title.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.lblSCLFileID_Active_Title.AutoSize = True
        Me.lblSCLFileID_Active_Title.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.lblSCLFileID_Active_Title.Location = New System.Drawing.Point(81, 31)
        Me.lblSCLFileID_Active_Title.Name = "lblSCLFileID_Active_Title"
        Me.lblSCLFileID_Active_Title.Size = New System.Drawing.Size(63, 13)
        Me.lblSCLFileID_Active_Title.TabIndex = 1
        Me.lblSCLFileID_Active_Title.Text = "SCL File ID:"
        Me.lblSCLFileID_Active_Title.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'KeepAlive_Timer
        '
        Me.KeepAlive_Timer.Enabled = True
        Me.KeepAlive_Timer.Interval = 5000
        '
        'frmManageIED
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(568, 367)
        Me.ControlBox = False
        Me.Controls.Add(Me.TableLayoutPanel1)
        Me.DoubleBuffered = True
        Me.MyHelpProvider.SetHelpKeyword(Me, "configurationbanks.html")
        Me.MyHelpProvider.SetHelpNavigator(Me, System.Windows.Forms.HelpNavigator.Topic)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "frmManageIED"
        Me.MyHelpProvider.SetShowHelp(Me, True)
        Me.Text = "Manage IED"
        Me.WindowState = System.Windows.Forms.FormWindowState.Maximized
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.Wizard_ToolStrip.ResumeLayout(False)
        Me.Wizard_ToolStrip.PerformLayout()
        Me.cgBoxList.ResumeLayout(False)
        Me.cgBoxInactive.ResumeLayout(False)
        Me.cgBoxInactive.PerformLayout()
        Me.cgBoxActive.ResumeLayout(False)
        Me.cgBoxActive.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents Wizard_ToolStrip As System.Windows.Forms.ToolStrip
    Friend WithEvents Close_ToolStripButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents cgBoxList As gCollapsableGroupBox.gCollapsableGroupBoxList
    Friend WithEvents cgBoxInactive As gCollapsableGroupBox.gCollapsableGroupBox
    Friend WithEvents cgBoxActive As gCollapsableGroupBox.gCollapsableGroupBox
    Friend WithEvents lblSCLFileID_Active_Title As System.Windows.Forms.Label
    Friend WithEvents lblSCLFileVersion_Active_Title As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents cmdExtractActive As System.Windows.Forms.Button
    Friend WithEvents cmdExtractInActive As System.Windows.Forms.Button
    Friend WithEvents Refresh_ToolStripButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents Switch_banksToolStripButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ExtractICD_ToolStripButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents txtSCLFileID_Active As System.Windows.Forms.TextBox
    Friend WithEvents txtSCLFileVersion_Active As System.Windows.Forms.TextBox
    Friend WithEvents txtSCLFileID_InActive As System.Windows.Forms.TextBox
    Friend WithEvents txtSCLFileVersion_InActive As System.Windows.Forms.TextBox
    Friend WithEvents KeepAlive_Timer As System.Windows.Forms.Timer
    Friend WithEvents MyHelpProvider As System.Windows.Forms.HelpProvider
    Friend WithEvents TableLayoutPanel1 As IEC61850_IED_Configurator.gTLP
    Friend WithEvents Logoff_ToolStripButton As System.Windows.Forms.ToolStripButton
End Class
