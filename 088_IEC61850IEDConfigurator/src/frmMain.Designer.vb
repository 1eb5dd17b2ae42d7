<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmMain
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmMain))
        Me.OpenToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.SaveToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.SaveSelectedIEDsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.SaveAllIEDsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.CloseMainMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.Seperator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.ExitMainMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.BottomToolStripPanel = New System.Windows.Forms.ToolStripPanel()
        Me.TopToolStripPanel = New System.Windows.Forms.ToolStripPanel()
        Me.RightToolStripPanel = New System.Windows.Forms.ToolStripPanel()
        Me.LeftToolStripPanel = New System.Windows.Forms.ToolStripPanel()
        Me.ContentPanel = New System.Windows.Forms.ToolStripContentPanel()
        Me.tbrToolBar = New System.Windows.Forms.ToolStrip()
        Me.tbrToolBar_New = New System.Windows.Forms.ToolStripButton()
        Me.tbrToolBar_Open = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator4 = New System.Windows.Forms.ToolStripSeparator()
        Me.tbrToolBar_ManageIED = New System.Windows.Forms.ToolStripButton()
        Me.toolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator()
        Me.tbrToolBar_Help = New System.Windows.Forms.ToolStripButton()
        Me.staStatusStrip = New System.Windows.Forms.StatusStrip()
        Me.staStatusStrip_Label = New System.Windows.Forms.ToolStripStatusLabel()
        Me.tsProgBar = New System.Windows.Forms.ToolStripProgressBar()
        Me.MdiTabStrip = New gMdiTabStrip.gMdiTabStrip()
        Me.mnuMain_File = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuMain_File_New = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuMain_File_Open = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuMain_File_CloseAll = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuMain_File_SaveAll = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator3 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuMain_File_Import = New System.Windows.Forms.ToolStripMenuItem()
        Me.toolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuMain_File_Recent = New System.Windows.Forms.ToolStripMenuItem()
        Me.RecentSeperator = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuMain_File_Exit = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuMain_View = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuMain_View_Show = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuMain_View_ShowToolbar = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuMain_View_ShowMdiTabBar = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuMain_View_ShowStsBar = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuMain_Device = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuMain_Device_ManageIED = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuMain_Tools = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuMain_Tools_Options = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator6 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuMain_Tools_ExportICD = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuMain_Window = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuMain_WindowNext = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuMain_WindowPrevious = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuMain_Help = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuMain_Help_ViewHelp = New System.Windows.Forms.ToolStripMenuItem()
        Me.toolStripSeparator5 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuMain_Help_About = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuMain = New System.Windows.Forms.MenuStrip()
        Me.tbrToolBar.SuspendLayout()
        Me.staStatusStrip.SuspendLayout()
        CType(Me.MdiTabStrip, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.mnuMain.SuspendLayout()
        Me.SuspendLayout()
        '
        'OpenToolStripMenuItem
        '
        Me.OpenToolStripMenuItem.Name = "OpenToolStripMenuItem"
        resources.ApplyResources(Me.OpenToolStripMenuItem, "OpenToolStripMenuItem")
        '
        'SaveToolStripMenuItem
        '
        Me.SaveToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.SaveSelectedIEDsToolStripMenuItem, Me.SaveAllIEDsToolStripMenuItem})
        Me.SaveToolStripMenuItem.Name = "SaveToolStripMenuItem"
        resources.ApplyResources(Me.SaveToolStripMenuItem, "SaveToolStripMenuItem")
        '
        'SaveSelectedIEDsToolStripMenuItem
        '
        Me.SaveSelectedIEDsToolStripMenuItem.Name = "SaveSelectedIEDsToolStripMenuItem"
        resources.ApplyResources(Me.SaveSelectedIEDsToolStripMenuItem, "SaveSelectedIEDsToolStripMenuItem")
        '
        'SaveAllIEDsToolStripMenuItem
        '
        Me.SaveAllIEDsToolStripMenuItem.Name = "SaveAllIEDsToolStripMenuItem"
        resources.ApplyResources(Me.SaveAllIEDsToolStripMenuItem, "SaveAllIEDsToolStripMenuItem")
        '
        'CloseMainMenuItem
        '
        Me.CloseMainMenuItem.Name = "CloseMainMenuItem"
        resources.ApplyResources(Me.CloseMainMenuItem, "CloseMainMenuItem")
        '
        'Seperator1
        '
        Me.Seperator1.Name = "Seperator1"
        resources.ApplyResources(Me.Seperator1, "Seperator1")
        '
        'ExitMainMenuItem
        '
        Me.ExitMainMenuItem.Name = "ExitMainMenuItem"
        resources.ApplyResources(Me.ExitMainMenuItem, "ExitMainMenuItem")
        '
        'BottomToolStripPanel
        '
        resources.ApplyResources(Me.BottomToolStripPanel, "BottomToolStripPanel")
        Me.BottomToolStripPanel.Name = "BottomToolStripPanel"
        Me.BottomToolStripPanel.Orientation = System.Windows.Forms.Orientation.Horizontal
        Me.BottomToolStripPanel.RowMargin = New System.Windows.Forms.Padding(3, 0, 0, 0)
        '
        'TopToolStripPanel
        '
        resources.ApplyResources(Me.TopToolStripPanel, "TopToolStripPanel")
        Me.TopToolStripPanel.Name = "TopToolStripPanel"
        Me.TopToolStripPanel.Orientation = System.Windows.Forms.Orientation.Horizontal
        Me.TopToolStripPanel.RowMargin = New System.Windows.Forms.Padding(3, 0, 0, 0)
        '
        'RightToolStripPanel
        '
        resources.ApplyResources(Me.RightToolStripPanel, "RightToolStripPanel")
        Me.RightToolStripPanel.Name = "RightToolStripPanel"
        Me.RightToolStripPanel.Orientation = System.Windows.Forms.Orientation.Horizontal
        Me.RightToolStripPanel.RowMargin = New System.Windows.Forms.Padding(3, 0, 0, 0)
        '
        'LeftToolStripPanel
        '
        resources.ApplyResources(Me.LeftToolStripPanel, "LeftToolStripPanel")
        Me.LeftToolStripPanel.Name = "LeftToolStripPanel"
        Me.LeftToolStripPanel.Orientation = System.Windows.Forms.Orientation.Horizontal
        Me.LeftToolStripPanel.RowMargin = New System.Windows.Forms.Padding(3, 0, 0, 0)
        '
        'ContentPanel
        '
        resources.ApplyResources(Me.ContentPanel, "ContentPanel")
        '
        'tbrToolBar
        '
        Me.tbrToolBar.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.tbrToolBar.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tbrToolBar_New, Me.tbrToolBar_Open, Me.ToolStripSeparator4, Me.tbrToolBar_ManageIED, Me.toolStripSeparator2, Me.tbrToolBar_Help})
        resources.ApplyResources(Me.tbrToolBar, "tbrToolBar")
        Me.tbrToolBar.Name = "tbrToolBar"
        Me.tbrToolBar.Stretch = True
        '
        'tbrToolBar_New
        '
        Me.tbrToolBar_New.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        resources.ApplyResources(Me.tbrToolBar_New, "tbrToolBar_New")
        Me.tbrToolBar_New.Name = "tbrToolBar_New"
        '
        'tbrToolBar_Open
        '
        Me.tbrToolBar_Open.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        resources.ApplyResources(Me.tbrToolBar_Open, "tbrToolBar_Open")
        Me.tbrToolBar_Open.Name = "tbrToolBar_Open"
        '
        'ToolStripSeparator4
        '
        Me.ToolStripSeparator4.BackColor = System.Drawing.SystemColors.Control
        Me.ToolStripSeparator4.Name = "ToolStripSeparator4"
        resources.ApplyResources(Me.ToolStripSeparator4, "ToolStripSeparator4")
        '
        'tbrToolBar_ManageIED
        '
        Me.tbrToolBar_ManageIED.BackColor = System.Drawing.SystemColors.Control
        Me.tbrToolBar_ManageIED.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        resources.ApplyResources(Me.tbrToolBar_ManageIED, "tbrToolBar_ManageIED")
        Me.tbrToolBar_ManageIED.Name = "tbrToolBar_ManageIED"
        '
        'toolStripSeparator2
        '
        Me.toolStripSeparator2.Name = "toolStripSeparator2"
        resources.ApplyResources(Me.toolStripSeparator2, "toolStripSeparator2")
        '
        'tbrToolBar_Help
        '
        Me.tbrToolBar_Help.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        resources.ApplyResources(Me.tbrToolBar_Help, "tbrToolBar_Help")
        Me.tbrToolBar_Help.Name = "tbrToolBar_Help"
        '
        'staStatusStrip
        '
        Me.staStatusStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.staStatusStrip_Label, Me.tsProgBar})
        resources.ApplyResources(Me.staStatusStrip, "staStatusStrip")
        Me.staStatusStrip.Name = "staStatusStrip"
        Me.staStatusStrip.RenderMode = System.Windows.Forms.ToolStripRenderMode.Professional
        '
        'staStatusStrip_Label
        '
        Me.staStatusStrip_Label.Name = "staStatusStrip_Label"
        resources.ApplyResources(Me.staStatusStrip_Label, "staStatusStrip_Label")
        Me.staStatusStrip_Label.Spring = True
        '
        'tsProgBar
        '
        Me.tsProgBar.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right
        resources.ApplyResources(Me.tsProgBar, "tsProgBar")
        Me.tsProgBar.Margin = New System.Windows.Forms.Padding(1, 5, 1, 5)
        Me.tsProgBar.MarqueeAnimationSpeed = 75
        Me.tsProgBar.Maximum = 10000
        Me.tsProgBar.Name = "tsProgBar"
        Me.tsProgBar.Padding = New System.Windows.Forms.Padding(0, 0, 10, 0)
        Me.tsProgBar.Step = 1
        Me.tsProgBar.Style = System.Windows.Forms.ProgressBarStyle.Continuous
        '
        'MdiTabStrip
        '
        Me.MdiTabStrip.ActiveTabColor = System.Drawing.SystemColors.ButtonFace
        Me.MdiTabStrip.ActiveTabFont = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.MdiTabStrip.AllowDrop = True
        resources.ApplyResources(Me.MdiTabStrip, "MdiTabStrip")
        Me.MdiTabStrip.InactiveTabColor = System.Drawing.Color.FromArgb(CType(CType(126, Byte), Integer), CType(CType(186, Byte), Integer), CType(CType(234, Byte), Integer))
        Me.MdiTabStrip.InactiveTabFont = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.MdiTabStrip.MdiNewTabImage = Nothing
        Me.MdiTabStrip.MdiWindowState = gMdiTabStrip.MdiChildWindowState.Maximized
        Me.MdiTabStrip.MouseOverTabColor = System.Drawing.Color.FromArgb(CType(CType(247, Byte), Integer), CType(CType(247, Byte), Integer), CType(CType(247, Byte), Integer))
        Me.MdiTabStrip.MouseOverTabFont = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.MdiTabStrip.Name = "MdiTabStrip"
        Me.MdiTabStrip.NewTabToolTipText = "New Tab"
        Me.MdiTabStrip.RenderMode = gMdiTabStrip.gMdiTabStrip.eRenderMode.Win7
        '
        'mnuMain_File
        '
        Me.mnuMain_File.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuMain_File_New, Me.mnuMain_File_Open, Me.mnuMain_File_CloseAll, Me.mnuMain_File_SaveAll, Me.ToolStripSeparator3, Me.mnuMain_File_Import, Me.toolStripSeparator1, Me.mnuMain_File_Recent, Me.RecentSeperator, Me.mnuMain_File_Exit})
        Me.mnuMain_File.Name = "mnuMain_File"
        resources.ApplyResources(Me.mnuMain_File, "mnuMain_File")
        '
        'mnuMain_File_New
        '
        resources.ApplyResources(Me.mnuMain_File_New, "mnuMain_File_New")
        Me.mnuMain_File_New.Name = "mnuMain_File_New"
        '
        'mnuMain_File_Open
        '
        resources.ApplyResources(Me.mnuMain_File_Open, "mnuMain_File_Open")
        Me.mnuMain_File_Open.Name = "mnuMain_File_Open"
        '
        'mnuMain_File_CloseAll
        '
        Me.mnuMain_File_CloseAll.Name = "mnuMain_File_CloseAll"
        resources.ApplyResources(Me.mnuMain_File_CloseAll, "mnuMain_File_CloseAll")
        '
        'mnuMain_File_SaveAll
        '
        Me.mnuMain_File_SaveAll.Name = "mnuMain_File_SaveAll"
        resources.ApplyResources(Me.mnuMain_File_SaveAll, "mnuMain_File_SaveAll")
        '
        'ToolStripSeparator3
        '
        Me.ToolStripSeparator3.Name = "ToolStripSeparator3"
        resources.ApplyResources(Me.ToolStripSeparator3, "ToolStripSeparator3")
        '
        'mnuMain_File_Import
        '
        Me.mnuMain_File_Import.Name = "mnuMain_File_Import"
        resources.ApplyResources(Me.mnuMain_File_Import, "mnuMain_File_Import")
        '
        'toolStripSeparator1
        '
        Me.toolStripSeparator1.Name = "toolStripSeparator1"
        resources.ApplyResources(Me.toolStripSeparator1, "toolStripSeparator1")
        '
        'mnuMain_File_Recent
        '
        Me.mnuMain_File_Recent.Name = "mnuMain_File_Recent"
        resources.ApplyResources(Me.mnuMain_File_Recent, "mnuMain_File_Recent")
        '
        'RecentSeperator
        '
        Me.RecentSeperator.Name = "RecentSeperator"
        resources.ApplyResources(Me.RecentSeperator, "RecentSeperator")
        '
        'mnuMain_File_Exit
        '
        Me.mnuMain_File_Exit.Name = "mnuMain_File_Exit"
        resources.ApplyResources(Me.mnuMain_File_Exit, "mnuMain_File_Exit")
        '
        'mnuMain_View
        '
        Me.mnuMain_View.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuMain_View_Show})
        Me.mnuMain_View.Name = "mnuMain_View"
        resources.ApplyResources(Me.mnuMain_View, "mnuMain_View")
        '
        'mnuMain_View_Show
        '
        Me.mnuMain_View_Show.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuMain_View_ShowToolbar, Me.mnuMain_View_ShowMdiTabBar, Me.mnuMain_View_ShowStsBar})
        Me.mnuMain_View_Show.Name = "mnuMain_View_Show"
        resources.ApplyResources(Me.mnuMain_View_Show, "mnuMain_View_Show")
        '
        'mnuMain_View_ShowToolbar
        '
        Me.mnuMain_View_ShowToolbar.Checked = True
        Me.mnuMain_View_ShowToolbar.CheckState = System.Windows.Forms.CheckState.Checked
        Me.mnuMain_View_ShowToolbar.Name = "mnuMain_View_ShowToolbar"
        resources.ApplyResources(Me.mnuMain_View_ShowToolbar, "mnuMain_View_ShowToolbar")
        '
        'mnuMain_View_ShowMdiTabBar
        '
        Me.mnuMain_View_ShowMdiTabBar.Checked = True
        Me.mnuMain_View_ShowMdiTabBar.CheckState = System.Windows.Forms.CheckState.Checked
        Me.mnuMain_View_ShowMdiTabBar.Name = "mnuMain_View_ShowMdiTabBar"
        resources.ApplyResources(Me.mnuMain_View_ShowMdiTabBar, "mnuMain_View_ShowMdiTabBar")
        '
        'mnuMain_View_ShowStsBar
        '
        Me.mnuMain_View_ShowStsBar.Checked = True
        Me.mnuMain_View_ShowStsBar.CheckState = System.Windows.Forms.CheckState.Checked
        Me.mnuMain_View_ShowStsBar.Name = "mnuMain_View_ShowStsBar"
        resources.ApplyResources(Me.mnuMain_View_ShowStsBar, "mnuMain_View_ShowStsBar")
        '
        'mnuMain_Device
        '
        Me.mnuMain_Device.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuMain_Device_ManageIED})
        Me.mnuMain_Device.Name = "mnuMain_Device"
        resources.ApplyResources(Me.mnuMain_Device, "mnuMain_Device")
        '
        'mnuMain_Device_ManageIED
        '
        resources.ApplyResources(Me.mnuMain_Device_ManageIED, "mnuMain_Device_ManageIED")
        Me.mnuMain_Device_ManageIED.Name = "mnuMain_Device_ManageIED"
        '
        'mnuMain_Tools
        '
        Me.mnuMain_Tools.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuMain_Tools_Options, Me.ToolStripSeparator6, Me.mnuMain_Tools_ExportICD})
        Me.mnuMain_Tools.Name = "mnuMain_Tools"
        resources.ApplyResources(Me.mnuMain_Tools, "mnuMain_Tools")
        '
        'mnuMain_Tools_Options
        '
        Me.mnuMain_Tools_Options.Name = "mnuMain_Tools_Options"
        resources.ApplyResources(Me.mnuMain_Tools_Options, "mnuMain_Tools_Options")
        '
        'ToolStripSeparator6
        '
        Me.ToolStripSeparator6.Name = "ToolStripSeparator6"
        resources.ApplyResources(Me.ToolStripSeparator6, "ToolStripSeparator6")
        '
        'mnuMain_Tools_ExportICD
        '
        Me.mnuMain_Tools_ExportICD.Name = "mnuMain_Tools_ExportICD"
        resources.ApplyResources(Me.mnuMain_Tools_ExportICD, "mnuMain_Tools_ExportICD")
        '
        'mnuMain_Window
        '
        Me.mnuMain_Window.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuMain_WindowNext, Me.mnuMain_WindowPrevious})
        Me.mnuMain_Window.Name = "mnuMain_Window"
        resources.ApplyResources(Me.mnuMain_Window, "mnuMain_Window")
        '
        'mnuMain_WindowNext
        '
        Me.mnuMain_WindowNext.Name = "mnuMain_WindowNext"
        resources.ApplyResources(Me.mnuMain_WindowNext, "mnuMain_WindowNext")
        '
        'mnuMain_WindowPrevious
        '
        Me.mnuMain_WindowPrevious.Name = "mnuMain_WindowPrevious"
        resources.ApplyResources(Me.mnuMain_WindowPrevious, "mnuMain_WindowPrevious")
        '
        'mnuMain_Help
        '
        Me.mnuMain_Help.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuMain_Help_ViewHelp, Me.toolStripSeparator5, Me.mnuMain_Help_About})
        Me.mnuMain_Help.Name = "mnuMain_Help"
        resources.ApplyResources(Me.mnuMain_Help, "mnuMain_Help")
        '
        'mnuMain_Help_ViewHelp
        '
        resources.ApplyResources(Me.mnuMain_Help_ViewHelp, "mnuMain_Help_ViewHelp")
        Me.mnuMain_Help_ViewHelp.Name = "mnuMain_Help_ViewHelp"
        '
        'toolStripSeparator5
        '
        Me.toolStripSeparator5.Name = "toolStripSeparator5"
        resources.ApplyResources(Me.toolStripSeparator5, "toolStripSeparator5")
        '
        'mnuMain_Help_About
        '
        Me.mnuMain_Help_About.Name = "mnuMain_Help_About"
        resources.ApplyResources(Me.mnuMain_Help_About, "mnuMain_Help_About")
        '
        'mnuMain
        '
        Me.mnuMain.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuMain_File, Me.mnuMain_View, Me.mnuMain_Device, Me.mnuMain_Tools, Me.mnuMain_Window, Me.mnuMain_Help})
        resources.ApplyResources(Me.mnuMain, "mnuMain")
        Me.mnuMain.MdiWindowListItem = Me.mnuMain_Window
        Me.mnuMain.Name = "mnuMain"
        '
        'frmMain
        '
        Me.AllowDrop = True
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.MdiTabStrip)
        Me.Controls.Add(Me.staStatusStrip)
        Me.Controls.Add(Me.tbrToolBar)
        Me.Controls.Add(Me.mnuMain)
        Me.DoubleBuffered = True
        MyBase.IsMdiContainer = True
        Me.MainMenuStrip = Me.mnuMain
        Me.Name = "frmMain"
        Me.tbrToolBar.ResumeLayout(False)
        Me.tbrToolBar.PerformLayout()
        Me.staStatusStrip.ResumeLayout(False)
        Me.staStatusStrip.PerformLayout()
        CType(Me.MdiTabStrip, System.ComponentModel.ISupportInitialize).EndInit()
        Me.mnuMain.ResumeLayout(False)
        Me.mnuMain.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents MenuStrip As System.Windows.Forms.MenuStrip
    Friend WithEvents FileToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents OpenToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents SaveToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents CloseMainMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Seperator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ExitMainMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ViewToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents SaveSelectedIEDsToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents SaveAllIEDsToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
  
    Friend WithEvents BottomToolStripPanel As System.Windows.Forms.ToolStripPanel
    Friend WithEvents TopToolStripPanel As System.Windows.Forms.ToolStripPanel
    Friend WithEvents RightToolStripPanel As System.Windows.Forms.ToolStripPanel
    Friend WithEvents LeftToolStripPanel As System.Windows.Forms.ToolStripPanel
    Friend WithEvents ContentPanel As System.Windows.Forms.ToolStripContentPanel
    Friend WithEvents tbrToolBar As System.Windows.Forms.ToolStrip
    Friend WithEvents tbrToolBar_New As System.Windows.Forms.ToolStripButton
    Friend WithEvents tbrToolBar_Open As System.Windows.Forms.ToolStripButton
    Friend WithEvents toolStripSeparator2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents tbrToolBar_Help As System.Windows.Forms.ToolStripButton
    Friend WithEvents staStatusStrip As System.Windows.Forms.StatusStrip
    Friend WithEvents staStatusStrip_Label As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents ToolStripSeparator4 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents tbrToolBar_ManageIED As System.Windows.Forms.ToolStripButton
    Friend WithEvents MdiTabStrip As gMdiTabStrip.gMdiTabStrip
    Friend WithEvents tsProgBar As System.Windows.Forms.ToolStripProgressBar
    Friend WithEvents mnuMain_File As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuMain_File_New As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuMain_File_Open As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuMain_File_CloseAll As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuMain_File_SaveAll As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator3 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents mnuMain_File_Import As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents toolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents mnuMain_File_Recent As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents RecentSeperator As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents mnuMain_File_Exit As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuMain_View As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuMain_View_Show As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuMain_View_ShowToolbar As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuMain_View_ShowMdiTabBar As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuMain_View_ShowStsBar As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuMain_Device As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuMain_Device_ManageIED As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuMain_Tools As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuMain_Tools_Options As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator6 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents mnuMain_Tools_ExportICD As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuMain_Window As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuMain_WindowNext As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuMain_WindowPrevious As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuMain_Help As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuMain_Help_ViewHelp As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents toolStripSeparator5 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents mnuMain_Help_About As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuMain As System.Windows.Forms.MenuStrip

End Class
