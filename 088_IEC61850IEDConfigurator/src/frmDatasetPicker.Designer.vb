<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmDatasetPicker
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmDatasetPicker))
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel
        Me.Cancel_Button = New System.Windows.Forms.Button
        Me.AddButton = New System.Windows.Forms.Button
        Me.Label1 = New System.Windows.Forms.Label
        Me.imgNodes = New System.Windows.Forms.ImageList(Me.components)
        Me.TableLayoutPanel2 = New System.Windows.Forms.TableLayoutPanel
        Me.Label2 = New System.Windows.Forms.Label
        Me.lstSummary = New System.Windows.Forms.ListBox
        Me.ctxSummary = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.RemoveSelectionToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.tvModel = New System.Windows.Forms.TreeView
        Me.imgState = New System.Windows.Forms.ImageList(Me.components)
        Me.TableLayoutPanel1.SuspendLayout()
        Me.TableLayoutPanel2.SuspendLayout()
        Me.ctxSummary.SuspendLayout()
        Me.SuspendLayout()
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TableLayoutPanel1.ColumnCount = 2
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 56.16438!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 43.83562!))
        Me.TableLayoutPanel1.Controls.Add(Me.Cancel_Button, 0, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.AddButton, 0, 0)
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(318, 372)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 1
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(146, 28)
        Me.TableLayoutPanel1.TabIndex = 0
        '
        'Cancel_Button
        '
        Me.Cancel_Button.Anchor = System.Windows.Forms.AnchorStyles.Right
        Me.Cancel_Button.AutoSize = True
        Me.Cancel_Button.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Cancel_Button.FlatAppearance.MouseDownBackColor = System.Drawing.SystemColors.ButtonShadow
        Me.Cancel_Button.FlatAppearance.MouseOverBackColor = System.Drawing.SystemColors.ButtonHighlight
        Me.Cancel_Button.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Cancel_Button.Location = New System.Drawing.Point(87, 3)
        Me.Cancel_Button.Name = "Cancel_Button"
        Me.Cancel_Button.Size = New System.Drawing.Size(56, 22)
        Me.Cancel_Button.TabIndex = 4
        Me.Cancel_Button.Text = "Cancel"
        Me.Cancel_Button.UseVisualStyleBackColor = True
        '
        'AddButton
        '
        Me.AddButton.Anchor = System.Windows.Forms.AnchorStyles.Right
        Me.AddButton.AutoSize = True
        Me.AddButton.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.AddButton.Enabled = False
        Me.AddButton.FlatAppearance.MouseDownBackColor = System.Drawing.SystemColors.ButtonShadow
        Me.AddButton.FlatAppearance.MouseOverBackColor = System.Drawing.SystemColors.ButtonHighlight
        Me.AddButton.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.AddButton.Location = New System.Drawing.Point(22, 3)
        Me.AddButton.Name = "AddButton"
        Me.AddButton.Size = New System.Drawing.Size(56, 22)
        Me.AddButton.TabIndex = 2
        Me.AddButton.Text = "Add"
        Me.AddButton.UseVisualStyleBackColor = True
        '
        'Label1
        '
        Me.Label1.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.Label1.AutoSize = True
        Me.Label1.BackColor = System.Drawing.Color.Transparent
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(18, 5)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(180, 15)
        Me.Label1.TabIndex = 3
        Me.Label1.Text = "Please select items to add:"
        '
        'imgNodes
        '
        ' the list's pictures, in the order of its keys below
        Me.imgNodes.Images.AddRange(New System.Drawing.Image() {My.Resources.SCLFile, My.Resources.SCLFile, My.Resources.SCLFile, My.Resources.SCLFile, My.Resources.SCLFile})
        Me.imgNodes.TransparentColor = System.Drawing.Color.Transparent
        Me.imgNodes.Images.SetKeyName(0, frmDatasetPicker.IMG_IED)
        Me.imgNodes.Images.SetKeyName(1, frmDatasetPicker.IMG_LD)
        Me.imgNodes.Images.SetKeyName(2, frmDatasetPicker.IMG_LN)
        Me.imgNodes.Images.SetKeyName(3, frmDatasetPicker.IMG_FC)
        Me.imgNodes.Images.SetKeyName(4, frmDatasetPicker.IMG_FCDA)
        '
        'TableLayoutPanel2
        '
        Me.TableLayoutPanel2.BackColor = System.Drawing.Color.Transparent
        Me.TableLayoutPanel2.ColumnCount = 3
        Me.TableLayoutPanel2.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 15.0!))
        Me.TableLayoutPanel2.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel2.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 15.0!))
        Me.TableLayoutPanel2.Controls.Add(Me.Label1, 1, 0)
        Me.TableLayoutPanel2.Controls.Add(Me.TableLayoutPanel1, 1, 4)
        Me.TableLayoutPanel2.Controls.Add(Me.Label2, 1, 2)
        Me.TableLayoutPanel2.Controls.Add(Me.lstSummary, 1, 3)
        Me.TableLayoutPanel2.Controls.Add(Me.tvModel, 1, 1)
        Me.TableLayoutPanel2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel2.Location = New System.Drawing.Point(0, 0)
        Me.TableLayoutPanel2.Name = "TableLayoutPanel2"
        Me.TableLayoutPanel2.RowCount = 5
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 60.0!))
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 40.0!))
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 34.0!))
        Me.TableLayoutPanel2.Size = New System.Drawing.Size(482, 403)
        Me.TableLayoutPanel2.TabIndex = 5
        '
        'Label2
        '
        Me.Label2.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.Label2.AutoSize = True
        Me.Label2.BackColor = System.Drawing.Color.Transparent
        Me.Label2.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.Location = New System.Drawing.Point(18, 222)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(206, 15)
        Me.Label2.TabIndex = 6
        Me.Label2.Text = "Summary of items to be added:"
        '
        'lstSummary
        '
        Me.lstSummary.ContextMenuStrip = Me.ctxSummary
        Me.lstSummary.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lstSummary.FormattingEnabled = True
        Me.lstSummary.Location = New System.Drawing.Point(18, 240)
        Me.lstSummary.Name = "lstSummary"
        Me.lstSummary.Size = New System.Drawing.Size(446, 121)
        Me.lstSummary.TabIndex = 7
        '
        'ctxSummary
        '
        Me.ctxSummary.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.RemoveSelectionToolStripMenuItem})
        Me.ctxSummary.Name = "ctxSummary"
        Me.ctxSummary.Size = New System.Drawing.Size(170, 26)
        '
        'RemoveSelectionToolStripMenuItem
        '
        Me.RemoveSelectionToolStripMenuItem.Image = Global.IEC61850_IED_Configurator.My.Resources.Dataset_Delete
        Me.RemoveSelectionToolStripMenuItem.Name = "RemoveSelectionToolStripMenuItem"
        Me.RemoveSelectionToolStripMenuItem.Size = New System.Drawing.Size(169, 22)
        Me.RemoveSelectionToolStripMenuItem.Text = "Remove selection"
        '
        'tvModel
        '
        Me.tvModel.CheckBoxes = True
        Me.tvModel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tvModel.HideSelection = False
        Me.tvModel.ImageIndex = 0
        Me.tvModel.ImageList = Me.imgNodes
        Me.tvModel.Location = New System.Drawing.Point(18, 23)
        Me.tvModel.Name = "tvModel"
        Me.tvModel.SelectedImageIndex = 0
        Me.tvModel.ShowNodeToolTips = True
        Me.tvModel.Size = New System.Drawing.Size(446, 191)
        Me.tvModel.StateImageList = Me.imgState
        Me.tvModel.TabIndex = 8
        '
        'imgState
        '
        ' the list's pictures, in the order of its keys below
        Me.imgState.Images.AddRange(New System.Drawing.Image() {New System.Drawing.Bitmap(16, 16), My.Resources.Validate})
        Me.imgState.TransparentColor = System.Drawing.Color.Transparent
        Me.imgState.Images.SetKeyName(0, "Clear")
        Me.imgState.Images.SetKeyName(1, "Ok")
        '
        'frmDatasetPicker
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.ClientSize = New System.Drawing.Size(482, 403)
        Me.Controls.Add(Me.TableLayoutPanel2)
        Me.DoubleBuffered = True
        Me.HelpButton = True
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.MinimumSize = New System.Drawing.Size(249, 266)
        Me.Name = "frmDatasetPicker"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Show
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "frmDatasetPicker"
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.TableLayoutPanel1.PerformLayout()
        Me.TableLayoutPanel2.ResumeLayout(False)
        Me.TableLayoutPanel2.PerformLayout()
        Me.ctxSummary.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents TableLayoutPanel2 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents imgNodes As System.Windows.Forms.ImageList
    Friend WithEvents AddButton As System.Windows.Forms.Button
    Friend WithEvents Cancel_Button As System.Windows.Forms.Button
    Friend WithEvents imgState As System.Windows.Forms.ImageList
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents lstSummary As System.Windows.Forms.ListBox
    Friend WithEvents tvModel As System.Windows.Forms.TreeView
    Friend WithEvents ctxSummary As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents RemoveSelectionToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
End Class
