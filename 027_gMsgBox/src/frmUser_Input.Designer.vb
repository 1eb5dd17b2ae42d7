<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class frmUser_Input
  Inherits System.Windows.Forms.Form

  'Form overrides dispose to clean up the component list.
  <System.Diagnostics.DebuggerNonUserCode()>
  Protected Overrides Sub Dispose(disposing As Boolean)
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
  <System.Diagnostics.DebuggerStepThrough()>
  Private Sub InitializeComponent()
    Me.components = New System.ComponentModel.Container()
    Me.pnlForm = New System.Windows.Forms.Panel()
    Me.tlpMain = New System.Windows.Forms.TableLayoutPanel()
    Me.pcbIcon = New System.Windows.Forms.PictureBox()
    Me.Prompt_Label = New System.Windows.Forms.Label()
    Me.Input_TextBox = New gWatermarkTextBox.WatermarkTextbox()
    Me.pnlBas = New System.Windows.Forms.Panel()
    Me.pnlButtons = New System.Windows.Forms.Panel()
    Me.ShowTimer = New System.Windows.Forms.Timer(Me.components)
    Me.pnlForm.SuspendLayout()
    Me.tlpMain.SuspendLayout()
    CType(Me.pcbIcon, System.ComponentModel.ISupportInitialize).BeginInit()
    Me.pnlBas.SuspendLayout()
    Me.SuspendLayout()
    '
    'pnlForm
    '
    Me.pnlForm.BackColor = System.Drawing.Color.Transparent
    Me.pnlForm.Controls.Add(Me.tlpMain)
    Me.pnlForm.Controls.Add(Me.pnlBas)
    Me.pnlForm.Dock = System.Windows.Forms.DockStyle.Fill
    Me.pnlForm.Location = New System.Drawing.Point(0, 0)
    Me.pnlForm.Name = "pnlForm"
    Me.pnlForm.Size = New System.Drawing.Size(328, 119)
    Me.pnlForm.TabIndex = 6
    '
    'tlpMain
    '
    Me.tlpMain.BackColor = System.Drawing.Color.Transparent
    Me.tlpMain.ColumnCount = 2
    Me.tlpMain.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 50.0!))
    Me.tlpMain.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
    Me.tlpMain.Controls.Add(Me.pcbIcon, 0, 0)
    Me.tlpMain.Controls.Add(Me.Prompt_Label, 1, 0)
    Me.tlpMain.Controls.Add(Me.Input_TextBox, 1, 1)
    Me.tlpMain.Dock = System.Windows.Forms.DockStyle.Fill
    Me.tlpMain.Location = New System.Drawing.Point(0, 0)
    Me.tlpMain.Name = "tlpMain"
    Me.tlpMain.RowCount = 2
    Me.tlpMain.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
    Me.tlpMain.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 34.0!))
    Me.tlpMain.Size = New System.Drawing.Size(328, 72)
    Me.tlpMain.TabIndex = 7
    '
    'pcbIcon
    '
    Me.pcbIcon.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me.pcbIcon.Location = New System.Drawing.Point(3, 12)
    Me.pcbIcon.Name = "pcbIcon"
    Me.tlpMain.SetRowSpan(Me.pcbIcon, 2)
    Me.pcbIcon.Size = New System.Drawing.Size(44, 48)
    Me.pcbIcon.SizeMode = System.Windows.Forms.PictureBoxSizeMode.CenterImage
    Me.pcbIcon.TabIndex = 1
    Me.pcbIcon.TabStop = False
    '
    'Prompt_Label
    '
    Me.Prompt_Label.Anchor = System.Windows.Forms.AnchorStyles.Left
    Me.Prompt_Label.AutoEllipsis = True
    Me.Prompt_Label.AutoSize = True
    Me.Prompt_Label.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
    Me.Prompt_Label.Location = New System.Drawing.Point(53, 12)
    Me.Prompt_Label.Name = "Prompt_Label"
    Me.Prompt_Label.Size = New System.Drawing.Size(100, 13)
    Me.Prompt_Label.TabIndex = 2
    Me.Prompt_Label.Text = "Prompt Message"
    Me.Prompt_Label.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
    '
    'Input_TextBox
    '
    Me.Input_TextBox.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me.Input_TextBox.ClearWatermarkOnFocus = False
    Me.Input_TextBox.Location = New System.Drawing.Point(53, 41)
    Me.Input_TextBox.Name = "Input_TextBox"
    Me.Input_TextBox.Size = New System.Drawing.Size(272, 20)
    Me.Input_TextBox.TabIndex = 3
    Me.Input_TextBox.Watermark = "Default prompt value"
    Me.Input_TextBox.WatermarkColor = System.Drawing.SystemColors.GrayText
    Me.Input_TextBox.WatermarkStyle = System.Drawing.FontStyle.Italic
    '
    'pnlBas
    '
    Me.pnlBas.BackColor = System.Drawing.Color.Transparent
    Me.pnlBas.Controls.Add(Me.pnlButtons)
    Me.pnlBas.Dock = System.Windows.Forms.DockStyle.Bottom
    Me.pnlBas.Location = New System.Drawing.Point(0, 72)
    Me.pnlBas.Name = "pnlBas"
    Me.pnlBas.Size = New System.Drawing.Size(328, 47)
    Me.pnlBas.TabIndex = 6
    '
    'pnlButtons
    '
    Me.pnlButtons.Dock = System.Windows.Forms.DockStyle.Bottom
    Me.pnlButtons.Location = New System.Drawing.Point(0, 20)
    Me.pnlButtons.Name = "pnlButtons"
    Me.pnlButtons.Size = New System.Drawing.Size(328, 27)
    Me.pnlButtons.TabIndex = 6
    '
    'ShowTimer
    '
    Me.ShowTimer.Interval = 30
    '
    'frmUser_Input
    '
    Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
    Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
    Me.ClientSize = New System.Drawing.Size(328, 119)
    Me.Controls.Add(Me.pnlForm)
    Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
    Me.MaximizeBox = False
    Me.MinimizeBox = False
    Me.Name = "frmUser_Input"
    Me.ShowInTaskbar = False
    Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
    Me.Text = "User Input"
    Me.pnlForm.ResumeLayout(False)
    Me.tlpMain.ResumeLayout(False)
    Me.tlpMain.PerformLayout()
    CType(Me.pcbIcon, System.ComponentModel.ISupportInitialize).EndInit()
    Me.pnlBas.ResumeLayout(False)
    Me.ResumeLayout(False)

  End Sub
  Private WithEvents pnlForm As System.Windows.Forms.Panel
  Friend WithEvents tlpMain As System.Windows.Forms.TableLayoutPanel
  Private WithEvents pcbIcon As System.Windows.Forms.PictureBox
  Friend WithEvents Prompt_Label As System.Windows.Forms.Label
  Private WithEvents pnlBas As System.Windows.Forms.Panel
  Friend WithEvents pnlButtons As System.Windows.Forms.Panel
  Friend WithEvents Input_TextBox As gWatermarkTextBox.WatermarkTextbox
  Friend WithEvents ShowTimer As System.Windows.Forms.Timer
End Class
