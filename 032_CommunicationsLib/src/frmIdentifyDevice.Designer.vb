<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmIdentifyDevice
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmIdentifyDevice))
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
        Me.Wizard_ToolStrip = New System.Windows.Forms.ToolStrip()
        Me.Select_ToolStripButton = New System.Windows.Forms.ToolStripButton()
        Me.Cancel_ToolStripButton = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.lvIEDTypes = New System.Windows.Forms.ListView()
        Me.colIED = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.imgIEDs = New System.Windows.Forms.ImageList(Me.components)
        Me.webBrowser = New System.Windows.Forms.WebBrowser()
        Me.ShowTimer = New System.Windows.Forms.Timer(Me.components)
        Me.TableLayoutPanel1.SuspendLayout()
        Me.Wizard_ToolStrip.SuspendLayout()
        Me.SuspendLayout()
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.BackColor = System.Drawing.Color.Transparent
        Me.TableLayoutPanel1.ColumnCount = 3
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 20.0!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 66.06557!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 14.09836!))
        Me.TableLayoutPanel1.Controls.Add(Me.Wizard_ToolStrip, 0, 6)
        Me.TableLayoutPanel1.Controls.Add(Me.Label1, 0, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.lvIEDTypes, 0, 3)
        Me.TableLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(0, 0)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 7
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 25.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 31.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 8.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 55.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 29.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 45.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 30.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(527, 381)
        Me.TableLayoutPanel1.TabIndex = 12
        '
        'Wizard_ToolStrip
        '
        Me.Wizard_ToolStrip.AllowMerge = False
        Me.Wizard_ToolStrip.AutoSize = False
        Me.TableLayoutPanel1.SetColumnSpan(Me.Wizard_ToolStrip, 3)
        Me.Wizard_ToolStrip.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Wizard_ToolStrip.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.Wizard_ToolStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.Select_ToolStripButton, Me.Cancel_ToolStripButton, Me.ToolStripSeparator2})
        Me.Wizard_ToolStrip.Location = New System.Drawing.Point(0, 350)
        Me.Wizard_ToolStrip.Name = "Wizard_ToolStrip"
        Me.Wizard_ToolStrip.Size = New System.Drawing.Size(527, 31)
        Me.Wizard_ToolStrip.Stretch = True
        Me.Wizard_ToolStrip.TabIndex = 2
        Me.Wizard_ToolStrip.TabStop = True
        '
        'Select_ToolStripButton
        '
        Me.Select_ToolStripButton.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right
        Me.Select_ToolStripButton.AutoSize = False
        Me.Select_ToolStripButton.BackColor = System.Drawing.Color.Transparent
        Me.Select_ToolStripButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.Select_ToolStripButton.Enabled = False
        Me.Select_ToolStripButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.Select_ToolStripButton.Name = "Select_ToolStripButton"
        Me.Select_ToolStripButton.Size = New System.Drawing.Size(82, 28)
        Me.Select_ToolStripButton.Text = "Next"
        '
        'Cancel_ToolStripButton
        '
        Me.Cancel_ToolStripButton.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right
        Me.Cancel_ToolStripButton.AutoSize = False
        Me.Cancel_ToolStripButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.Cancel_ToolStripButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.Cancel_ToolStripButton.Margin = New System.Windows.Forms.Padding(0, 1, 3, 2)
        Me.Cancel_ToolStripButton.Name = "Cancel_ToolStripButton"
        Me.Cancel_ToolStripButton.Size = New System.Drawing.Size(82, 28)
        Me.Cancel_ToolStripButton.Text = "Cancel"
        Me.Cancel_ToolStripButton.ToolTipText = "Cancel new device configuration creation"
        '
        'ToolStripSeparator2
        '
        Me.ToolStripSeparator2.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right
        Me.ToolStripSeparator2.AutoSize = False
        Me.ToolStripSeparator2.Margin = New System.Windows.Forms.Padding(0, 0, 10, 0)
        Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
        Me.ToolStripSeparator2.Size = New System.Drawing.Size(6, 31)
        '
        'Label1
        '
        Me.Label1.BackColor = System.Drawing.SystemColors.Window
        Me.TableLayoutPanel1.SetColumnSpan(Me.Label1, 3)
        Me.Label1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(0, 0)
        Me.Label1.Margin = New System.Windows.Forms.Padding(0)
        Me.Label1.Name = "Label1"
        Me.TableLayoutPanel1.SetRowSpan(Me.Label1, 2)
        Me.Label1.Size = New System.Drawing.Size(527, 56)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Select IED Type to manage:"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lvIEDTypes
        '
        Me.lvIEDTypes.Alignment = System.Windows.Forms.ListViewAlignment.Left
        Me.lvIEDTypes.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.colIED})
        Me.TableLayoutPanel1.SetColumnSpan(Me.lvIEDTypes, 3)
        Me.lvIEDTypes.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lvIEDTypes.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.None
        Me.lvIEDTypes.LargeImageList = Me.imgIEDs
        Me.lvIEDTypes.Location = New System.Drawing.Point(3, 67)
        Me.lvIEDTypes.MultiSelect = False
        Me.lvIEDTypes.Name = "lvIEDTypes"
        Me.TableLayoutPanel1.SetRowSpan(Me.lvIEDTypes, 3)
        Me.lvIEDTypes.Size = New System.Drawing.Size(521, 280)
        Me.lvIEDTypes.TabIndex = 1
        Me.lvIEDTypes.UseCompatibleStateImageBehavior = False
        Me.lvIEDTypes.View = System.Windows.Forms.View.Tile
        '
        'colIED
        '
        Me.colIED.Text = "IED Type"
        '
        'imgIEDs
        '
        Me.imgIEDs.ImageStream = CType(resources.GetObject("imgIEDs.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.imgIEDs.TransparentColor = System.Drawing.Color.Transparent
        Me.imgIEDs.Images.SetKeyName(0, "Arrow")
        '
        'webBrowser
        '
        Me.webBrowser.AllowWebBrowserDrop = False
        Me.webBrowser.IsWebBrowserContextMenuEnabled = False
        Me.webBrowser.Location = New System.Drawing.Point(5, 22)
        Me.webBrowser.Margin = New System.Windows.Forms.Padding(5)
        Me.webBrowser.MinimumSize = New System.Drawing.Size(20, 20)
        Me.webBrowser.Name = "webBrowser"
        Me.webBrowser.ScriptErrorsSuppressed = True
        Me.webBrowser.Size = New System.Drawing.Size(594, 171)
        Me.webBrowser.TabIndex = 0
        Me.webBrowser.TabStop = False
        Me.webBrowser.WebBrowserShortcutsEnabled = False
        '
        'ShowTimer
        '
        Me.ShowTimer.Interval = 30
        '
        'frmIdentifyDevice
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(527, 381)
        Me.ControlBox = False
        Me.Controls.Add(Me.TableLayoutPanel1)
        Me.Controls.Add(Me.webBrowser)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.KeyPreview = True
        Me.Name = "frmIdentifyDevice"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Select IED type"
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.Wizard_ToolStrip.ResumeLayout(False)
        Me.Wizard_ToolStrip.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents Wizard_ToolStrip As System.Windows.Forms.ToolStrip
    Friend WithEvents Select_ToolStripButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents Cancel_ToolStripButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents webBrowser As System.Windows.Forms.WebBrowser
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents lvIEDTypes As System.Windows.Forms.ListView
    Friend WithEvents imgIEDs As System.Windows.Forms.ImageList
    Friend WithEvents colIED As System.Windows.Forms.ColumnHeader
    Friend WithEvents ShowTimer As System.Windows.Forms.Timer
End Class
