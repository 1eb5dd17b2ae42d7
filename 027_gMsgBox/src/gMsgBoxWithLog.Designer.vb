<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class gMsgBoxWithLog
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(gMsgBoxWithLog))
        Me.pnlForm = New System.Windows.Forms.Panel()
        Me.tlpMain = New System.Windows.Forms.TableLayoutPanel()
        Me.pcbIcon = New System.Windows.Forms.PictureBox()
        Me.messageText = New System.Windows.Forms.Label()
        Me.LogRichTextBox = New System.Windows.Forms.RichTextBox()
        Me.pnlBas = New System.Windows.Forms.Panel()
        Me.pnlButtons = New System.Windows.Forms.Panel()
        Me.chbDoNotShow = New System.Windows.Forms.CheckBox()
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
        Me.pnlForm.Size = New System.Drawing.Size(321, 116)
        Me.pnlForm.TabIndex = 5
        '
        'tlpMain
        '
        Me.tlpMain.BackColor = System.Drawing.Color.Transparent
        Me.tlpMain.ColumnCount = 2
        Me.tlpMain.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 50.0!))
        Me.tlpMain.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tlpMain.Controls.Add(Me.pcbIcon, 0, 0)
        Me.tlpMain.Controls.Add(Me.messageText, 1, 0)
        Me.tlpMain.Controls.Add(Me.LogRichTextBox, 1, 1)
        Me.tlpMain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tlpMain.Location = New System.Drawing.Point(0, 0)
        Me.tlpMain.Name = "tlpMain"
        Me.tlpMain.Padding = New System.Windows.Forms.Padding(0, 0, 7, 0)
        Me.tlpMain.RowCount = 2
        Me.tlpMain.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 50.0!))
        Me.tlpMain.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tlpMain.Size = New System.Drawing.Size(321, 69)
        Me.tlpMain.TabIndex = 7
        '
        'pcbIcon
        '
        Me.pcbIcon.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pcbIcon.Location = New System.Drawing.Point(3, 3)
        Me.pcbIcon.Name = "pcbIcon"
        Me.pcbIcon.Size = New System.Drawing.Size(44, 43)
        Me.pcbIcon.SizeMode = System.Windows.Forms.PictureBoxSizeMode.CenterImage
        Me.pcbIcon.TabIndex = 1
        Me.pcbIcon.TabStop = False
        '
        'messageText
        '
        Me.messageText.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.messageText.AutoEllipsis = True
        Me.messageText.AutoSize = True
        Me.messageText.Location = New System.Drawing.Point(53, 18)
        Me.messageText.Name = "messageText"
        Me.messageText.Size = New System.Drawing.Size(74, 13)
        Me.messageText.TabIndex = 2
        Me.messageText.Text = "Message Text"
        Me.messageText.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'LogRichTextBox
        '
        Me.LogRichTextBox.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LogRichTextBox.Location = New System.Drawing.Point(53, 53)
        Me.LogRichTextBox.MinimumSize = New System.Drawing.Size(4, 100)
        Me.LogRichTextBox.Name = "LogRichTextBox"
        Me.LogRichTextBox.ReadOnly = True
        Me.LogRichTextBox.Size = New System.Drawing.Size(258, 100)
        Me.LogRichTextBox.TabIndex = 3
        Me.LogRichTextBox.Text = ""
        '
        'pnlBas
        '
        Me.pnlBas.BackColor = System.Drawing.Color.Transparent
        Me.pnlBas.Controls.Add(Me.pnlButtons)
        Me.pnlBas.Controls.Add(Me.chbDoNotShow)
        Me.pnlBas.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.pnlBas.Location = New System.Drawing.Point(0, 69)
        Me.pnlBas.Name = "pnlBas"
        Me.pnlBas.Size = New System.Drawing.Size(321, 47)
        Me.pnlBas.TabIndex = 6
        '
        'pnlButtons
        '
        Me.pnlButtons.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.pnlButtons.Location = New System.Drawing.Point(0, 20)
        Me.pnlButtons.Name = "pnlButtons"
        Me.pnlButtons.Size = New System.Drawing.Size(321, 27)
        Me.pnlButtons.TabIndex = 6
        '
        'chbDoNotShow
        '
        Me.chbDoNotShow.BackColor = System.Drawing.Color.Transparent
        Me.chbDoNotShow.Dock = System.Windows.Forms.DockStyle.Top
        Me.chbDoNotShow.Location = New System.Drawing.Point(0, 0)
        Me.chbDoNotShow.Name = "chbDoNotShow"
        Me.chbDoNotShow.Padding = New System.Windows.Forms.Padding(5, 0, 5, 0)
        Me.chbDoNotShow.Size = New System.Drawing.Size(321, 18)
        Me.chbDoNotShow.TabIndex = 4
        Me.chbDoNotShow.Text = "Do not show again..."
        Me.chbDoNotShow.TextAlign = System.Drawing.ContentAlignment.BottomLeft
        Me.chbDoNotShow.UseVisualStyleBackColor = False
        '
        'ShowTimer
        '
        Me.ShowTimer.Interval = 30
        '
        'gMsgBoxWithLog
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(321, 116)
        Me.Controls.Add(Me.pnlForm)
        Me.DoubleBuffered = True
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "gMsgBoxWithLog"
        Me.ShowInTaskbar = False
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "gMsgBox Title here..."
        Me.TopMost = True
        Me.pnlForm.ResumeLayout(False)
        Me.tlpMain.ResumeLayout(False)
        Me.tlpMain.PerformLayout()
        CType(Me.pcbIcon, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlBas.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

    Private WithEvents pnlForm As Windows.Forms.Panel
    Private WithEvents pcbIcon As Windows.Forms.PictureBox
    Private WithEvents pnlBas As Windows.Forms.Panel
    Friend WithEvents pnlButtons As Windows.Forms.Panel
    Private WithEvents chbDoNotShow As Windows.Forms.CheckBox
    Friend WithEvents tlpMain As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents messageText As System.Windows.Forms.Label
    Friend WithEvents ShowTimer As System.Windows.Forms.Timer
    Friend WithEvents LogRichTextBox As System.Windows.Forms.RichTextBox
End Class
