<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Popup_ExtRef_Qual
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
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
        Me.Label1 = New System.Windows.Forms.Label()
        Me.AcceptButton = New System.Windows.Forms.Button()
        Me.chkOverflow = New System.Windows.Forms.CheckBox()
        Me.chkOutOfRange = New System.Windows.Forms.CheckBox()
        Me.chkBadRef = New System.Windows.Forms.CheckBox()
        Me.chkOscillatory = New System.Windows.Forms.CheckBox()
        Me.chkFailure = New System.Windows.Forms.CheckBox()
        Me.chkOldData = New System.Windows.Forms.CheckBox()
        Me.chkInconsistent = New System.Windows.Forms.CheckBox()
        Me.chkInaccurate = New System.Windows.Forms.CheckBox()
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.BackColor = System.Drawing.Color.Transparent
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(16, 13)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(185, 15)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Specify Quality Detail mask:"
        '
        'AcceptButton
        '
        Me.AcceptButton.AutoSize = True
        Me.AcceptButton.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.AcceptButton.FlatAppearance.MouseDownBackColor = System.Drawing.SystemColors.ButtonShadow
        Me.AcceptButton.FlatAppearance.MouseOverBackColor = System.Drawing.SystemColors.ButtonHighlight
        Me.AcceptButton.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.AcceptButton.Location = New System.Drawing.Point(299, 141)
        Me.AcceptButton.Name = "AcceptButton"
        Me.AcceptButton.Size = New System.Drawing.Size(56, 25)
        Me.AcceptButton.TabIndex = 1
        Me.AcceptButton.Text = "Accept"
        Me.AcceptButton.UseVisualStyleBackColor = True
        '
        'chkOverflow
        '
        Me.chkOverflow.AutoSize = True
        Me.chkOverflow.BackColor = System.Drawing.Color.Transparent
        Me.chkOverflow.Location = New System.Drawing.Point(73, 41)
        Me.chkOverflow.Name = "chkOverflow"
        Me.chkOverflow.Size = New System.Drawing.Size(68, 17)
        Me.chkOverflow.TabIndex = 9
        Me.chkOverflow.Text = "Overflow"
        Me.chkOverflow.UseVisualStyleBackColor = False
        '
        'chkOutOfRange
        '
        Me.chkOutOfRange.AutoSize = True
        Me.chkOutOfRange.BackColor = System.Drawing.Color.Transparent
        Me.chkOutOfRange.Location = New System.Drawing.Point(73, 64)
        Me.chkOutOfRange.Name = "chkOutOfRange"
        Me.chkOutOfRange.Size = New System.Drawing.Size(84, 17)
        Me.chkOutOfRange.TabIndex = 11
        Me.chkOutOfRange.Text = "OutofRange"
        Me.chkOutOfRange.UseVisualStyleBackColor = False
        '
        'chkBadRef
        '
        Me.chkBadRef.AutoSize = True
        Me.chkBadRef.BackColor = System.Drawing.Color.Transparent
        Me.chkBadRef.Location = New System.Drawing.Point(73, 87)
        Me.chkBadRef.Name = "chkBadRef"
        Me.chkBadRef.Size = New System.Drawing.Size(95, 17)
        Me.chkBadRef.TabIndex = 12
        Me.chkBadRef.Text = "BadReference"
        Me.chkBadRef.UseVisualStyleBackColor = False
        '
        'chkOscillatory
        '
        Me.chkOscillatory.AutoSize = True
        Me.chkOscillatory.BackColor = System.Drawing.Color.Transparent
        Me.chkOscillatory.Location = New System.Drawing.Point(73, 110)
        Me.chkOscillatory.Name = "chkOscillatory"
        Me.chkOscillatory.Size = New System.Drawing.Size(74, 17)
        Me.chkOscillatory.TabIndex = 13
        Me.chkOscillatory.Text = "Oscillatory"
        Me.chkOscillatory.UseVisualStyleBackColor = False
        '
        'chkFailure
        '
        Me.chkFailure.AutoSize = True
        Me.chkFailure.BackColor = System.Drawing.Color.Transparent
        Me.chkFailure.Location = New System.Drawing.Point(229, 41)
        Me.chkFailure.Name = "chkFailure"
        Me.chkFailure.Size = New System.Drawing.Size(57, 17)
        Me.chkFailure.TabIndex = 14
        Me.chkFailure.Text = "Failure"
        Me.chkFailure.UseVisualStyleBackColor = False
        '
        'chkOldData
        '
        Me.chkOldData.AutoSize = True
        Me.chkOldData.BackColor = System.Drawing.Color.Transparent
        Me.chkOldData.Location = New System.Drawing.Point(229, 64)
        Me.chkOldData.Name = "chkOldData"
        Me.chkOldData.Size = New System.Drawing.Size(65, 17)
        Me.chkOldData.TabIndex = 15
        Me.chkOldData.Text = "OldData"
        Me.chkOldData.UseVisualStyleBackColor = False
        '
        'chkInconsistent
        '
        Me.chkInconsistent.AutoSize = True
        Me.chkInconsistent.BackColor = System.Drawing.Color.Transparent
        Me.chkInconsistent.Location = New System.Drawing.Point(229, 87)
        Me.chkInconsistent.Name = "chkInconsistent"
        Me.chkInconsistent.Size = New System.Drawing.Size(83, 17)
        Me.chkInconsistent.TabIndex = 16
        Me.chkInconsistent.Text = "Inconsistent"
        Me.chkInconsistent.UseVisualStyleBackColor = False
        '
        'chkInaccurate
        '
        Me.chkInaccurate.AutoSize = True
        Me.chkInaccurate.BackColor = System.Drawing.Color.Transparent
        Me.chkInaccurate.Location = New System.Drawing.Point(229, 110)
        Me.chkInaccurate.Name = "chkInaccurate"
        Me.chkInaccurate.Size = New System.Drawing.Size(77, 17)
        Me.chkInaccurate.TabIndex = 17
        Me.chkInaccurate.Text = "Inaccurate"
        Me.chkInaccurate.UseVisualStyleBackColor = False
        '
        'Popup_ExtRef_Qual
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.AutoScroll = True
        Me.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Controls.Add(Me.chkInaccurate)
        Me.Controls.Add(Me.chkInconsistent)
        Me.Controls.Add(Me.chkOldData)
        Me.Controls.Add(Me.chkFailure)
        Me.Controls.Add(Me.chkOscillatory)
        Me.Controls.Add(Me.chkBadRef)
        Me.Controls.Add(Me.chkOutOfRange)
        Me.Controls.Add(Me.chkOverflow)
        Me.Controls.Add(Me.AcceptButton)
        Me.Controls.Add(Me.Label1)
        Me.Name = "Popup_ExtRef_Qual"
        Me.Padding = New System.Windows.Forms.Padding(3)
        Me.Size = New System.Drawing.Size(361, 172)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents AcceptButton As System.Windows.Forms.Button
    Public WithEvents chkOverflow As System.Windows.Forms.CheckBox
    Public WithEvents chkOutOfRange As System.Windows.Forms.CheckBox
    Public WithEvents chkBadRef As System.Windows.Forms.CheckBox
    Public WithEvents chkOscillatory As System.Windows.Forms.CheckBox
    Public WithEvents chkFailure As System.Windows.Forms.CheckBox
    Public WithEvents chkOldData As System.Windows.Forms.CheckBox
    Public WithEvents chkInconsistent As System.Windows.Forms.CheckBox
    Public WithEvents chkInaccurate As System.Windows.Forms.CheckBox

End Class
