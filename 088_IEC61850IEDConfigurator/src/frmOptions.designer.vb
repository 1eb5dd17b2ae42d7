<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmOptions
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmOptions))
        Me.tabPageGeneral = New System.Windows.Forms.TabPage()
        Me.GCollapsableGroupBox3 = New gCollapsableGroupBox.gCollapsableGroupBox()
        Me.chkLargeIcons = New System.Windows.Forms.CheckBox()
        Me.ResetDialogsButton = New System.Windows.Forms.Button()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.cmbLanguage = New System.Windows.Forms.ComboBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.lblLanguage = New System.Windows.Forms.Label()
        Me.numRecentFileList = New System.Windows.Forms.NumericUpDown()
        Me.lblRecentFileList = New System.Windows.Forms.Label()
        Me.GCollapsableGroupBox2 = New gCollapsableGroupBox.gCollapsableGroupBox()
        Me.chkWarnErrorsDownload = New System.Windows.Forms.CheckBox()
        Me.chkAlwaysActivateConfigurationAfterDownload = New System.Windows.Forms.CheckBox()
        Me.GCollapsableGroupBox1 = New gCollapsableGroupBox.gCollapsableGroupBox()
        Me.CBVersionList = New System.Windows.Forms.ComboBox()
        Me.lblSCLSchemaVersion = New System.Windows.Forms.Label()
        Me.IEC61850EditionCombo = New System.Windows.Forms.ComboBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.chkAlwaysInstallTemplate = New System.Windows.Forms.CheckBox()
        Me.ManageSchemas_Button = New System.Windows.Forms.Button()
        Me.chkAlwaysValidateAgainstSCL = New System.Windows.Forms.CheckBox()
        Me.tabOptions = New System.Windows.Forms.TabControl()
        Me.tabPageSclMngPolicy = New System.Windows.Forms.TabPage()
        Me.TransformationGCollapsableGroupBox = New gCollapsableGroupBox.gCollapsableGroupBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.AdvancedGroupBox = New System.Windows.Forms.GroupBox()
        Me.pbTransformOptions = New System.Windows.Forms.PictureBox()
        Me.AdvancedPrefixLabel = New System.Windows.Forms.Label()
        Me.AdvancedPrefixTextBox = New System.Windows.Forms.TextBox()
        Me.AdvancedPostfixLabel = New System.Windows.Forms.Label()
        Me.AdvancedPostfixTextBox = New System.Windows.Forms.TextBox()
        Me.AccessPointsGroupBox = New System.Windows.Forms.GroupBox()
        Me.OtherLabel = New System.Windows.Forms.Label()
        Me.OtherParametersTextBox = New System.Windows.Forms.TextBox()
        Me.ProcessBusComboBox = New System.Windows.Forms.ComboBox()
        Me.StationBusComboBox = New System.Windows.Forms.ComboBox()
        Me.ProcessBusLabel = New System.Windows.Forms.Label()
        Me.StationBusLabel = New System.Windows.Forms.Label()
        Me.validateButton = New System.Windows.Forms.Button()
        Me.ResetToDefaultButton = New System.Windows.Forms.Button()
        Me.TransListTextBox = New System.Windows.Forms.TextBox()
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
        Me.Wizard_ToolStrip = New System.Windows.Forms.ToolStrip()
        Me.Cancel_ToolStripButton = New System.Windows.Forms.ToolStripButton()
        Me.Select_ToolStripButton = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator()
        Me.lblTitle = New System.Windows.Forms.Label()
        Me.ImageList1 = New System.Windows.Forms.ImageList(Me.components)
        Me.PictureBox1 = New System.Windows.Forms.PictureBox()
        Me.MyHelpProvider = New System.Windows.Forms.HelpProvider()
        Me.ShowTimer = New System.Windows.Forms.Timer(Me.components)
        Me.tabPageGeneral.SuspendLayout()
        Me.GCollapsableGroupBox3.SuspendLayout()
        CType(Me.numRecentFileList, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GCollapsableGroupBox2.SuspendLayout()
        Me.GCollapsableGroupBox1.SuspendLayout()
        Me.tabOptions.SuspendLayout()
        Me.tabPageSclMngPolicy.SuspendLayout()
        Me.TransformationGCollapsableGroupBox.SuspendLayout()
        Me.AdvancedGroupBox.SuspendLayout()
        CType(Me.pbTransformOptions, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.AccessPointsGroupBox.SuspendLayout()
        Me.TableLayoutPanel1.SuspendLayout()
        Me.Wizard_ToolStrip.SuspendLayout()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'tabPageGeneral
        '
        Me.tabPageGeneral.Controls.Add(Me.GCollapsableGroupBox3)
        Me.tabPageGeneral.Controls.Add(Me.GCollapsableGroupBox2)
        Me.tabPageGeneral.Controls.Add(Me.GCollapsableGroupBox1)
        resources.ApplyResources(Me.tabPageGeneral, "tabPageGeneral")
        Me.tabPageGeneral.Name = "tabPageGeneral"
        Me.MyHelpProvider.SetShowHelp(Me.tabPageGeneral, CType(resources.GetObject("tabPageGeneral.ShowHelp"), Boolean))
        Me.tabPageGeneral.UseVisualStyleBackColor = True
        '
        'GCollapsableGroupBox3
        '
        Me.GCollapsableGroupBox3.BackColor = System.Drawing.Color.Transparent
        resources.ApplyResources(Me.GCollapsableGroupBox3, "GCollapsableGroupBox3")
        Me.GCollapsableGroupBox3.BorderStyle = System.Windows.Forms.Border3DStyle.Flat
        Me.GCollapsableGroupBox3.CanToggle = False
        Me.GCollapsableGroupBox3.CaptionFont = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GCollapsableGroupBox3.CaptionFormatFlag = gCollapsableGroupBox.gCollapsableGroupBox.FormatFlag.NoWrap
        Me.GCollapsableGroupBox3.CaptionHeight = 20
        Me.GCollapsableGroupBox3.CaptionStyle = gCollapsableGroupBox.gCollapsableGroupBox.CaptionStyleEnum.Normal
        Me.GCollapsableGroupBox3.CaptionTextAlign = gCollapsableGroupBox.gCollapsableGroupBox.CaptionTextAlignment.Left
        Me.GCollapsableGroupBox3.CollapsedHighlightImage = CType(resources.GetObject("GCollapsableGroupBox3.CollapsedHighlightImage"), System.Drawing.Bitmap)
        Me.GCollapsableGroupBox3.CollapsedImage = CType(resources.GetObject("GCollapsableGroupBox3.CollapsedImage"), System.Drawing.Bitmap)
        Me.GCollapsableGroupBox3.ControlBoxStyle = gCollapsableGroupBox.gCollapsableGroupBox.ControlBoxStyleEnum.None
        Me.GCollapsableGroupBox3.Controls.Add(Me.chkLargeIcons)
        Me.GCollapsableGroupBox3.Controls.Add(Me.ResetDialogsButton)
        Me.GCollapsableGroupBox3.Controls.Add(Me.Label2)
        Me.GCollapsableGroupBox3.Controls.Add(Me.cmbLanguage)
        Me.GCollapsableGroupBox3.Controls.Add(Me.Label1)
        Me.GCollapsableGroupBox3.Controls.Add(Me.lblLanguage)
        Me.GCollapsableGroupBox3.Controls.Add(Me.numRecentFileList)
        Me.GCollapsableGroupBox3.Controls.Add(Me.lblRecentFileList)
        Me.GCollapsableGroupBox3.DynamicControl = False
        Me.GCollapsableGroupBox3.ExpandedHighlightImage = CType(resources.GetObject("GCollapsableGroupBox3.ExpandedHighlightImage"), System.Drawing.Bitmap)
        Me.GCollapsableGroupBox3.ExpandedImage = CType(resources.GetObject("GCollapsableGroupBox3.ExpandedImage"), System.Drawing.Bitmap)
        Me.GCollapsableGroupBox3.Name = "GCollapsableGroupBox3"
        Me.GCollapsableGroupBox3.PaneOutlineColor = System.Drawing.Color.Transparent
        Me.GCollapsableGroupBox3.PaneRenderMode = gCollapsableGroupBox.gCollapsableGroupBox.RenderMode.Professional
        Me.GCollapsableGroupBox3.PaneUsesGradient = True
        Me.MyHelpProvider.SetShowHelp(Me.GCollapsableGroupBox3, CType(resources.GetObject("GCollapsableGroupBox3.ShowHelp"), Boolean))
        Me.GCollapsableGroupBox3.TooltipText = "Miscellaneous application settings"
        '
        'chkLargeIcons
        '
        resources.ApplyResources(Me.chkLargeIcons, "chkLargeIcons")
        Me.chkLargeIcons.Name = "chkLargeIcons"
        Me.MyHelpProvider.SetShowHelp(Me.chkLargeIcons, CType(resources.GetObject("chkLargeIcons.ShowHelp"), Boolean))
        Me.chkLargeIcons.UseVisualStyleBackColor = True
        '
        'ResetDialogsButton
        '
        resources.ApplyResources(Me.ResetDialogsButton, "ResetDialogsButton")
        Me.ResetDialogsButton.Name = "ResetDialogsButton"
        Me.MyHelpProvider.SetShowHelp(Me.ResetDialogsButton, CType(resources.GetObject("ResetDialogsButton.ShowHelp"), Boolean))
        Me.ResetDialogsButton.UseVisualStyleBackColor = True
        '
        'Label2
        '
        resources.ApplyResources(Me.Label2, "Label2")
        Me.Label2.Name = "Label2"
        Me.MyHelpProvider.SetShowHelp(Me.Label2, CType(resources.GetObject("Label2.ShowHelp"), Boolean))
        '
        'cmbLanguage
        '
        Me.cmbLanguage.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbLanguage.FormattingEnabled = True
        resources.ApplyResources(Me.cmbLanguage, "cmbLanguage")
        Me.cmbLanguage.Name = "cmbLanguage"
        Me.MyHelpProvider.SetShowHelp(Me.cmbLanguage, CType(resources.GetObject("cmbLanguage.ShowHelp"), Boolean))
        '
        'Label1
        '
        resources.ApplyResources(Me.Label1, "Label1")
        Me.Label1.Name = "Label1"
        Me.MyHelpProvider.SetShowHelp(Me.Label1, CType(resources.GetObject("Label1.ShowHelp"), Boolean))
        '
        'lblLanguage
        '
        resources.ApplyResources(Me.lblLanguage, "lblLanguage")
        Me.lblLanguage.Name = "lblLanguage"
        Me.MyHelpProvider.SetShowHelp(Me.lblLanguage, CType(resources.GetObject("lblLanguage.ShowHelp"), Boolean))
        '
        'numRecentFileList
        '
        resources.ApplyResources(Me.numRecentFileList, "numRecentFileList")
        Me.numRecentFileList.Maximum = New Decimal(New Integer() {10, 0, 0, 0})
        Me.numRecentFileList.Name = "numRecentFileList"
        Me.MyHelpProvider.SetShowHelp(Me.numRecentFileList, CType(resources.GetObject("numRecentFileList.ShowHelp"), Boolean))
        '
        'lblRecentFileList
        '
        resources.ApplyResources(Me.lblRecentFileList, "lblRecentFileList")
        Me.lblRecentFileList.Name = "lblRecentFileList"
        Me.MyHelpProvider.SetShowHelp(Me.lblRecentFileList, CType(resources.GetObject("lblRecentFileList.ShowHelp"), Boolean))
        '
        'GCollapsableGroupBox2
        '
        Me.GCollapsableGroupBox2.BackColor = System.Drawing.Color.Transparent
        resources.ApplyResources(Me.GCollapsableGroupBox2, "GCollapsableGroupBox2")
        Me.GCollapsableGroupBox2.BorderStyle = System.Windows.Forms.Border3DStyle.Flat
        Me.GCollapsableGroupBox2.CanToggle = False
        Me.GCollapsableGroupBox2.CaptionFont = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GCollapsableGroupBox2.CaptionFormatFlag = gCollapsableGroupBox.gCollapsableGroupBox.FormatFlag.NoWrap
        Me.GCollapsableGroupBox2.CaptionHeight = 20
        Me.GCollapsableGroupBox2.CaptionStyle = gCollapsableGroupBox.gCollapsableGroupBox.CaptionStyleEnum.Normal
        Me.GCollapsableGroupBox2.CaptionTextAlign = gCollapsableGroupBox.gCollapsableGroupBox.CaptionTextAlignment.Left
        Me.GCollapsableGroupBox2.CollapsedHighlightImage = CType(resources.GetObject("GCollapsableGroupBox2.CollapsedHighlightImage"), System.Drawing.Bitmap)
        Me.GCollapsableGroupBox2.CollapsedImage = CType(resources.GetObject("GCollapsableGroupBox2.CollapsedImage"), System.Drawing.Bitmap)
        Me.GCollapsableGroupBox2.ControlBoxStyle = gCollapsableGroupBox.gCollapsableGroupBox.ControlBoxStyleEnum.None
        Me.GCollapsableGroupBox2.Controls.Add(Me.chkWarnErrorsDownload)
        Me.GCollapsableGroupBox2.Controls.Add(Me.chkAlwaysActivateConfigurationAfterDownload)
        Me.GCollapsableGroupBox2.DynamicControl = False
        Me.GCollapsableGroupBox2.ExpandedHighlightImage = CType(resources.GetObject("GCollapsableGroupBox2.ExpandedHighlightImage"), System.Drawing.Bitmap)
        Me.GCollapsableGroupBox2.ExpandedImage = CType(resources.GetObject("GCollapsableGroupBox2.ExpandedImage"), System.Drawing.Bitmap)
        Me.GCollapsableGroupBox2.Name = "GCollapsableGroupBox2"
        Me.GCollapsableGroupBox2.PaneOutlineColor = System.Drawing.Color.Transparent
        Me.GCollapsableGroupBox2.PaneRenderMode = gCollapsableGroupBox.gCollapsableGroupBox.RenderMode.Professional
        Me.GCollapsableGroupBox2.PaneUsesGradient = True
        Me.MyHelpProvider.SetShowHelp(Me.GCollapsableGroupBox2, CType(resources.GetObject("GCollapsableGroupBox2.ShowHelp"), Boolean))
        Me.GCollapsableGroupBox2.TooltipText = "Download actions and parameters"
        '
        'chkWarnErrorsDownload
        '
        resources.ApplyResources(Me.chkWarnErrorsDownload, "chkWarnErrorsDownload")
        Me.chkWarnErrorsDownload.Name = "chkWarnErrorsDownload"
        Me.MyHelpProvider.SetShowHelp(Me.chkWarnErrorsDownload, CType(resources.GetObject("chkWarnErrorsDownload.ShowHelp"), Boolean))
        Me.chkWarnErrorsDownload.UseVisualStyleBackColor = True
        '
        'chkAlwaysActivateConfigurationAfterDownload
        '
        resources.ApplyResources(Me.chkAlwaysActivateConfigurationAfterDownload, "chkAlwaysActivateConfigurationAfterDownload")
        Me.chkAlwaysActivateConfigurationAfterDownload.Name = "chkAlwaysActivateConfigurationAfterDownload"
        Me.MyHelpProvider.SetShowHelp(Me.chkAlwaysActivateConfigurationAfterDownload, CType(resources.GetObject("chkAlwaysActivateConfigurationAfterDownload.ShowHelp"), Boolean))
        Me.chkAlwaysActivateConfigurationAfterDownload.UseVisualStyleBackColor = True
        '
        'GCollapsableGroupBox1
        '
        Me.GCollapsableGroupBox1.BackColor = System.Drawing.Color.Transparent
        resources.ApplyResources(Me.GCollapsableGroupBox1, "GCollapsableGroupBox1")
        Me.GCollapsableGroupBox1.BorderStyle = System.Windows.Forms.Border3DStyle.Flat
        Me.GCollapsableGroupBox1.CanToggle = False
        Me.GCollapsableGroupBox1.CaptionFont = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GCollapsableGroupBox1.CaptionFormatFlag = gCollapsableGroupBox.gCollapsableGroupBox.FormatFlag.NoWrap
        Me.GCollapsableGroupBox1.CaptionHeight = 20
        Me.GCollapsableGroupBox1.CaptionStyle = gCollapsableGroupBox.gCollapsableGroupBox.CaptionStyleEnum.Normal
        Me.GCollapsableGroupBox1.CaptionTextAlign = gCollapsableGroupBox.gCollapsableGroupBox.CaptionTextAlignment.Left
        Me.GCollapsableGroupBox1.CollapsedHighlightImage = CType(resources.GetObject("GCollapsableGroupBox1.CollapsedHighlightImage"), System.Drawing.Bitmap)
        Me.GCollapsableGroupBox1.CollapsedImage = CType(resources.GetObject("GCollapsableGroupBox1.CollapsedImage"), System.Drawing.Bitmap)
        Me.GCollapsableGroupBox1.ControlBoxStyle = gCollapsableGroupBox.gCollapsableGroupBox.ControlBoxStyleEnum.None
        Me.GCollapsableGroupBox1.Controls.Add(Me.CBVersionList)
        Me.GCollapsableGroupBox1.Controls.Add(Me.lblSCLSchemaVersion)
        Me.GCollapsableGroupBox1.Controls.Add(Me.IEC61850EditionCombo)
        Me.GCollapsableGroupBox1.Controls.Add(Me.Label3)
        Me.GCollapsableGroupBox1.Controls.Add(Me.chkAlwaysInstallTemplate)
        Me.GCollapsableGroupBox1.Controls.Add(Me.ManageSchemas_Button)
        Me.GCollapsableGroupBox1.Controls.Add(Me.chkAlwaysValidateAgainstSCL)
        Me.GCollapsableGroupBox1.DynamicControl = False
        Me.GCollapsableGroupBox1.ExpandedHighlightImage = CType(resources.GetObject("GCollapsableGroupBox1.ExpandedHighlightImage"), System.Drawing.Bitmap)
        Me.GCollapsableGroupBox1.ExpandedImage = CType(resources.GetObject("GCollapsableGroupBox1.ExpandedImage"), System.Drawing.Bitmap)
        Me.GCollapsableGroupBox1.Name = "GCollapsableGroupBox1"
        Me.GCollapsableGroupBox1.PaneOutlineColor = System.Drawing.Color.Transparent
        Me.GCollapsableGroupBox1.PaneRenderMode = gCollapsableGroupBox.gCollapsableGroupBox.RenderMode.Professional
        Me.GCollapsableGroupBox1.PaneUsesGradient = True
        Me.MyHelpProvider.SetShowHelp(Me.GCollapsableGroupBox1, CType(resources.GetObject("GCollapsableGroupBox1.ShowHelp"), Boolean))
        Me.GCollapsableGroupBox1.TooltipText = "SCL Schema related options"
        '
        'CBVersionList
        '
        Me.CBVersionList.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CBVersionList.FormattingEnabled = True
        resources.ApplyResources(Me.CBVersionList, "CBVersionList")
        Me.CBVersionList.Name = "CBVersionList"
        Me.MyHelpProvider.SetShowHelp(Me.CBVersionList, CType(resources.GetObject("CBVersionList.ShowHelp"), Boolean))
        '
        'lblSCLSchemaVersion
        '
        resources.ApplyResources(Me.lblSCLSchemaVersion, "lblSCLSchemaVersion")
        Me.lblSCLSchemaVersion.Name = "lblSCLSchemaVersion"
        Me.MyHelpProvider.SetShowHelp(Me.lblSCLSchemaVersion, CType(resources.GetObject("lblSCLSchemaVersion.ShowHelp"), Boolean))
        '
        'IEC61850EditionCombo
        '
        Me.IEC61850EditionCombo.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.IEC61850EditionCombo.FormattingEnabled = True
        resources.ApplyResources(Me.IEC61850EditionCombo, "IEC61850EditionCombo")
        Me.IEC61850EditionCombo.Name = "IEC61850EditionCombo"
        Me.MyHelpProvider.SetShowHelp(Me.IEC61850EditionCombo, CType(resources.GetObject("IEC61850EditionCombo.ShowHelp"), Boolean))
        '
        'Label3
        '
        resources.ApplyResources(Me.Label3, "Label3")
        Me.Label3.Name = "Label3"
        Me.MyHelpProvider.SetShowHelp(Me.Label3, CType(resources.GetObject("Label3.ShowHelp"), Boolean))
        '
        'chkAlwaysInstallTemplate
        '
        resources.ApplyResources(Me.chkAlwaysInstallTemplate, "chkAlwaysInstallTemplate")
        Me.chkAlwaysInstallTemplate.Name = "chkAlwaysInstallTemplate"
        Me.MyHelpProvider.SetShowHelp(Me.chkAlwaysInstallTemplate, CType(resources.GetObject("chkAlwaysInstallTemplate.ShowHelp"), Boolean))
        Me.chkAlwaysInstallTemplate.UseVisualStyleBackColor = True
        '
        'ManageSchemas_Button
        '
        resources.ApplyResources(Me.ManageSchemas_Button, "ManageSchemas_Button")
        Me.ManageSchemas_Button.Name = "ManageSchemas_Button"
        Me.MyHelpProvider.SetShowHelp(Me.ManageSchemas_Button, CType(resources.GetObject("ManageSchemas_Button.ShowHelp"), Boolean))
        Me.ManageSchemas_Button.UseVisualStyleBackColor = True
        '
        'chkAlwaysValidateAgainstSCL
        '
        resources.ApplyResources(Me.chkAlwaysValidateAgainstSCL, "chkAlwaysValidateAgainstSCL")
        Me.chkAlwaysValidateAgainstSCL.Name = "chkAlwaysValidateAgainstSCL"
        Me.MyHelpProvider.SetShowHelp(Me.chkAlwaysValidateAgainstSCL, CType(resources.GetObject("chkAlwaysValidateAgainstSCL.ShowHelp"), Boolean))
        Me.chkAlwaysValidateAgainstSCL.UseVisualStyleBackColor = True
        '
        'tabOptions
        '
        Me.tabOptions.Controls.Add(Me.tabPageGeneral)
        Me.tabOptions.Controls.Add(Me.tabPageSclMngPolicy)
        resources.ApplyResources(Me.tabOptions, "tabOptions")
        Me.MyHelpProvider.SetHelpNavigator(Me.tabOptions, CType(resources.GetObject("tabOptions.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.tabOptions.Multiline = True
        Me.tabOptions.Name = "tabOptions"
        Me.tabOptions.SelectedIndex = 0
        Me.MyHelpProvider.SetShowHelp(Me.tabOptions, CType(resources.GetObject("tabOptions.ShowHelp"), Boolean))
        '
        'tabPageSclMngPolicy
        '
        Me.tabPageSclMngPolicy.Controls.Add(Me.TransformationGCollapsableGroupBox)
        resources.ApplyResources(Me.tabPageSclMngPolicy, "tabPageSclMngPolicy")
        Me.tabPageSclMngPolicy.Name = "tabPageSclMngPolicy"
        Me.tabPageSclMngPolicy.UseVisualStyleBackColor = True
        '
        'TransformationGCollapsableGroupBox
        '
        Me.TransformationGCollapsableGroupBox.BackColor = System.Drawing.Color.Transparent
        resources.ApplyResources(Me.TransformationGCollapsableGroupBox, "TransformationGCollapsableGroupBox")
        Me.TransformationGCollapsableGroupBox.BorderStyle = System.Windows.Forms.Border3DStyle.Flat
        Me.TransformationGCollapsableGroupBox.CanToggle = False
        Me.TransformationGCollapsableGroupBox.CaptionFont = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TransformationGCollapsableGroupBox.CaptionFormatFlag = gCollapsableGroupBox.gCollapsableGroupBox.FormatFlag.NoWrap
        Me.TransformationGCollapsableGroupBox.CaptionHeight = 20
        Me.TransformationGCollapsableGroupBox.CaptionStyle = gCollapsableGroupBox.gCollapsableGroupBox.CaptionStyleEnum.Normal
        Me.TransformationGCollapsableGroupBox.CaptionTextAlign = gCollapsableGroupBox.gCollapsableGroupBox.CaptionTextAlignment.Left
        Me.TransformationGCollapsableGroupBox.CollapsedHighlightImage = CType(resources.GetObject("TransformationGCollapsableGroupBox.CollapsedHighlightImage"), System.Drawing.Bitmap)
        Me.TransformationGCollapsableGroupBox.CollapsedImage = CType(resources.GetObject("TransformationGCollapsableGroupBox.CollapsedImage"), System.Drawing.Bitmap)
        Me.TransformationGCollapsableGroupBox.ControlBoxStyle = gCollapsableGroupBox.gCollapsableGroupBox.ControlBoxStyleEnum.None
        Me.TransformationGCollapsableGroupBox.Controls.Add(Me.Label5)
        Me.TransformationGCollapsableGroupBox.Controls.Add(Me.AdvancedGroupBox)
        Me.TransformationGCollapsableGroupBox.Controls.Add(Me.AccessPointsGroupBox)
        Me.TransformationGCollapsableGroupBox.Controls.Add(Me.validateButton)
        Me.TransformationGCollapsableGroupBox.Controls.Add(Me.ResetToDefaultButton)
        Me.TransformationGCollapsableGroupBox.Controls.Add(Me.TransListTextBox)
        Me.TransformationGCollapsableGroupBox.DynamicControl = False
        Me.TransformationGCollapsableGroupBox.ExpandedHighlightImage = CType(resources.GetObject("TransformationGCollapsableGroupBox.ExpandedHighlightImage"), System.Drawing.Bitmap)
        Me.TransformationGCollapsableGroupBox.ExpandedImage = CType(resources.GetObject("TransformationGCollapsableGroupBox.ExpandedImage"), System.Drawing.Bitmap)
        Me.TransformationGCollapsableGroupBox.Name = "TransformationGCollapsableGroupBox"
        Me.TransformationGCollapsableGroupBox.PaneOutlineColor = System.Drawing.Color.Transparent
        Me.TransformationGCollapsableGroupBox.PaneRenderMode = gCollapsableGroupBox.gCollapsableGroupBox.RenderMode.Professional
        Me.TransformationGCollapsableGroupBox.PaneUsesGradient = True
        Me.MyHelpProvider.SetShowHelp(Me.TransformationGCollapsableGroupBox, CType(resources.GetObject("TransformationGCollapsableGroupBox.ShowHelp"), Boolean))
        Me.TransformationGCollapsableGroupBox.TooltipText = "Transformations"
        '
        'Label5
        '
        resources.ApplyResources(Me.Label5, "Label5")
        Me.Label5.Name = "Label5"
        '
        'AdvancedGroupBox
        '
        Me.AdvancedGroupBox.Controls.Add(Me.pbTransformOptions)
        Me.AdvancedGroupBox.Controls.Add(Me.AdvancedPrefixLabel)
        Me.AdvancedGroupBox.Controls.Add(Me.AdvancedPrefixTextBox)
        Me.AdvancedGroupBox.Controls.Add(Me.AdvancedPostfixLabel)
        Me.AdvancedGroupBox.Controls.Add(Me.AdvancedPostfixTextBox)
        resources.ApplyResources(Me.AdvancedGroupBox, "AdvancedGroupBox")
        Me.AdvancedGroupBox.Name = "AdvancedGroupBox"
        Me.MyHelpProvider.SetShowHelp(Me.AdvancedGroupBox, CType(resources.GetObject("AdvancedGroupBox.ShowHelp"), Boolean))
        Me.AdvancedGroupBox.TabStop = False
        '
        'pbTransformOptions
        '
        resources.ApplyResources(Me.pbTransformOptions, "pbTransformOptions")
        Me.pbTransformOptions.Name = "pbTransformOptions"
        Me.pbTransformOptions.TabStop = False
        '
        'AdvancedPrefixLabel
        '
        resources.ApplyResources(Me.AdvancedPrefixLabel, "AdvancedPrefixLabel")
        Me.AdvancedPrefixLabel.Name = "AdvancedPrefixLabel"
        Me.MyHelpProvider.SetShowHelp(Me.AdvancedPrefixLabel, CType(resources.GetObject("AdvancedPrefixLabel.ShowHelp"), Boolean))
        '
        'AdvancedPrefixTextBox
        '
        resources.ApplyResources(Me.AdvancedPrefixTextBox, "AdvancedPrefixTextBox")
        Me.AdvancedPrefixTextBox.Name = "AdvancedPrefixTextBox"
        Me.MyHelpProvider.SetShowHelp(Me.AdvancedPrefixTextBox, CType(resources.GetObject("AdvancedPrefixTextBox.ShowHelp"), Boolean))
        '
        'AdvancedPostfixLabel
        '
        resources.ApplyResources(Me.AdvancedPostfixLabel, "AdvancedPostfixLabel")
        Me.AdvancedPostfixLabel.Name = "AdvancedPostfixLabel"
        Me.MyHelpProvider.SetShowHelp(Me.AdvancedPostfixLabel, CType(resources.GetObject("AdvancedPostfixLabel.ShowHelp"), Boolean))
        '
        'AdvancedPostfixTextBox
        '
        resources.ApplyResources(Me.AdvancedPostfixTextBox, "AdvancedPostfixTextBox")
        Me.AdvancedPostfixTextBox.Name = "AdvancedPostfixTextBox"
        '
        'AccessPointsGroupBox
        '
        Me.AccessPointsGroupBox.Controls.Add(Me.OtherLabel)
        Me.AccessPointsGroupBox.Controls.Add(Me.OtherParametersTextBox)
        Me.AccessPointsGroupBox.Controls.Add(Me.ProcessBusComboBox)
        Me.AccessPointsGroupBox.Controls.Add(Me.StationBusComboBox)
        Me.AccessPointsGroupBox.Controls.Add(Me.ProcessBusLabel)
        Me.AccessPointsGroupBox.Controls.Add(Me.StationBusLabel)
        resources.ApplyResources(Me.AccessPointsGroupBox, "AccessPointsGroupBox")
        Me.AccessPointsGroupBox.Name = "AccessPointsGroupBox"
        Me.AccessPointsGroupBox.TabStop = False
        '
        'OtherLabel
        '
        resources.ApplyResources(Me.OtherLabel, "OtherLabel")
        Me.OtherLabel.Name = "OtherLabel"
        Me.MyHelpProvider.SetShowHelp(Me.OtherLabel, CType(resources.GetObject("OtherLabel.ShowHelp"), Boolean))
        '
        'OtherParametersTextBox
        '
        resources.ApplyResources(Me.OtherParametersTextBox, "OtherParametersTextBox")
        Me.OtherParametersTextBox.Name = "OtherParametersTextBox"
        '
        'ProcessBusComboBox
        '
        Me.ProcessBusComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ProcessBusComboBox.FormattingEnabled = True
        resources.ApplyResources(Me.ProcessBusComboBox, "ProcessBusComboBox")
        Me.ProcessBusComboBox.Name = "ProcessBusComboBox"
        Me.MyHelpProvider.SetShowHelp(Me.ProcessBusComboBox, CType(resources.GetObject("ProcessBusComboBox.ShowHelp"), Boolean))
        '
        'StationBusComboBox
        '
        Me.StationBusComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.StationBusComboBox.FormattingEnabled = True
        resources.ApplyResources(Me.StationBusComboBox, "StationBusComboBox")
        Me.StationBusComboBox.Name = "StationBusComboBox"
        '
        'ProcessBusLabel
        '
        resources.ApplyResources(Me.ProcessBusLabel, "ProcessBusLabel")
        Me.ProcessBusLabel.Name = "ProcessBusLabel"
        Me.MyHelpProvider.SetShowHelp(Me.ProcessBusLabel, CType(resources.GetObject("ProcessBusLabel.ShowHelp"), Boolean))
        '
        'StationBusLabel
        '
        resources.ApplyResources(Me.StationBusLabel, "StationBusLabel")
        Me.StationBusLabel.Name = "StationBusLabel"
        '
        'validateButton
        '
        resources.ApplyResources(Me.validateButton, "validateButton")
        Me.validateButton.Name = "validateButton"
        Me.MyHelpProvider.SetShowHelp(Me.validateButton, CType(resources.GetObject("validateButton.ShowHelp"), Boolean))
        Me.validateButton.UseVisualStyleBackColor = True
        '
        'ResetToDefaultButton
        '
        resources.ApplyResources(Me.ResetToDefaultButton, "ResetToDefaultButton")
        Me.ResetToDefaultButton.Name = "ResetToDefaultButton"
        Me.ResetToDefaultButton.UseVisualStyleBackColor = True
        '
        'TransListTextBox
        '
        resources.ApplyResources(Me.TransListTextBox, "TransListTextBox")
        Me.TransListTextBox.Name = "TransListTextBox"
        Me.TransListTextBox.ReadOnly = True
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.BackColor = System.Drawing.Color.Transparent
        resources.ApplyResources(Me.TableLayoutPanel1, "TableLayoutPanel1")
        Me.TableLayoutPanel1.Controls.Add(Me.Wizard_ToolStrip, 0, 3)
        Me.TableLayoutPanel1.Controls.Add(Me.lblTitle, 0, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.tabOptions, 0, 2)
        Me.TableLayoutPanel1.Controls.Add(Me.PictureBox1, 0, 1)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.MyHelpProvider.SetShowHelp(Me.TableLayoutPanel1, CType(resources.GetObject("TableLayoutPanel1.ShowHelp"), Boolean))
        '
        'Wizard_ToolStrip
        '
        Me.Wizard_ToolStrip.AllowMerge = False
        resources.ApplyResources(Me.Wizard_ToolStrip, "Wizard_ToolStrip")
        Me.Wizard_ToolStrip.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.Wizard_ToolStrip.ImageScalingSize = New System.Drawing.Size(20, 20)
        Me.Wizard_ToolStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.Cancel_ToolStripButton, Me.Select_ToolStripButton, Me.ToolStripSeparator2})
        Me.Wizard_ToolStrip.Name = "Wizard_ToolStrip"
        Me.MyHelpProvider.SetShowHelp(Me.Wizard_ToolStrip, CType(resources.GetObject("Wizard_ToolStrip.ShowHelp"), Boolean))
        Me.Wizard_ToolStrip.Stretch = True
        Me.Wizard_ToolStrip.TabStop = True
        '
        'Cancel_ToolStripButton
        '
        Me.Cancel_ToolStripButton.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right
        resources.ApplyResources(Me.Cancel_ToolStripButton, "Cancel_ToolStripButton")
        Me.Cancel_ToolStripButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.Cancel_ToolStripButton.Margin = New System.Windows.Forms.Padding(0, 1, 3, 2)
        Me.Cancel_ToolStripButton.Name = "Cancel_ToolStripButton"
        '
        'Select_ToolStripButton
        '
        Me.Select_ToolStripButton.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right
        resources.ApplyResources(Me.Select_ToolStripButton, "Select_ToolStripButton")
        Me.Select_ToolStripButton.BackColor = System.Drawing.Color.Transparent
        Me.Select_ToolStripButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.Select_ToolStripButton.Margin = New System.Windows.Forms.Padding(0, 1, 3, 2)
        Me.Select_ToolStripButton.Name = "Select_ToolStripButton"
        '
        'ToolStripSeparator2
        '
        Me.ToolStripSeparator2.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right
        resources.ApplyResources(Me.ToolStripSeparator2, "ToolStripSeparator2")
        Me.ToolStripSeparator2.Margin = New System.Windows.Forms.Padding(0, 0, 10, 0)
        Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
        '
        'lblTitle
        '
        Me.lblTitle.BackColor = System.Drawing.SystemColors.Window
        resources.ApplyResources(Me.lblTitle, "lblTitle")
        Me.lblTitle.ImageList = Me.ImageList1
        Me.lblTitle.Name = "lblTitle"
        Me.MyHelpProvider.SetShowHelp(Me.lblTitle, CType(resources.GetObject("lblTitle.ShowHelp"), Boolean))
        '
        'ImageList1
        '
        ' the list's pictures, in the order of its keys below
        Me.ImageList1.Images.AddRange(New System.Drawing.Image() {My.Resources.SCLFile})
        Me.ImageList1.TransparentColor = System.Drawing.Color.Transparent
        Me.ImageList1.Images.SetKeyName(0, "Config")
        '
        'PictureBox1
        '
        Me.PictureBox1.BackColor = System.Drawing.Color.Black
        resources.ApplyResources(Me.PictureBox1, "PictureBox1")
        Me.PictureBox1.Name = "PictureBox1"
        Me.MyHelpProvider.SetShowHelp(Me.PictureBox1, CType(resources.GetObject("PictureBox1.ShowHelp"), Boolean))
        Me.PictureBox1.TabStop = False
        '
        'ShowTimer
        '
        Me.ShowTimer.Interval = 30
        '
        'frmOptions
        '
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Window
        Me.Controls.Add(Me.TableLayoutPanel1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmOptions"
        Me.MyHelpProvider.SetShowHelp(Me, CType(resources.GetObject("$this.ShowHelp"), Boolean))
        Me.ShowInTaskbar = False
        Me.tabPageGeneral.ResumeLayout(False)
        Me.GCollapsableGroupBox3.ResumeLayout(False)
        Me.GCollapsableGroupBox3.PerformLayout()
        CType(Me.numRecentFileList, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GCollapsableGroupBox2.ResumeLayout(False)
        Me.GCollapsableGroupBox2.PerformLayout()
        Me.GCollapsableGroupBox1.ResumeLayout(False)
        Me.GCollapsableGroupBox1.PerformLayout()
        Me.tabOptions.ResumeLayout(False)
        Me.tabPageSclMngPolicy.ResumeLayout(False)
        Me.TransformationGCollapsableGroupBox.ResumeLayout(False)
        Me.TransformationGCollapsableGroupBox.PerformLayout()
        Me.AdvancedGroupBox.ResumeLayout(False)
        Me.AdvancedGroupBox.PerformLayout()
        CType(Me.pbTransformOptions, System.ComponentModel.ISupportInitialize).EndInit()
        Me.AccessPointsGroupBox.ResumeLayout(False)
        Me.AccessPointsGroupBox.PerformLayout()
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.Wizard_ToolStrip.ResumeLayout(False)
        Me.Wizard_ToolStrip.PerformLayout()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents tabPageGeneral As System.Windows.Forms.TabPage
    Friend WithEvents tabOptions As System.Windows.Forms.TabControl
    Friend WithEvents chkAlwaysValidateAgainstSCL As System.Windows.Forms.CheckBox
    Friend WithEvents chkAlwaysActivateConfigurationAfterDownload As System.Windows.Forms.CheckBox
    Friend WithEvents lblRecentFileList As System.Windows.Forms.Label
    Friend WithEvents numRecentFileList As System.Windows.Forms.NumericUpDown
    Friend WithEvents cmbLanguage As System.Windows.Forms.ComboBox
    Friend WithEvents lblLanguage As System.Windows.Forms.Label
    Friend WithEvents GCollapsableGroupBox2 As gCollapsableGroupBox.gCollapsableGroupBox
    Friend WithEvents GCollapsableGroupBox1 As gCollapsableGroupBox.gCollapsableGroupBox
    Friend WithEvents GCollapsableGroupBox3 As gCollapsableGroupBox.gCollapsableGroupBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents lblTitle As System.Windows.Forms.Label
    Friend WithEvents Wizard_ToolStrip As System.Windows.Forms.ToolStrip
    Friend WithEvents Select_ToolStripButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents Cancel_ToolStripButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents ImageList1 As System.Windows.Forms.ImageList
    Friend WithEvents ManageSchemas_Button As System.Windows.Forms.Button
    Friend WithEvents MyHelpProvider As System.Windows.Forms.HelpProvider
    Friend WithEvents ShowTimer As System.Windows.Forms.Timer
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents ResetDialogsButton As System.Windows.Forms.Button
    Friend WithEvents chkWarnErrorsDownload As System.Windows.Forms.CheckBox
    Friend WithEvents chkAlwaysInstallTemplate As System.Windows.Forms.CheckBox
    Friend WithEvents chkLargeIcons As System.Windows.Forms.CheckBox
    Friend WithEvents IEC61850EditionCombo As System.Windows.Forms.ComboBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents CBVersionList As System.Windows.Forms.ComboBox
    Friend WithEvents lblSCLSchemaVersion As System.Windows.Forms.Label
    Friend WithEvents tabPageSclMngPolicy As System.Windows.Forms.TabPage
    Friend WithEvents TransformationGCollapsableGroupBox As gCollapsableGroupBox.gCollapsableGroupBox
    Friend WithEvents TransListTextBox As System.Windows.Forms.TextBox
    Friend WithEvents validateButton As System.Windows.Forms.Button
    Friend WithEvents ResetToDefaultButton As System.Windows.Forms.Button
    Friend WithEvents AdvancedGroupBox As System.Windows.Forms.GroupBox
    Friend WithEvents AccessPointsGroupBox As System.Windows.Forms.GroupBox
    Friend WithEvents ProcessBusComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents StationBusComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents ProcessBusLabel As System.Windows.Forms.Label
    Friend WithEvents StationBusLabel As System.Windows.Forms.Label
    Friend WithEvents AdvancedPostfixLabel As System.Windows.Forms.Label
    Friend WithEvents AdvancedPostfixTextBox As System.Windows.Forms.TextBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents OtherLabel As System.Windows.Forms.Label
    Friend WithEvents OtherParametersTextBox As System.Windows.Forms.TextBox
    Protected Friend WithEvents AdvancedPrefixLabel As System.Windows.Forms.Label
    Protected Friend WithEvents AdvancedPrefixTextBox As System.Windows.Forms.TextBox
    Friend WithEvents pbTransformOptions As System.Windows.Forms.PictureBox
End Class
