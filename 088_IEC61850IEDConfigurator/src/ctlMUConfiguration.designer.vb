<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ctlMUConfiguration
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
        Me.lblSource = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.lblMAC = New System.Windows.Forms.Label()
        Me.lblApplicationID = New System.Windows.Forms.Label()
        Me.lblConfRevision = New System.Windows.Forms.Label()
        Me.lblSampleValueId = New System.Windows.Forms.Label()
        Me.tbConfRev = New NumericUpDownBase()
        Me.tbApplicationId = New NumericUpDownBase()
        Me.tbMAC = New MyControlLib.MACAddressControl()
        Me.tbSampleValue = New System.Windows.Forms.TextBox()
        CType(Me.tbConfRev, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.tbApplicationId, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'lblSource
        '
        Me.lblSource.AutoSize = True
        Me.lblSource.Location = New System.Drawing.Point(3, 5)
        Me.lblSource.Name = "lblSource"
        Me.lblSource.Size = New System.Drawing.Size(137, 13)
        Me.lblSource.TabIndex = 0
        Me.lblSource.Text = "Source network parameters"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(3, 87)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(111, 13)
        Me.Label1.TabIndex = 1
        Me.Label1.Text = "SV source parameters"
        '
        'lblMAC
        '
        Me.lblMAC.AutoSize = True
        Me.lblMAC.Location = New System.Drawing.Point(3, 29)
        Me.lblMAC.Name = "lblMAC"
        Me.lblMAC.Size = New System.Drawing.Size(116, 13)
        Me.lblMAC.TabIndex = 2
        Me.lblMAC.Text = "Multicast MAC Address"
        '
        'lblApplicationID
        '
        Me.lblApplicationID.AutoSize = True
        Me.lblApplicationID.Location = New System.Drawing.Point(3, 54)
        Me.lblApplicationID.Name = "lblApplicationID"
        Me.lblApplicationID.Size = New System.Drawing.Size(99, 13)
        Me.lblApplicationID.TabIndex = 3
        Me.lblApplicationID.Text = "Application ID (hex)"
        '
        'lblConfRevision
        '
        Me.lblConfRevision.AutoSize = True
        Me.lblConfRevision.Location = New System.Drawing.Point(3, 138)
        Me.lblConfRevision.Name = "lblConfRevision"
        Me.lblConfRevision.Size = New System.Drawing.Size(113, 13)
        Me.lblConfRevision.TabIndex = 5
        Me.lblConfRevision.Text = "Configuration Revision"
        '
        'lblSampleValueId
        '
        Me.lblSampleValueId.AutoSize = True
        Me.lblSampleValueId.Location = New System.Drawing.Point(3, 110)
        Me.lblSampleValueId.Name = "lblSampleValueId"
        Me.lblSampleValueId.Size = New System.Drawing.Size(115, 13)
        Me.lblSampleValueId.TabIndex = 4
        Me.lblSampleValueId.Text = "Sample Value Identifier"
        '
        'tbConfRev
        '
        Me.tbConfRev.Enabled = False
        Me.tbConfRev.Location = New System.Drawing.Point(154, 136)
        Me.tbConfRev.Maximum = New Decimal(New Integer() {-1, 0, 0, 0})
        Me.tbConfRev.Name = "tbConfRev"
        Me.tbConfRev.Size = New System.Drawing.Size(207, 20)
        Me.tbConfRev.TabIndex = 6
        Me.tbConfRev.Value = New Decimal(New Integer() {1, 0, 0, 0})
        '
        'tbApplicationId
        '
        Me.tbApplicationId.Enabled = False
        Me.tbApplicationId.Hexadecimal = True
        Me.tbApplicationId.Location = New System.Drawing.Point(154, 52)
        Me.tbApplicationId.Maximum = New Decimal(New Integer() {32767, 0, 0, 0})
        Me.tbApplicationId.Minimum = New Decimal(New Integer() {16384, 0, 0, 0})
        Me.tbApplicationId.Name = "tbApplicationId"
        Me.tbApplicationId.Size = New System.Drawing.Size(207, 20)
        Me.tbApplicationId.TabIndex = 7
        '
        'tbMAC
        '
        Me.tbMAC.AutoSize = True
        Me.tbMAC.BackColor = System.Drawing.SystemColors.Window
        Me.tbMAC.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.tbMAC.Enabled = False
        Me.tbMAC.Location = New System.Drawing.Point(154, 26)
        Me.tbMAC.MinimumSize = New System.Drawing.Size(182, 20)
        Me.tbMAC.Name = "tbMAC"
        Me.tbMAC.ReadOnly = False
        Me.tbMAC.Size = New System.Drawing.Size(207, 20)
        Me.tbMAC.TabIndex = 8
        '
        'tbSampleValue
        '
        Me.tbSampleValue.Enabled = False
        Me.tbSampleValue.Location = New System.Drawing.Point(154, 107)
        Me.tbSampleValue.MaxLength = 128
        Me.tbSampleValue.Name = "tbSampleValue"
        Me.tbSampleValue.Size = New System.Drawing.Size(207, 20)
        Me.tbSampleValue.TabIndex = 9
        '
        'ctlMUConfiguration
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.tbSampleValue)
        Me.Controls.Add(Me.tbMAC)
        Me.Controls.Add(Me.tbApplicationId)
        Me.Controls.Add(Me.tbConfRev)
        Me.Controls.Add(Me.lblConfRevision)
        Me.Controls.Add(Me.lblSampleValueId)
        Me.Controls.Add(Me.lblApplicationID)
        Me.Controls.Add(Me.lblMAC)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.lblSource)
        Me.Name = "ctlMUConfiguration"
        Me.Size = New System.Drawing.Size(388, 162)
        CType(Me.tbConfRev, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.tbApplicationId, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents lblSource As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents lblMAC As System.Windows.Forms.Label
    Friend WithEvents lblApplicationID As System.Windows.Forms.Label
    Friend WithEvents lblConfRevision As System.Windows.Forms.Label
    Friend WithEvents lblSampleValueId As System.Windows.Forms.Label
    Friend WithEvents tbApplicationId As NumericUpDownBase
    Friend WithEvents tbMAC As MyControlLib.MACAddressControl
    Friend WithEvents tbSampleValue As System.Windows.Forms.TextBox
    Friend WithEvents tbConfRev As NumericUpDownBase
End Class
