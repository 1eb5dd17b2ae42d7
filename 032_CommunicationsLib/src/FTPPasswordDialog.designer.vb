<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FTPPasswordDialog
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

    Friend WithEvents txtPassword As System.Windows.Forms.TextBox

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FTPPasswordDialog))
        Me.txtPassword = New System.Windows.Forms.TextBox()
        Me.tlp = New System.Windows.Forms.TableLayoutPanel()
        Me.Wizard_ToolStrip = New System.Windows.Forms.ToolStrip()
        Me.Select_ToolStripButton = New System.Windows.Forms.ToolStripButton()
        Me.Cancel_ToolStripButton = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.agpError = New BlueActivity.Controls.AlphaGradientPanel()
        Me.ColorWithAlpha1 = New BlueActivity.Controls.ColorWithAlpha()
        Me.ColorWithAlpha2 = New BlueActivity.Controls.ColorWithAlpha()
        Me.lblErrorText = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.ShowTimer = New System.Windows.Forms.Timer(Me.components)
        Me.tlp.SuspendLayout()
        Me.Wizard_ToolStrip.SuspendLayout()
        Me.agpError.SuspendLayout()
        Me.SuspendLayout()
        '
        'txtPassword
        '
        resources.ApplyResources(Me.txtPassword, "txtPassword")
        Me.txtPassword.Name = "txtPassword"
        '
        'tlp
        '
        Me.tlp.BackColor = System.Drawing.Color.Transparent
        resources.ApplyResources(Me.tlp, "tlp")
        Me.tlp.Controls.Add(Me.Wizard_ToolStrip, 0, 6)
        Me.tlp.Controls.Add(Me.Label1, 0, 0)
        Me.tlp.Controls.Add(Me.agpError, 1, 5)
        Me.tlp.Controls.Add(Me.txtPassword, 1, 4)
        Me.tlp.Controls.Add(Me.Label3, 0, 4)
        Me.tlp.Name = "tlp"
        '
        'Wizard_ToolStrip
        '
        Me.Wizard_ToolStrip.AllowMerge = False
        resources.ApplyResources(Me.Wizard_ToolStrip, "Wizard_ToolStrip")
        Me.tlp.SetColumnSpan(Me.Wizard_ToolStrip, 2)
        Me.Wizard_ToolStrip.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.Wizard_ToolStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.Select_ToolStripButton, Me.Cancel_ToolStripButton, Me.ToolStripSeparator2})
        Me.Wizard_ToolStrip.Name = "Wizard_ToolStrip"
        Me.Wizard_ToolStrip.Stretch = True
        Me.Wizard_ToolStrip.TabStop = True
        '
        'Select_ToolStripButton
        '
        Me.Select_ToolStripButton.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right
        resources.ApplyResources(Me.Select_ToolStripButton, "Select_ToolStripButton")
        Me.Select_ToolStripButton.BackColor = System.Drawing.Color.Transparent
        Me.Select_ToolStripButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.Select_ToolStripButton.Name = "Select_ToolStripButton"
        '
        'Cancel_ToolStripButton
        '
        Me.Cancel_ToolStripButton.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right
        resources.ApplyResources(Me.Cancel_ToolStripButton, "Cancel_ToolStripButton")
        Me.Cancel_ToolStripButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.Cancel_ToolStripButton.Margin = New System.Windows.Forms.Padding(0, 1, 3, 2)
        Me.Cancel_ToolStripButton.Name = "Cancel_ToolStripButton"
        '
        'ToolStripSeparator2
        '
        Me.ToolStripSeparator2.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right
        resources.ApplyResources(Me.ToolStripSeparator2, "ToolStripSeparator2")
        Me.ToolStripSeparator2.Margin = New System.Windows.Forms.Padding(0, 0, 10, 0)
        Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
        '
        'Label1
        '
        Me.Label1.BackColor = System.Drawing.SystemColors.Window
        Me.tlp.SetColumnSpan(Me.Label1, 2)
        resources.ApplyResources(Me.Label1, "Label1")
        Me.Label1.Name = "Label1"
        Me.tlp.SetRowSpan(Me.Label1, 2)
        '
        'agpError
        '
        resources.ApplyResources(Me.agpError, "agpError")
        Me.agpError.BackColor = System.Drawing.Color.Transparent
        Me.agpError.Border = True
        Me.agpError.BorderColor = System.Drawing.Color.Black
        Me.agpError.Colors.Add(Me.ColorWithAlpha1)
        Me.agpError.Colors.Add(Me.ColorWithAlpha2)
        Me.agpError.ContentPadding = New System.Windows.Forms.Padding(10)
        Me.agpError.Controls.Add(Me.lblErrorText)
        Me.agpError.CornerRadius = 20
        Me.agpError.Corners = BlueActivity.Controls.Corner.Left
        Me.agpError.Gradient = True
        Me.agpError.GradientMode = System.Drawing.Drawing2D.LinearGradientMode.Vertical
        Me.agpError.GradientOffset = 1.0!
        Me.agpError.GradientSize = New System.Drawing.Size(0, 0)
        Me.agpError.GradientWrapMode = System.Drawing.Drawing2D.WrapMode.Tile
        Me.agpError.Grayscale = False
        Me.agpError.Image = My.Resources.Resources.Warning
        Me.agpError.ImageAlpha = 75
        Me.agpError.ImagePadding = New System.Windows.Forms.Padding(-8)
        Me.agpError.ImagePosition = BlueActivity.Controls.ImagePosition.Middle
        Me.agpError.ImageSize = New System.Drawing.Size(48, 48)
        Me.agpError.Name = "agpError"
        Me.agpError.Rounded = True
        '
        'ColorWithAlpha1
        '
        Me.ColorWithAlpha1.Alpha = 255
        Me.ColorWithAlpha1.Color = System.Drawing.Color.Red
        Me.ColorWithAlpha1.Parent = Me.agpError
        '
        'ColorWithAlpha2
        '
        Me.ColorWithAlpha2.Alpha = 255
        Me.ColorWithAlpha2.Color = System.Drawing.Color.White
        Me.ColorWithAlpha2.Parent = Me.agpError
        '
        'lblErrorText
        '
        resources.ApplyResources(Me.lblErrorText, "lblErrorText")
        Me.lblErrorText.Name = "lblErrorText"
        '
        'Label3
        '
        resources.ApplyResources(Me.Label3, "Label3")
        Me.Label3.Name = "Label3"
        '
        'ShowTimer
        '
        Me.ShowTimer.Interval = 30
        '
        'FTPPasswordDialog
        '
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.tlp)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FTPPasswordDialog"
        Me.ShowInTaskbar = False
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
        Me.WindowState = System.Windows.Forms.FormWindowState.Minimized
        Me.tlp.ResumeLayout(False)
        Me.tlp.PerformLayout()
        Me.Wizard_ToolStrip.ResumeLayout(False)
        Me.Wizard_ToolStrip.PerformLayout()
        Me.agpError.ResumeLayout(False)
        Me.agpError.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents tlp As TableLayoutPanel
    Friend WithEvents Wizard_ToolStrip As ToolStrip
    Friend WithEvents Select_ToolStripButton As ToolStripButton
    Friend WithEvents Cancel_ToolStripButton As ToolStripButton
    Friend WithEvents ToolStripSeparator2 As ToolStripSeparator
    Friend WithEvents Label1 As Label
    Friend WithEvents agpError As BlueActivity.Controls.AlphaGradientPanel
    Friend WithEvents ColorWithAlpha1 As BlueActivity.Controls.ColorWithAlpha
    Friend WithEvents ColorWithAlpha2 As BlueActivity.Controls.ColorWithAlpha
    Friend WithEvents lblErrorText As Label
    Friend WithEvents ShowTimer As Timer
    Friend WithEvents Label3 As Label
End Class
