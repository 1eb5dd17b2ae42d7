<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Popup_CalcDeadband
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.rdoPct = New System.Windows.Forms.RadioButton()
        Me.rdoAbs = New System.Windows.Forms.RadioButton()
        Me.AcceptButton = New System.Windows.Forms.Button()
        Me.numPct = New System.Windows.Forms.NumericUpDown()
        Me.lblPct = New System.Windows.Forms.Label()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.lblEP = New System.Windows.Forms.Label()
        Me.numAbs = New IEC61850_IED_Configurator.NumericUpDownEx()
        Me.lblMax = New System.Windows.Forms.Label()
        Me.lblMin = New System.Windows.Forms.Label()
        Me.lblChangeCaption = New System.Windows.Forms.Label()
        Me.lblMaxCaption = New System.Windows.Forms.Label()
        Me.lblMinCaption = New System.Windows.Forms.Label()
        Me.agpDetails = New BlueActivity.Controls.AlphaGradientPanel()
        Me.ColorWithAlpha1 = New BlueActivity.Controls.ColorWithAlpha()
        Me.ColorWithAlpha2 = New BlueActivity.Controls.ColorWithAlpha()
        Me.lblStatus = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.TheEP = New System.Windows.Forms.ErrorProvider(Me.components)
        Me.CancelButton = New System.Windows.Forms.Button()
        CType(Me.numPct, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBox1.SuspendLayout()
        CType(Me.numAbs, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.agpDetails.SuspendLayout()
        CType(Me.TheEP, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'rdoPct
        '
        Me.rdoPct.AutoSize = True
        Me.rdoPct.BackColor = System.Drawing.Color.Transparent
        Me.rdoPct.Checked = True
        Me.rdoPct.Location = New System.Drawing.Point(14, 29)
        Me.rdoPct.Name = "rdoPct"
        Me.rdoPct.Size = New System.Drawing.Size(233, 17)
        Me.rdoPct.TabIndex = 0
        Me.rdoPct.TabStop = True
        Me.rdoPct.Text = "Specify deadband as a percentage change:"
        Me.rdoPct.UseVisualStyleBackColor = True
        '
        'rdoAbs
        '
        Me.rdoAbs.AutoSize = True
        Me.rdoAbs.BackColor = System.Drawing.Color.Transparent
        Me.rdoAbs.Location = New System.Drawing.Point(14, 98)
        Me.rdoAbs.Name = "rdoAbs"
        Me.rdoAbs.Size = New System.Drawing.Size(368, 17)
        Me.rdoAbs.TabIndex = 2
        Me.rdoAbs.Text = "Specify deadband as an absolute change based on measurement range:"
        Me.rdoAbs.UseVisualStyleBackColor = True
        '
        'AcceptButton
        '
        Me.AcceptButton.AutoSize = True
        Me.AcceptButton.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.AcceptButton.FlatAppearance.MouseDownBackColor = System.Drawing.SystemColors.ButtonShadow
        Me.AcceptButton.FlatAppearance.MouseOverBackColor = System.Drawing.SystemColors.ButtonHighlight
        Me.AcceptButton.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.AcceptButton.Location = New System.Drawing.Point(338, 222)
        Me.AcceptButton.Name = "AcceptButton"
        Me.AcceptButton.Size = New System.Drawing.Size(56, 25)
        Me.AcceptButton.TabIndex = 2
        Me.AcceptButton.Text = "Accept"
        Me.AcceptButton.UseVisualStyleBackColor = True
        '
        'numPct
        '
        Me.numPct.DecimalPlaces = 3
        Me.numPct.Location = New System.Drawing.Point(145, 52)
        Me.numPct.Name = "numPct"
        Me.numPct.Size = New System.Drawing.Size(72, 20)
        Me.numPct.TabIndex = 1
        Me.numPct.Value = New Decimal(New Integer() {100, 0, 0, 0})
        '
        'lblPct
        '
        Me.lblPct.AutoSize = True
        Me.lblPct.Location = New System.Drawing.Point(223, 54)
        Me.lblPct.Name = "lblPct"
        Me.lblPct.Size = New System.Drawing.Size(44, 13)
        Me.lblPct.TabIndex = 4
        Me.lblPct.Text = "Percent"
        '
        'GroupBox1
        '
        Me.GroupBox1.BackColor = System.Drawing.Color.Transparent
        Me.GroupBox1.Controls.Add(Me.lblEP)
        Me.GroupBox1.Controls.Add(Me.numAbs)
        Me.GroupBox1.Controls.Add(Me.lblMax)
        Me.GroupBox1.Controls.Add(Me.lblMin)
        Me.GroupBox1.Controls.Add(Me.lblChangeCaption)
        Me.GroupBox1.Controls.Add(Me.lblMaxCaption)
        Me.GroupBox1.Controls.Add(Me.lblMinCaption)
        Me.GroupBox1.Controls.Add(Me.rdoAbs)
        Me.GroupBox1.Controls.Add(Me.lblPct)
        Me.GroupBox1.Controls.Add(Me.rdoPct)
        Me.GroupBox1.Controls.Add(Me.numPct)
        Me.GroupBox1.Location = New System.Drawing.Point(3, 26)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(389, 190)
        Me.GroupBox1.TabIndex = 1
        Me.GroupBox1.TabStop = False
        '
        'lblEP
        '
        Me.lblEP.AutoSize = True
        Me.lblEP.Location = New System.Drawing.Point(332, 131)
        Me.lblEP.Name = "lblEP"
        Me.lblEP.Size = New System.Drawing.Size(11, 13)
        Me.lblEP.TabIndex = 11
        Me.lblEP.Text = "*"
        Me.lblEP.Visible = False
        '
        'numAbs
        '
        Me.numAbs.DecimalPlaces = 3
        Me.numAbs.Enabled = False
        Me.numAbs.Location = New System.Drawing.Point(176, 161)
        Me.numAbs.Maximum = New Decimal(New Integer() {100000000, 0, 0, 0})
        Me.numAbs.Name = "numAbs"
        Me.numAbs.Size = New System.Drawing.Size(91, 20)
        Me.numAbs.TabIndex = 3
        Me.numAbs.ThousandsSeparator = True
        Me.numAbs.Units = ""
        '
        'lblMax
        '
        Me.lblMax.AutoSize = True
        Me.lblMax.Enabled = False
        Me.lblMax.Location = New System.Drawing.Point(182, 140)
        Me.lblMax.Name = "lblMax"
        Me.lblMax.Size = New System.Drawing.Size(13, 13)
        Me.lblMax.TabIndex = 9
        Me.lblMax.Text = "--"
        '
        'lblMin
        '
        Me.lblMin.AutoSize = True
        Me.lblMin.Enabled = False
        Me.lblMin.Location = New System.Drawing.Point(182, 118)
        Me.lblMin.Name = "lblMin"
        Me.lblMin.Size = New System.Drawing.Size(13, 13)
        Me.lblMin.TabIndex = 8
        Me.lblMin.Text = "--"
        '
        'lblChangeCaption
        '
        Me.lblChangeCaption.AutoSize = True
        Me.lblChangeCaption.Enabled = False
        Me.lblChangeCaption.Location = New System.Drawing.Point(80, 163)
        Me.lblChangeCaption.Name = "lblChangeCaption"
        Me.lblChangeCaption.Size = New System.Drawing.Size(90, 13)
        Me.lblChangeCaption.TabIndex = 7
        Me.lblChangeCaption.Text = "Absolute change:"
        '
        'lblMaxCaption
        '
        Me.lblMaxCaption.AutoSize = True
        Me.lblMaxCaption.Enabled = False
        Me.lblMaxCaption.Location = New System.Drawing.Point(80, 140)
        Me.lblMaxCaption.Name = "lblMaxCaption"
        Me.lblMaxCaption.Size = New System.Drawing.Size(88, 13)
        Me.lblMaxCaption.TabIndex = 6
        Me.lblMaxCaption.Text = "Range maximum:"
        '
        'lblMinCaption
        '
        Me.lblMinCaption.AutoSize = True
        Me.lblMinCaption.Enabled = False
        Me.lblMinCaption.Location = New System.Drawing.Point(80, 118)
        Me.lblMinCaption.Name = "lblMinCaption"
        Me.lblMinCaption.Size = New System.Drawing.Size(85, 13)
        Me.lblMinCaption.TabIndex = 1
        Me.lblMinCaption.Text = "Range minimum:"
        '
        'agpDetails
        '
        Me.agpDetails.BackColor = System.Drawing.Color.Transparent
        Me.agpDetails.Border = True
        Me.agpDetails.BorderColor = System.Drawing.Color.Black
        Me.agpDetails.Colors.Add(Me.ColorWithAlpha1)
        Me.agpDetails.Colors.Add(Me.ColorWithAlpha2)
        Me.agpDetails.ContentPadding = New System.Windows.Forms.Padding(1, 2, 0, 3)
        Me.agpDetails.Controls.Add(Me.lblStatus)
        Me.agpDetails.CornerRadius = 7
        Me.agpDetails.Corners = CType(6, BlueActivity.Controls.Corner)
        Me.agpDetails.Gradient = True
        Me.agpDetails.GradientMode = System.Drawing.Drawing2D.LinearGradientMode.Vertical
        Me.agpDetails.GradientOffset = 1!
        Me.agpDetails.GradientSize = New System.Drawing.Size(0, 0)
        Me.agpDetails.GradientWrapMode = System.Drawing.Drawing2D.WrapMode.Tile
        Me.agpDetails.Grayscale = False
        Me.agpDetails.Image = My.Resources.Resources.IconInfo16
        Me.agpDetails.ImageAlpha = 100
        Me.agpDetails.ImagePadding = New System.Windows.Forms.Padding(4, 4, 2, 2)
        Me.agpDetails.ImagePosition = CType(1, BlueActivity.Controls.ImagePosition)
        Me.agpDetails.ImageSize = New System.Drawing.Size(16, 16)
        Me.agpDetails.Location = New System.Drawing.Point(18, 219)
        Me.agpDetails.Margin = New System.Windows.Forms.Padding(0)
        Me.agpDetails.Name = "agpDetails"
        Me.agpDetails.Rounded = True
        Me.agpDetails.Size = New System.Drawing.Size(253, 28)
        Me.agpDetails.TabIndex = 50
        '
        'ColorWithAlpha1
        '
        Me.ColorWithAlpha1.Alpha = 255
        Me.ColorWithAlpha1.Color = System.Drawing.SystemColors.Info
        Me.ColorWithAlpha1.Parent = Me.agpDetails
        '
        'ColorWithAlpha2
        '
        Me.ColorWithAlpha2.Alpha = 255
        Me.ColorWithAlpha2.Color = System.Drawing.SystemColors.Window
        Me.ColorWithAlpha2.Parent = Me.agpDetails
        '
        'lblStatus
        '
        Me.lblStatus.AutoEllipsis = True
        Me.lblStatus.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.lblStatus.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.lblStatus.Location = New System.Drawing.Point(28, 7)
        Me.lblStatus.Name = "lblStatus"
        Me.lblStatus.Size = New System.Drawing.Size(205, 13)
        Me.lblStatus.TabIndex = 0
        Me.lblStatus.Text = "Actual deadband value: 100000"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.BackColor = System.Drawing.Color.Transparent
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(3, 10)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(186, 13)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Calculate new deadband value:"
        '
        'TheEP
        '
        Me.TheEP.BlinkStyle = System.Windows.Forms.ErrorBlinkStyle.AlwaysBlink
        Me.TheEP.ContainerControl = Me
        '
        'CancelButton
        '
        Me.CancelButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CancelButton.AutoSize = True
        Me.CancelButton.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.CancelButton.FlatAppearance.MouseDownBackColor = System.Drawing.SystemColors.ButtonShadow
        Me.CancelButton.FlatAppearance.MouseOverBackColor = System.Drawing.SystemColors.ButtonHighlight
        Me.CancelButton.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.CancelButton.Location = New System.Drawing.Point(280, 222)
        Me.CancelButton.Name = "CancelButton"
        Me.CancelButton.Size = New System.Drawing.Size(52, 25)
        Me.CancelButton.TabIndex = 3
        Me.CancelButton.Text = "Cancel"
        Me.CancelButton.UseVisualStyleBackColor = True
        '
        'Popup_CalcDeadband
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.CancelButton)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.agpDetails)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.AcceptButton)
        Me.Name = "Popup_CalcDeadband"
        Me.Size = New System.Drawing.Size(397, 253)
        CType(Me.numPct, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        CType(Me.numAbs, System.ComponentModel.ISupportInitialize).EndInit()
        Me.agpDetails.ResumeLayout(False)
        CType(Me.TheEP, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents rdoPct As System.Windows.Forms.RadioButton
    Friend WithEvents rdoAbs As System.Windows.Forms.RadioButton
    Friend WithEvents AcceptButton As System.Windows.Forms.Button
    Friend WithEvents numPct As System.Windows.Forms.NumericUpDown
    Friend WithEvents lblPct As System.Windows.Forms.Label
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents agpDetails As BlueActivity.Controls.AlphaGradientPanel
    Friend WithEvents lblStatus As System.Windows.Forms.Label
    Friend WithEvents ColorWithAlpha1 As BlueActivity.Controls.ColorWithAlpha
    Friend WithEvents ColorWithAlpha2 As BlueActivity.Controls.ColorWithAlpha
    Friend WithEvents lblMaxCaption As System.Windows.Forms.Label
    Friend WithEvents lblMinCaption As System.Windows.Forms.Label
    Friend WithEvents lblMin As System.Windows.Forms.Label
    Friend WithEvents lblChangeCaption As System.Windows.Forms.Label
    Friend WithEvents lblMax As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents numAbs As NumericUpDownEx
    Friend WithEvents lblEP As System.Windows.Forms.Label
    Friend WithEvents TheEP As ErrorProvider
    Friend WithEvents CancelButton As System.Windows.Forms.Button

End Class
