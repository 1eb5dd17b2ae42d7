<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmExplorer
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmExplorer))
        Me.lstExplorer = New System.Windows.Forms.ListView()
        Me.colName = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.colSubNetwork = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.colDescription = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.colType = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.colConfigRev = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.colClockSource = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.imgLarge = New System.Windows.Forms.ImageList(Me.components)
        Me.imgSmall = New System.Windows.Forms.ImageList(Me.components)
        Me.mnuItem = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.mnuItem_EditConfig = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuItem_ValidateConfig = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuItem_Download = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuItem_GenerateConfiguration = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuView = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.mnuView_View = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuView_View_Icons = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuView_View_Tiles = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuView_View_List = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuView_View_Details = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuView_ShowInGroups = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuMain = New System.Windows.Forms.MenuStrip()
        Me.mnuMain_View = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuMain_Tools_ViewSCLFile = New System.Windows.Forms.ToolStripMenuItem()
        Me.ExplorerSplitContainer = New System.Windows.Forms.SplitContainer()
        Me.cglExplorer = New gCollapsableGroupBox.gCollapsableGroupBoxList()
        Me.GCollapsableGroupBox3 = New gCollapsableGroupBox.gCollapsableGroupBox()
        Me.tlpIEDDetails = New gTLP()
        Me.lblIEDManf = New System.Windows.Forms.Label()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.lblIEDClockSource = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.lblConfRev = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.lblIEDType = New System.Windows.Forms.Label()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.lblIEDName = New System.Windows.Forms.Label()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.GCollapsableGroupBox2 = New gCollapsableGroupBox.gCollapsableGroupBox()
        Me.TableLayoutPanel1 = New gTLP()
        Me.lblTotalIEDs = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.lblNumMelrovexIEDs = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.lblSchemaVer = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.GCollapsableGroupBox1 = New gCollapsableGroupBox.gCollapsableGroupBox()
        Me.TableLayoutPanel2 = New gTLP()
        Me.lnklblViewSCL = New System.Windows.Forms.LinkLabel()
        Me.lnklblEdit = New System.Windows.Forms.LinkLabel()
        Me.lnklblSend2Device = New System.Windows.Forms.LinkLabel()
        Me.lnklblGenerateConfigs = New System.Windows.Forms.LinkLabel()
        Me.lnklblSelectAllSupported = New System.Windows.Forms.LinkLabel()
        Me.lnklblValidate = New System.Windows.Forms.LinkLabel()
        Me.MyHelpProvider = New System.Windows.Forms.HelpProvider()
        Me.mnuItem.SuspendLayout()
        Me.mnuView.SuspendLayout()
        Me.mnuMain.SuspendLayout()
        Me.ExplorerSplitContainer.Panel1.SuspendLayout()
        Me.ExplorerSplitContainer.Panel2.SuspendLayout()
        Me.ExplorerSplitContainer.SuspendLayout()
        Me.cglExplorer.SuspendLayout()
        Me.GCollapsableGroupBox3.SuspendLayout()
        Me.tlpIEDDetails.SuspendLayout()
        Me.GCollapsableGroupBox2.SuspendLayout()
        Me.TableLayoutPanel1.SuspendLayout()
        Me.GCollapsableGroupBox1.SuspendLayout()
        Me.TableLayoutPanel2.SuspendLayout()
        Me.SuspendLayout()
        '
        'lstExplorer
        '
        Me.lstExplorer.AllowColumnReorder = True
        Me.lstExplorer.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lstExplorer.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.colName, Me.colSubNetwork, Me.colDescription, Me.colType, Me.colConfigRev, Me.colClockSource})
        resources.ApplyResources(Me.lstExplorer, "lstExplorer")
        Me.lstExplorer.FullRowSelect = True
        Me.lstExplorer.HideSelection = False
        Me.lstExplorer.LargeImageList = Me.imgLarge
        Me.lstExplorer.Name = "lstExplorer"
        Me.MyHelpProvider.SetShowHelp(Me.lstExplorer, CType(resources.GetObject("lstExplorer.ShowHelp"), Boolean))
        Me.lstExplorer.SmallImageList = Me.imgSmall
        Me.lstExplorer.UseCompatibleStateImageBehavior = False
        '
        'colName
        '
        resources.ApplyResources(Me.colName, "colName")
        '
        'colSubNetwork
        '
        resources.ApplyResources(Me.colSubNetwork, "colSubNetwork")
        '
        'colDescription
        '
        resources.ApplyResources(Me.colDescription, "colDescription")
        '
        'colType
        '
        resources.ApplyResources(Me.colType, "colType")
        '
        'colConfigRev
        '
        resources.ApplyResources(Me.colConfigRev, "colConfigRev")
        '
        'colClockSource
        '
        resources.ApplyResources(Me.colClockSource, "colClockSource")
        '
        'imgLarge
        '
        ' the list's pictures, in the order of its keys below
        Me.imgLarge.Images.AddRange(New System.Drawing.Image() {My.Resources.Validate, My.Resources.IconsError16})
        Me.imgLarge.TransparentColor = System.Drawing.Color.Transparent
        Me.imgLarge.Images.SetKeyName(0, "Supported")
        Me.imgLarge.Images.SetKeyName(1, "UnSupported")
        '
        'imgSmall
        '
        ' the list's pictures, in the order of its keys below
        Me.imgSmall.Images.AddRange(New System.Drawing.Image() {My.Resources.Validate, My.Resources.IconsError16})
        Me.imgSmall.TransparentColor = System.Drawing.Color.Transparent
        Me.imgSmall.Images.SetKeyName(0, "Supported")
        Me.imgSmall.Images.SetKeyName(1, "UnSupported")
        '
        'mnuItem
        '
        Me.mnuItem.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuItem_EditConfig, Me.mnuItem_ValidateConfig, Me.ToolStripSeparator1, Me.mnuItem_Download, Me.mnuItem_GenerateConfiguration})
        Me.mnuItem.Name = "ContextMenuStrip1"
        Me.MyHelpProvider.SetShowHelp(Me.mnuItem, CType(resources.GetObject("mnuItem.ShowHelp"), Boolean))
        resources.ApplyResources(Me.mnuItem, "mnuItem")
        '
        'mnuItem_EditConfig
        '
        Me.mnuItem_EditConfig.Image = My.Resources.SCLFile
        Me.mnuItem_EditConfig.Name = "mnuItem_EditConfig"
        resources.ApplyResources(Me.mnuItem_EditConfig, "mnuItem_EditConfig")
        '
        'mnuItem_ValidateConfig
        '
        Me.mnuItem_ValidateConfig.Image = My.Resources.Validate
        resources.ApplyResources(Me.mnuItem_ValidateConfig, "mnuItem_ValidateConfig")
        Me.mnuItem_ValidateConfig.Name = "mnuItem_ValidateConfig"
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        resources.ApplyResources(Me.ToolStripSeparator1, "ToolStripSeparator1")
        '
        'mnuItem_Download
        '
        Me.mnuItem_Download.Image = My.Resources.Download
        resources.ApplyResources(Me.mnuItem_Download, "mnuItem_Download")
        Me.mnuItem_Download.Name = "mnuItem_Download"
        '
        'mnuItem_GenerateConfiguration
        '
        resources.ApplyResources(Me.mnuItem_GenerateConfiguration, "mnuItem_GenerateConfiguration")
        Me.mnuItem_GenerateConfiguration.Name = "mnuItem_GenerateConfiguration"
        '
        'mnuView
        '
        Me.mnuView.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuView_View, Me.mnuView_ShowInGroups})
        Me.mnuView.Name = "mnuView"
        Me.MyHelpProvider.SetShowHelp(Me.mnuView, CType(resources.GetObject("mnuView.ShowHelp"), Boolean))
        resources.ApplyResources(Me.mnuView, "mnuView")
        '
        'mnuView_View
        '
        Me.mnuView_View.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuView_View_Icons, Me.mnuView_View_Tiles, Me.mnuView_View_List, Me.mnuView_View_Details})
        Me.mnuView_View.Name = "mnuView_View"
        resources.ApplyResources(Me.mnuView_View, "mnuView_View")
        '
        'mnuView_View_Icons
        '
        Me.mnuView_View_Icons.Checked = True
        Me.mnuView_View_Icons.CheckState = System.Windows.Forms.CheckState.Checked
        Me.mnuView_View_Icons.Name = "mnuView_View_Icons"
        resources.ApplyResources(Me.mnuView_View_Icons, "mnuView_View_Icons")
        Me.mnuView_View_Icons.Text = "&Large Ico&ns"
        '
        'mnuView_View_Tiles
        '
        Me.mnuView_View_Tiles.Name = "mnuView_View_Tiles"
        resources.ApplyResources(Me.mnuView_View_Tiles, "mnuView_View_Tiles")
        '
        'mnuView_View_List
        '
        Me.mnuView_View_List.Name = "mnuView_View_List"
        resources.ApplyResources(Me.mnuView_View_List, "mnuView_View_List")
        '
        'mnuView_View_Details
        '
        Me.mnuView_View_Details.Name = "mnuView_View_Details"
        resources.ApplyResources(Me.mnuView_View_Details, "mnuView_View_Details")
        '
        'mnuView_ShowInGroups
        '
        Me.mnuView_ShowInGroups.CheckOnClick = True
        Me.mnuView_ShowInGroups.Name = "mnuView_ShowInGroups"
        resources.ApplyResources(Me.mnuView_ShowInGroups, "mnuView_ShowInGroups")
        '
        'mnuMain
        '
        Me.mnuMain.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuMain_View})
        resources.ApplyResources(Me.mnuMain, "mnuMain")
        Me.mnuMain.Name = "mnuMain"
        Me.MyHelpProvider.SetShowHelp(Me.mnuMain, CType(resources.GetObject("mnuMain.ShowHelp"), Boolean))
        '
        'mnuMain_View
        '
        Me.mnuMain_View.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuMain_Tools_ViewSCLFile})
        resources.ApplyResources(Me.mnuMain_View, "mnuMain_View")
        Me.mnuMain_View.MergeAction = System.Windows.Forms.MergeAction.MatchOnly
        Me.mnuMain_View.MergeIndex = 1
        Me.mnuMain_View.Name = "mnuMain_View"
        '
        'mnuMain_Tools_ViewSCLFile
        '
        Me.mnuMain_Tools_ViewSCLFile.Image = My.Resources.SCLFile
        resources.ApplyResources(Me.mnuMain_Tools_ViewSCLFile, "mnuMain_Tools_ViewSCLFile")
        Me.mnuMain_Tools_ViewSCLFile.MergeAction = System.Windows.Forms.MergeAction.Insert
        Me.mnuMain_Tools_ViewSCLFile.MergeIndex = 1
        Me.mnuMain_Tools_ViewSCLFile.Name = "mnuMain_Tools_ViewSCLFile"
        '
        'ExplorerSplitContainer
        '
        resources.ApplyResources(Me.ExplorerSplitContainer, "ExplorerSplitContainer")
        Me.ExplorerSplitContainer.Name = "ExplorerSplitContainer"
        '
        'ExplorerSplitContainer.Panel1
        '
        Me.ExplorerSplitContainer.Panel1.Controls.Add(Me.cglExplorer)
        Me.MyHelpProvider.SetShowHelp(Me.ExplorerSplitContainer.Panel1, CType(resources.GetObject("ExplorerSplitContainer.Panel1.ShowHelp"), Boolean))
        '
        'ExplorerSplitContainer.Panel2
        '
        Me.ExplorerSplitContainer.Panel2.Controls.Add(Me.lstExplorer)
        Me.MyHelpProvider.SetShowHelp(Me.ExplorerSplitContainer.Panel2, CType(resources.GetObject("ExplorerSplitContainer.Panel2.ShowHelp"), Boolean))
        Me.MyHelpProvider.SetShowHelp(Me.ExplorerSplitContainer, CType(resources.GetObject("ExplorerSplitContainer.ShowHelp"), Boolean))
        '
        'cglExplorer
        '
        resources.ApplyResources(Me.cglExplorer, "cglExplorer")
        Me.cglExplorer.BackColor = System.Drawing.Color.FromArgb(CType(CType(99, Byte), Integer), CType(CType(117, Byte), Integer), CType(CType(222, Byte), Integer))
        Me.cglExplorer.BackgroundRenderMode = gCollapsableGroupBox.gCollapsableGroupBoxList.RenderMode.Professional
        Me.cglExplorer.Controls.Add(Me.GCollapsableGroupBox3)
        Me.cglExplorer.Controls.Add(Me.GCollapsableGroupBox2)
        Me.cglExplorer.Controls.Add(Me.GCollapsableGroupBox1)
        Me.cglExplorer.Name = "cglExplorer"
        Me.MyHelpProvider.SetShowHelp(Me.cglExplorer, CType(resources.GetObject("cglExplorer.ShowHelp"), Boolean))
        Me.cglExplorer.TitleColorBegin = System.Drawing.Color.FromArgb(CType(CType(123, Byte), Integer), CType(CType(162, Byte), Integer), CType(CType(239, Byte), Integer))
        Me.cglExplorer.TitleColorEnd = System.Drawing.Color.White
        Me.cglExplorer.TitleFont = Nothing
        '
        'GCollapsableGroupBox3
        '
        Me.GCollapsableGroupBox3.BackColor = System.Drawing.Color.Transparent
        resources.ApplyResources(Me.GCollapsableGroupBox3, "GCollapsableGroupBox3")
        Me.GCollapsableGroupBox3.BorderStyle = System.Windows.Forms.Border3DStyle.Flat
        Me.GCollapsableGroupBox3.CaptionFont = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GCollapsableGroupBox3.CaptionFormatFlag = gCollapsableGroupBox.gCollapsableGroupBox.FormatFlag.NoWrap
        Me.GCollapsableGroupBox3.CaptionHeight = 20
        Me.GCollapsableGroupBox3.CaptionStyle = gCollapsableGroupBox.gCollapsableGroupBox.CaptionStyleEnum.Normal
        Me.GCollapsableGroupBox3.CaptionTextAlign = gCollapsableGroupBox.gCollapsableGroupBox.CaptionTextAlignment.Left
        Me.GCollapsableGroupBox3.CollapsedHighlightImage = CType(resources.GetObject("GCollapsableGroupBox3.CollapsedHighlightImage"), System.Drawing.Bitmap)
        Me.GCollapsableGroupBox3.CollapsedImage = CType(resources.GetObject("GCollapsableGroupBox3.CollapsedImage"), System.Drawing.Bitmap)
        Me.GCollapsableGroupBox3.ControlBoxStyle = gCollapsableGroupBox.gCollapsableGroupBox.ControlBoxStyleEnum.PlusMinus
        Me.GCollapsableGroupBox3.Controls.Add(Me.tlpIEDDetails)
        Me.GCollapsableGroupBox3.ExpandedHighlightImage = CType(resources.GetObject("GCollapsableGroupBox3.ExpandedHighlightImage"), System.Drawing.Bitmap)
        Me.GCollapsableGroupBox3.ExpandedImage = CType(resources.GetObject("GCollapsableGroupBox3.ExpandedImage"), System.Drawing.Bitmap)
        Me.GCollapsableGroupBox3.Name = "GCollapsableGroupBox3"
        Me.GCollapsableGroupBox3.PaneRenderMode = gCollapsableGroupBox.gCollapsableGroupBox.RenderMode.Professional
        Me.GCollapsableGroupBox3.PaneUsesGradient = True
        Me.MyHelpProvider.SetShowHelp(Me.GCollapsableGroupBox3, CType(resources.GetObject("GCollapsableGroupBox3.ShowHelp"), Boolean))
        Me.GCollapsableGroupBox3.ShowTooltips = False
        Me.GCollapsableGroupBox3.Tag = 0
        Me.GCollapsableGroupBox3.TooltipText = ""
        '
        'tlpIEDDetails
        '
        resources.ApplyResources(Me.tlpIEDDetails, "tlpIEDDetails")
        Me.tlpIEDDetails.Controls.Add(Me.lblIEDManf, 2, 2)
        Me.tlpIEDDetails.Controls.Add(Me.Label6, 1, 2)
        Me.tlpIEDDetails.Controls.Add(Me.lblIEDClockSource, 2, 4)
        Me.tlpIEDDetails.Controls.Add(Me.Label4, 1, 4)
        Me.tlpIEDDetails.Controls.Add(Me.lblConfRev, 2, 3)
        Me.tlpIEDDetails.Controls.Add(Me.Label5, 1, 3)
        Me.tlpIEDDetails.Controls.Add(Me.lblIEDType, 2, 1)
        Me.tlpIEDDetails.Controls.Add(Me.Label7, 1, 1)
        Me.tlpIEDDetails.Controls.Add(Me.lblIEDName, 2, 0)
        Me.tlpIEDDetails.Controls.Add(Me.Label9, 1, 0)
        Me.tlpIEDDetails.Name = "tlpIEDDetails"
        Me.MyHelpProvider.SetShowHelp(Me.tlpIEDDetails, CType(resources.GetObject("tlpIEDDetails.ShowHelp"), Boolean))
        '
        'lblIEDManf
        '
        resources.ApplyResources(Me.lblIEDManf, "lblIEDManf")
        Me.lblIEDManf.Name = "lblIEDManf"
        Me.MyHelpProvider.SetShowHelp(Me.lblIEDManf, CType(resources.GetObject("lblIEDManf.ShowHelp"), Boolean))
        '
        'Label6
        '
        resources.ApplyResources(Me.Label6, "Label6")
        Me.Label6.Name = "Label6"
        Me.MyHelpProvider.SetShowHelp(Me.Label6, CType(resources.GetObject("Label6.ShowHelp"), Boolean))
        '
        'lblIEDClockSource
        '
        Me.lblIEDClockSource.AutoEllipsis = True
        resources.ApplyResources(Me.lblIEDClockSource, "lblIEDClockSource")
        Me.lblIEDClockSource.Name = "lblIEDClockSource"
        Me.MyHelpProvider.SetShowHelp(Me.lblIEDClockSource, CType(resources.GetObject("lblIEDClockSource.ShowHelp"), Boolean))
        '
        'Label4
        '
        resources.ApplyResources(Me.Label4, "Label4")
        Me.Label4.Name = "Label4"
        Me.MyHelpProvider.SetShowHelp(Me.Label4, CType(resources.GetObject("Label4.ShowHelp"), Boolean))
        '
        'lblConfRev
        '
        Me.lblConfRev.AutoEllipsis = True
        resources.ApplyResources(Me.lblConfRev, "lblConfRev")
        Me.lblConfRev.Name = "lblConfRev"
        Me.MyHelpProvider.SetShowHelp(Me.lblConfRev, CType(resources.GetObject("lblConfRev.ShowHelp"), Boolean))
        '
        'Label5
        '
        resources.ApplyResources(Me.Label5, "Label5")
        Me.Label5.Name = "Label5"
        Me.MyHelpProvider.SetShowHelp(Me.Label5, CType(resources.GetObject("Label5.ShowHelp"), Boolean))
        '
        'lblIEDType
        '
        resources.ApplyResources(Me.lblIEDType, "lblIEDType")
        Me.lblIEDType.Name = "lblIEDType"
        Me.MyHelpProvider.SetShowHelp(Me.lblIEDType, CType(resources.GetObject("lblIEDType.ShowHelp"), Boolean))
        '
        'Label7
        '
        resources.ApplyResources(Me.Label7, "Label7")
        Me.Label7.Name = "Label7"
        Me.MyHelpProvider.SetShowHelp(Me.Label7, CType(resources.GetObject("Label7.ShowHelp"), Boolean))
        '
        'lblIEDName
        '
        Me.lblIEDName.AutoEllipsis = True
        resources.ApplyResources(Me.lblIEDName, "lblIEDName")
        Me.lblIEDName.Name = "lblIEDName"
        Me.MyHelpProvider.SetShowHelp(Me.lblIEDName, CType(resources.GetObject("lblIEDName.ShowHelp"), Boolean))
        '
        'Label9
        '
        resources.ApplyResources(Me.Label9, "Label9")
        Me.Label9.Name = "Label9"
        Me.MyHelpProvider.SetShowHelp(Me.Label9, CType(resources.GetObject("Label9.ShowHelp"), Boolean))
        '
        'GCollapsableGroupBox2
        '
        Me.GCollapsableGroupBox2.BackColor = System.Drawing.Color.Transparent
        resources.ApplyResources(Me.GCollapsableGroupBox2, "GCollapsableGroupBox2")
        Me.GCollapsableGroupBox2.BorderStyle = System.Windows.Forms.Border3DStyle.Flat
        Me.GCollapsableGroupBox2.CaptionFont = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GCollapsableGroupBox2.CaptionFormatFlag = gCollapsableGroupBox.gCollapsableGroupBox.FormatFlag.NoWrap
        Me.GCollapsableGroupBox2.CaptionHeight = 20
        Me.GCollapsableGroupBox2.CaptionStyle = gCollapsableGroupBox.gCollapsableGroupBox.CaptionStyleEnum.Normal
        Me.GCollapsableGroupBox2.CaptionTextAlign = gCollapsableGroupBox.gCollapsableGroupBox.CaptionTextAlignment.Left
        Me.GCollapsableGroupBox2.CollapsedHighlightImage = CType(resources.GetObject("GCollapsableGroupBox2.CollapsedHighlightImage"), System.Drawing.Bitmap)
        Me.GCollapsableGroupBox2.CollapsedImage = CType(resources.GetObject("GCollapsableGroupBox2.CollapsedImage"), System.Drawing.Bitmap)
        Me.GCollapsableGroupBox2.ControlBoxStyle = gCollapsableGroupBox.gCollapsableGroupBox.ControlBoxStyleEnum.PlusMinus
        Me.GCollapsableGroupBox2.Controls.Add(Me.TableLayoutPanel1)
        Me.GCollapsableGroupBox2.ExpandedHighlightImage = CType(resources.GetObject("GCollapsableGroupBox2.ExpandedHighlightImage"), System.Drawing.Bitmap)
        Me.GCollapsableGroupBox2.ExpandedImage = CType(resources.GetObject("GCollapsableGroupBox2.ExpandedImage"), System.Drawing.Bitmap)
        Me.GCollapsableGroupBox2.Name = "GCollapsableGroupBox2"
        Me.GCollapsableGroupBox2.PaneRenderMode = gCollapsableGroupBox.gCollapsableGroupBox.RenderMode.Professional
        Me.GCollapsableGroupBox2.PaneUsesGradient = True
        Me.MyHelpProvider.SetShowHelp(Me.GCollapsableGroupBox2, CType(resources.GetObject("GCollapsableGroupBox2.ShowHelp"), Boolean))
        Me.GCollapsableGroupBox2.ShowTooltips = False
        Me.GCollapsableGroupBox2.Tag = 1
        Me.GCollapsableGroupBox2.TooltipText = ""
        '
        'TableLayoutPanel1
        '
        resources.ApplyResources(Me.TableLayoutPanel1, "TableLayoutPanel1")
        Me.TableLayoutPanel1.Controls.Add(Me.lblTotalIEDs, 2, 2)
        Me.TableLayoutPanel1.Controls.Add(Me.Label3, 1, 2)
        Me.TableLayoutPanel1.Controls.Add(Me.lblNumMelrovexIEDs, 2, 1)
        Me.TableLayoutPanel1.Controls.Add(Me.Label2, 1, 1)
        Me.TableLayoutPanel1.Controls.Add(Me.lblSchemaVer, 2, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.Label1, 1, 0)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.MyHelpProvider.SetShowHelp(Me.TableLayoutPanel1, CType(resources.GetObject("TableLayoutPanel1.ShowHelp"), Boolean))
        '
        'lblTotalIEDs
        '
        resources.ApplyResources(Me.lblTotalIEDs, "lblTotalIEDs")
        Me.lblTotalIEDs.Name = "lblTotalIEDs"
        Me.MyHelpProvider.SetShowHelp(Me.lblTotalIEDs, CType(resources.GetObject("lblTotalIEDs.ShowHelp"), Boolean))
        '
        'Label3
        '
        resources.ApplyResources(Me.Label3, "Label3")
        Me.Label3.Name = "Label3"
        Me.MyHelpProvider.SetShowHelp(Me.Label3, CType(resources.GetObject("Label3.ShowHelp"), Boolean))
        '
        'lblNumMelrovexIEDs
        '
        resources.ApplyResources(Me.lblNumMelrovexIEDs, "lblNumMelrovexIEDs")
        Me.lblNumMelrovexIEDs.Name = "lblNumMelrovexIEDs"
        Me.MyHelpProvider.SetShowHelp(Me.lblNumMelrovexIEDs, CType(resources.GetObject("lblNumMelrovexIEDs.ShowHelp"), Boolean))
        '
        'Label2
        '
        resources.ApplyResources(Me.Label2, "Label2")
        Me.Label2.Name = "Label2"
        Me.MyHelpProvider.SetShowHelp(Me.Label2, CType(resources.GetObject("Label2.ShowHelp"), Boolean))
        '
        'lblSchemaVer
        '
        Me.lblSchemaVer.AutoEllipsis = True
        resources.ApplyResources(Me.lblSchemaVer, "lblSchemaVer")
        Me.lblSchemaVer.Name = "lblSchemaVer"
        Me.MyHelpProvider.SetShowHelp(Me.lblSchemaVer, CType(resources.GetObject("lblSchemaVer.ShowHelp"), Boolean))
        '
        'Label1
        '
        resources.ApplyResources(Me.Label1, "Label1")
        Me.Label1.Name = "Label1"
        Me.MyHelpProvider.SetShowHelp(Me.Label1, CType(resources.GetObject("Label1.ShowHelp"), Boolean))
        '
        'GCollapsableGroupBox1
        '
        Me.GCollapsableGroupBox1.BackColor = System.Drawing.Color.Transparent
        resources.ApplyResources(Me.GCollapsableGroupBox1, "GCollapsableGroupBox1")
        Me.GCollapsableGroupBox1.BorderStyle = System.Windows.Forms.Border3DStyle.Flat
        Me.GCollapsableGroupBox1.CaptionFont = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GCollapsableGroupBox1.CaptionFormatFlag = gCollapsableGroupBox.gCollapsableGroupBox.FormatFlag.NoWrap
        Me.GCollapsableGroupBox1.CaptionHeight = 20
        Me.GCollapsableGroupBox1.CaptionStyle = gCollapsableGroupBox.gCollapsableGroupBox.CaptionStyleEnum.Normal
        Me.GCollapsableGroupBox1.CaptionTextAlign = gCollapsableGroupBox.gCollapsableGroupBox.CaptionTextAlignment.Left
        Me.GCollapsableGroupBox1.CollapsedHighlightImage = CType(resources.GetObject("GCollapsableGroupBox1.CollapsedHighlightImage"), System.Drawing.Bitmap)
        Me.GCollapsableGroupBox1.CollapsedImage = CType(resources.GetObject("GCollapsableGroupBox1.CollapsedImage"), System.Drawing.Bitmap)
        Me.GCollapsableGroupBox1.ControlBoxStyle = gCollapsableGroupBox.gCollapsableGroupBox.ControlBoxStyleEnum.PlusMinus
        Me.GCollapsableGroupBox1.Controls.Add(Me.TableLayoutPanel2)
        Me.GCollapsableGroupBox1.ExpandedHighlightImage = CType(resources.GetObject("GCollapsableGroupBox1.ExpandedHighlightImage"), System.Drawing.Bitmap)
        Me.GCollapsableGroupBox1.ExpandedImage = CType(resources.GetObject("GCollapsableGroupBox1.ExpandedImage"), System.Drawing.Bitmap)
        Me.GCollapsableGroupBox1.Name = "GCollapsableGroupBox1"
        Me.GCollapsableGroupBox1.PaneRenderMode = gCollapsableGroupBox.gCollapsableGroupBox.RenderMode.Professional
        Me.GCollapsableGroupBox1.PaneUsesGradient = True
        Me.MyHelpProvider.SetShowHelp(Me.GCollapsableGroupBox1, CType(resources.GetObject("GCollapsableGroupBox1.ShowHelp"), Boolean))
        Me.GCollapsableGroupBox1.ShowTooltips = False
        Me.GCollapsableGroupBox1.Tag = 2
        Me.GCollapsableGroupBox1.TooltipText = ""
        '
        'TableLayoutPanel2
        '
        resources.ApplyResources(Me.TableLayoutPanel2, "TableLayoutPanel2")
        Me.TableLayoutPanel2.Controls.Add(Me.lnklblViewSCL, 1, 0)
        Me.TableLayoutPanel2.Controls.Add(Me.lnklblEdit, 1, 1)
        Me.TableLayoutPanel2.Controls.Add(Me.lnklblSend2Device, 1, 3)
        Me.TableLayoutPanel2.Controls.Add(Me.lnklblGenerateConfigs, 1, 4)
        Me.TableLayoutPanel2.Controls.Add(Me.lnklblSelectAllSupported, 1, 5)
        Me.TableLayoutPanel2.Controls.Add(Me.lnklblValidate, 1, 2)
        Me.TableLayoutPanel2.Name = "TableLayoutPanel2"
        Me.MyHelpProvider.SetShowHelp(Me.TableLayoutPanel2, CType(resources.GetObject("TableLayoutPanel2.ShowHelp"), Boolean))
        '
        'lnklblViewSCL
        '
        resources.ApplyResources(Me.lnklblViewSCL, "lnklblViewSCL")
        Me.lnklblViewSCL.LinkBehavior = System.Windows.Forms.LinkBehavior.HoverUnderline
        Me.lnklblViewSCL.LinkColor = System.Drawing.SystemColors.WindowText
        Me.lnklblViewSCL.Name = "lnklblViewSCL"
        Me.MyHelpProvider.SetShowHelp(Me.lnklblViewSCL, CType(resources.GetObject("lnklblViewSCL.ShowHelp"), Boolean))
        Me.lnklblViewSCL.TabStop = True
        '
        'lnklblEdit
        '
        resources.ApplyResources(Me.lnklblEdit, "lnklblEdit")
        Me.lnklblEdit.LinkBehavior = System.Windows.Forms.LinkBehavior.HoverUnderline
        Me.lnklblEdit.LinkColor = System.Drawing.SystemColors.WindowText
        Me.lnklblEdit.Name = "lnklblEdit"
        Me.MyHelpProvider.SetShowHelp(Me.lnklblEdit, CType(resources.GetObject("lnklblEdit.ShowHelp"), Boolean))
        Me.lnklblEdit.TabStop = True
        '
        'lnklblSend2Device
        '
        resources.ApplyResources(Me.lnklblSend2Device, "lnklblSend2Device")
        Me.lnklblSend2Device.LinkBehavior = System.Windows.Forms.LinkBehavior.HoverUnderline
        Me.lnklblSend2Device.LinkColor = System.Drawing.SystemColors.WindowText
        Me.lnklblSend2Device.Name = "lnklblSend2Device"
        Me.MyHelpProvider.SetShowHelp(Me.lnklblSend2Device, CType(resources.GetObject("lnklblSend2Device.ShowHelp"), Boolean))
        Me.lnklblSend2Device.TabStop = True
        '
        'lnklblGenerateConfigs
        '
        resources.ApplyResources(Me.lnklblGenerateConfigs, "lnklblGenerateConfigs")
        Me.lnklblGenerateConfigs.LinkBehavior = System.Windows.Forms.LinkBehavior.HoverUnderline
        Me.lnklblGenerateConfigs.LinkColor = System.Drawing.SystemColors.WindowText
        Me.lnklblGenerateConfigs.Name = "lnklblGenerateConfigs"
        Me.MyHelpProvider.SetShowHelp(Me.lnklblGenerateConfigs, CType(resources.GetObject("lnklblGenerateConfigs.ShowHelp"), Boolean))
        Me.lnklblGenerateConfigs.TabStop = True
        '
        'lnklblSelectAllSupported
        '
        resources.ApplyResources(Me.lnklblSelectAllSupported, "lnklblSelectAllSupported")
        Me.lnklblSelectAllSupported.LinkBehavior = System.Windows.Forms.LinkBehavior.HoverUnderline
        Me.lnklblSelectAllSupported.LinkColor = System.Drawing.SystemColors.WindowText
        Me.lnklblSelectAllSupported.Name = "lnklblSelectAllSupported"
        Me.MyHelpProvider.SetShowHelp(Me.lnklblSelectAllSupported, CType(resources.GetObject("lnklblSelectAllSupported.ShowHelp"), Boolean))
        Me.lnklblSelectAllSupported.TabStop = True
        '
        'lnklblValidate
        '
        resources.ApplyResources(Me.lnklblValidate, "lnklblValidate")
        Me.lnklblValidate.LinkBehavior = System.Windows.Forms.LinkBehavior.HoverUnderline
        Me.lnklblValidate.LinkColor = System.Drawing.SystemColors.WindowText
        Me.lnklblValidate.Name = "lnklblValidate"
        Me.MyHelpProvider.SetShowHelp(Me.lnklblValidate, CType(resources.GetObject("lnklblValidate.ShowHelp"), Boolean))
        Me.lnklblValidate.TabStop = True
        '
        'frmExplorer
        '
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ControlBox = False
        Me.Controls.Add(Me.ExplorerSplitContainer)
        Me.Controls.Add(Me.mnuMain)
        Me.DoubleBuffered = True
        Me.MyHelpProvider.SetHelpKeyword(Me, resources.GetString("$this.HelpKeyword"))
        Me.MyHelpProvider.SetHelpNavigator(Me, CType(resources.GetObject("$this.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmExplorer"
        Me.MyHelpProvider.SetShowHelp(Me, CType(resources.GetObject("$this.ShowHelp"), Boolean))
        Me.WindowState = System.Windows.Forms.FormWindowState.Maximized
        Me.mnuItem.ResumeLayout(False)
        Me.mnuView.ResumeLayout(False)
        Me.mnuMain.ResumeLayout(False)
        Me.mnuMain.PerformLayout()
        Me.ExplorerSplitContainer.Panel1.ResumeLayout(False)
        Me.ExplorerSplitContainer.Panel2.ResumeLayout(False)
        Me.ExplorerSplitContainer.ResumeLayout(False)
        Me.cglExplorer.ResumeLayout(False)
        Me.GCollapsableGroupBox3.ResumeLayout(False)
        Me.tlpIEDDetails.ResumeLayout(False)
        Me.tlpIEDDetails.PerformLayout()
        Me.GCollapsableGroupBox2.ResumeLayout(False)
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.TableLayoutPanel1.PerformLayout()
        Me.GCollapsableGroupBox1.ResumeLayout(False)
        Me.TableLayoutPanel2.ResumeLayout(False)
        Me.TableLayoutPanel2.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents lstExplorer As System.Windows.Forms.ListView
    Friend WithEvents imgLarge As System.Windows.Forms.ImageList
    Friend WithEvents mnuItem As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents mnuItem_EditConfig As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents imgSmall As System.Windows.Forms.ImageList
    Friend WithEvents mnuView As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents mnuView_View As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuView_View_Icons As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuView_View_Tiles As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuView_View_List As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuView_View_Details As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents colName As System.Windows.Forms.ColumnHeader
    Friend WithEvents colSubNetwork As System.Windows.Forms.ColumnHeader
    Friend WithEvents colDescription As System.Windows.Forms.ColumnHeader
    Friend WithEvents colType As System.Windows.Forms.ColumnHeader
    Friend WithEvents colConfigRev As System.Windows.Forms.ColumnHeader
    Friend WithEvents mnuView_ShowInGroups As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents colClockSource As System.Windows.Forms.ColumnHeader
    Friend WithEvents mnuMain As System.Windows.Forms.MenuStrip
    Friend WithEvents mnuMain_View As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuMain_Tools_ViewSCLFile As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents mnuItem_Download As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuItem_GenerateConfiguration As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuItem_ValidateConfig As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents cglExplorer As gCollapsableGroupBox.gCollapsableGroupBoxList
    Friend WithEvents GCollapsableGroupBox1 As gCollapsableGroupBox.gCollapsableGroupBox
    Friend WithEvents lnklblEdit As System.Windows.Forms.LinkLabel
    Friend WithEvents lnklblValidate As System.Windows.Forms.LinkLabel
    Friend WithEvents lnklblSend2Device As System.Windows.Forms.LinkLabel
    Friend WithEvents lnklblGenerateConfigs As System.Windows.Forms.LinkLabel
    Friend WithEvents lnklblSelectAllSupported As System.Windows.Forms.LinkLabel
    Friend WithEvents TableLayoutPanel2 As gTLP
    Friend WithEvents ExplorerSplitContainer As System.Windows.Forms.SplitContainer
    Friend WithEvents GCollapsableGroupBox2 As gCollapsableGroupBox.gCollapsableGroupBox
    Friend WithEvents TableLayoutPanel1 As gTLP
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents lblSchemaVer As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents lblTotalIEDs As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents lblNumMelrovexIEDs As System.Windows.Forms.Label
    Friend WithEvents GCollapsableGroupBox3 As gCollapsableGroupBox.gCollapsableGroupBox
    Friend WithEvents tlpIEDDetails As gTLP
    Friend WithEvents lblConfRev As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents lblIEDType As System.Windows.Forms.Label
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents lblIEDName As System.Windows.Forms.Label
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents lblIEDClockSource As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents lnklblViewSCL As System.Windows.Forms.LinkLabel
    Friend WithEvents MyHelpProvider As System.Windows.Forms.HelpProvider
    Friend WithEvents lblIEDManf As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
End Class
