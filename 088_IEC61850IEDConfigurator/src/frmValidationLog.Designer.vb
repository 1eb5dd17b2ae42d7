Imports System.Windows.Forms

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmValidationLog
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
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmValidationLog))
        Me.MainToolStrip = New System.Windows.Forms.ToolStrip
        Me.Errors_ToolStripButton = New System.Windows.Forms.ToolStripButton
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator
        Me.Warnings_ToolStripButton = New System.Windows.Forms.ToolStripButton
        Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator
        Me.Messages_ToolStripButton = New System.Windows.Forms.ToolStripButton
        Me.ToolStripSeparator3 = New System.Windows.Forms.ToolStripSeparator
        Me.Filter_ToolStripComboBox = New System.Windows.Forms.ToolStripComboBox
        Me.ToolStripLabel1 = New System.Windows.Forms.ToolStripLabel
        Me.SaveToolStripButton = New System.Windows.Forms.ToolStripButton
        Me.toolStripSeparator = New System.Windows.Forms.ToolStripSeparator
        Me.lvEntries = New System.Windows.Forms.ListView
        Me.colIcon = New System.Windows.Forms.ColumnHeader
        Me.colNum = New System.Windows.Forms.ColumnHeader
        Me.colDescription = New System.Windows.Forms.ColumnHeader
        Me.colCat = New System.Windows.Forms.ColumnHeader
        Me.LogImages = New System.Windows.Forms.ImageList(Me.components)
        Me.MyHelpProvider = New System.Windows.Forms.HelpProvider
        Me.MainToolStrip.SuspendLayout()
        Me.SuspendLayout()
        '
        'MainToolStrip
        '
        Me.MainToolStrip.AllowMerge = False
        Me.MainToolStrip.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.MainToolStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.Errors_ToolStripButton, Me.ToolStripSeparator1, Me.Warnings_ToolStripButton, Me.ToolStripSeparator2, Me.Messages_ToolStripButton, Me.ToolStripSeparator3, Me.Filter_ToolStripComboBox, Me.ToolStripLabel1, Me.SaveToolStripButton, Me.toolStripSeparator})
        Me.MainToolStrip.Location = New System.Drawing.Point(0, 0)
        Me.MainToolStrip.Name = "MainToolStrip"
        Me.MainToolStrip.RenderMode = System.Windows.Forms.ToolStripRenderMode.Professional
        Me.MainToolStrip.Size = New System.Drawing.Size(774, 25)
        Me.MainToolStrip.Stretch = True
        Me.MainToolStrip.TabIndex = 0
        Me.MainToolStrip.Text = "MainToolStrip"
        '
        'Errors_ToolStripButton
        '
        Me.Errors_ToolStripButton.Checked = True
        Me.Errors_ToolStripButton.CheckState = System.Windows.Forms.CheckState.Checked
        Me.Errors_ToolStripButton.Image = Global.IEC61850_IED_Configurator.My.Resources.IconsError16
        Me.Errors_ToolStripButton.ImageTransparentColor = System.Drawing.Color.White
        Me.Errors_ToolStripButton.Margin = New System.Windows.Forms.Padding(4, 1, 0, 2)
        Me.Errors_ToolStripButton.Name = "Errors_ToolStripButton"
        Me.Errors_ToolStripButton.Size = New System.Drawing.Size(55, 22)
        Me.Errors_ToolStripButton.Tag = ""
        Me.Errors_ToolStripButton.Text = "Errors"
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(6, 25)
        '
        'Warnings_ToolStripButton
        '
        Me.Warnings_ToolStripButton.Checked = True
        Me.Warnings_ToolStripButton.CheckState = System.Windows.Forms.CheckState.Checked
        Me.Warnings_ToolStripButton.Image = Global.IEC61850_IED_Configurator.My.Resources.IconWarning16
        Me.Warnings_ToolStripButton.ImageTransparentColor = System.Drawing.Color.White
        Me.Warnings_ToolStripButton.Name = "Warnings_ToolStripButton"
        Me.Warnings_ToolStripButton.Size = New System.Drawing.Size(72, 22)
        Me.Warnings_ToolStripButton.Text = "Warnings"
        '
        'ToolStripSeparator2
        '
        Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
        Me.ToolStripSeparator2.Size = New System.Drawing.Size(6, 25)
        '
        'Messages_ToolStripButton
        '
        Me.Messages_ToolStripButton.Checked = True
        Me.Messages_ToolStripButton.CheckState = System.Windows.Forms.CheckState.Checked
        Me.Messages_ToolStripButton.Image = Global.IEC61850_IED_Configurator.My.Resources.IconInfo16
        Me.Messages_ToolStripButton.ImageTransparentColor = System.Drawing.Color.White
        Me.Messages_ToolStripButton.Name = "Messages_ToolStripButton"
        Me.Messages_ToolStripButton.Size = New System.Drawing.Size(73, 22)
        Me.Messages_ToolStripButton.Text = "Messages"
        '
        'ToolStripSeparator3
        '
        Me.ToolStripSeparator3.Name = "ToolStripSeparator3"
        Me.ToolStripSeparator3.Size = New System.Drawing.Size(6, 25)
        '
        'Filter_ToolStripComboBox
        '
        Me.Filter_ToolStripComboBox.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right
        Me.Filter_ToolStripComboBox.AutoSize = False
        Me.Filter_ToolStripComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.Filter_ToolStripComboBox.Margin = New System.Windows.Forms.Padding(1, 0, 25, 0)
        Me.Filter_ToolStripComboBox.Name = "Filter_ToolStripComboBox"
        Me.Filter_ToolStripComboBox.Size = New System.Drawing.Size(180, 23)
        Me.Filter_ToolStripComboBox.Sorted = True
        '
        'ToolStripLabel1
        '
        Me.ToolStripLabel1.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right
        Me.ToolStripLabel1.Name = "ToolStripLabel1"
        Me.ToolStripLabel1.Size = New System.Drawing.Size(91, 22)
        Me.ToolStripLabel1.Text = "Filter by category"
        '
        'SaveToolStripButton
        '
        Me.SaveToolStripButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.SaveToolStripButton.Image = CType(resources.GetObject("SaveToolStripButton.Image"), System.Drawing.Image)
        Me.SaveToolStripButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.SaveToolStripButton.Margin = New System.Windows.Forms.Padding(2, 1, 0, 2)
        Me.SaveToolStripButton.Name = "SaveToolStripButton"
        Me.SaveToolStripButton.Size = New System.Drawing.Size(23, 22)
        Me.SaveToolStripButton.Text = "&Save"
        Me.SaveToolStripButton.ToolTipText = "Save log"
        '
        'toolStripSeparator
        '
        Me.toolStripSeparator.Name = "toolStripSeparator"
        Me.toolStripSeparator.Size = New System.Drawing.Size(6, 25)
        '
        'lvEntries
        '
        Me.lvEntries.AllowColumnReorder = True
        Me.lvEntries.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.colIcon, Me.colNum, Me.colDescription, Me.colCat})
        Me.lvEntries.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lvEntries.FullRowSelect = True
        Me.lvEntries.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.Nonclickable
        Me.lvEntries.HideSelection = False
        Me.lvEntries.Location = New System.Drawing.Point(0, 25)
        Me.lvEntries.MultiSelect = False
        Me.lvEntries.Name = "lvEntries"
        Me.lvEntries.ShowGroups = False
        Me.lvEntries.ShowItemToolTips = True
        Me.lvEntries.Size = New System.Drawing.Size(774, 236)
        Me.lvEntries.SmallImageList = Me.LogImages
        Me.lvEntries.TabIndex = 1
        Me.lvEntries.UseCompatibleStateImageBehavior = False
        Me.lvEntries.View = System.Windows.Forms.View.Details
        '
        'colIcon
        '
        Me.colIcon.Text = ""
        Me.colIcon.Width = 25
        '
        'colNum
        '
        Me.colNum.Text = ""
        Me.colNum.Width = 25
        '
        'colDescription
        '
        Me.colDescription.Text = "Description"
        Me.colDescription.Width = 550
        '
        'colCat
        '
        Me.colCat.Text = "Category"
        Me.colCat.Width = 170
        '
        'LogImages
        '
        ' the list's pictures, in the order of its keys below
        Me.LogImages.Images.AddRange(New System.Drawing.Image() {My.Resources.IconsError16, My.Resources.IconWarning16, My.Resources.IconInfo16})
        Me.LogImages.TransparentColor = System.Drawing.Color.Transparent
        Me.LogImages.Images.SetKeyName(0, "ERROR")
        Me.LogImages.Images.SetKeyName(1, "WARNING")
        Me.LogImages.Images.SetKeyName(2, "INFORMATION")
        '
        'frmValidationLog
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(774, 261)
        Me.ControlBox = False
        Me.Controls.Add(Me.lvEntries)
        Me.Controls.Add(Me.MainToolStrip)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.SizableToolWindow
        Me.MyHelpProvider.SetHelpKeyword(Me, "fullvalidation.html")
        Me.MyHelpProvider.SetHelpNavigator(Me, System.Windows.Forms.HelpNavigator.Topic)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmValidationLog"
        Me.MyHelpProvider.SetShowHelp(Me, True)
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Log"
        Me.WindowState = System.Windows.Forms.FormWindowState.Maximized
        Me.MainToolStrip.ResumeLayout(False)
        Me.MainToolStrip.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents MainToolStrip As System.Windows.Forms.ToolStrip
    Friend WithEvents Errors_ToolStripButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents Warnings_ToolStripButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents Messages_ToolStripButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripSeparator2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents lvEntries As System.Windows.Forms.ListView
    Friend WithEvents colNum As System.Windows.Forms.ColumnHeader
    Friend WithEvents colDescription As System.Windows.Forms.ColumnHeader
    Friend WithEvents colCat As System.Windows.Forms.ColumnHeader
    Friend WithEvents LogImages As System.Windows.Forms.ImageList
    Friend WithEvents colIcon As System.Windows.Forms.ColumnHeader
    Friend WithEvents ToolStripSeparator3 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripLabel1 As System.Windows.Forms.ToolStripLabel
    Friend WithEvents Filter_ToolStripComboBox As System.Windows.Forms.ToolStripComboBox
    Friend WithEvents SaveToolStripButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents toolStripSeparator As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents MyHelpProvider As System.Windows.Forms.HelpProvider
End Class
