<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ctlAnalogChannelParameters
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
        Me.lblElementName = New System.Windows.Forms.Label()
        Me.tbIndex1 = New IEC61850_IED_Configurator.ComboBoxIndex(24)
        Me.tbMU1 = New System.Windows.Forms.ComboBox()
        Me.tbMU2 = New System.Windows.Forms.ComboBox()
        Me.tbIndex2 = New IEC61850_IED_Configurator.ComboBoxIndex(24)
        Me.tbOperator = New System.Windows.Forms.ComboBox()
        Me.SuspendLayout()
        '
        'lblElementName
        '
        Me.lblElementName.AutoSize = True
        Me.lblElementName.Location = New System.Drawing.Point(3, 6)
        Me.lblElementName.Name = "lblElementName"
        Me.lblElementName.Size = New System.Drawing.Size(39, 13)
        Me.lblElementName.TabIndex = 0
        Me.lblElementName.Text = "Label1"
        '
        'tbIndex1
        '
        Me.tbIndex1.Enabled = False
        Me.tbIndex1.Location = New System.Drawing.Point(198, 3)
        Me.tbIndex1.Name = "tbIndex1"
        Me.tbIndex1.Size = New System.Drawing.Size(40, 20)
        Me.tbIndex1.TabIndex = 2
        '
        'tbMU1
        '
        Me.tbMU1.Enabled = False
        Me.tbMU1.Location = New System.Drawing.Point(122, 3)
        Me.tbMU1.Name = "tbMU1"
        Me.tbMU1.Size = New System.Drawing.Size(71, 20)
        Me.tbMU1.TabIndex = 1
        '
        'tbMU2
        '
        Me.tbMU2.Enabled = False
        Me.tbMU2.Location = New System.Drawing.Point(303, 3)
        Me.tbMU2.Name = "tbMU2"
        Me.tbMU2.Size = New System.Drawing.Size(71, 20)
        Me.tbMU2.TabIndex = 4
        '
        'tbIndex2
        '
        Me.tbIndex2.Enabled = False
        Me.tbIndex2.Location = New System.Drawing.Point(380, 3)
        Me.tbIndex2.Name = "tbIndex2"
        Me.tbIndex2.Size = New System.Drawing.Size(40, 20)
        Me.tbIndex2.TabIndex = 5
        '
        'tbOperator
        '
        Me.tbOperator.Enabled = False
        Me.tbOperator.Location = New System.Drawing.Point(244, 3)
        Me.tbOperator.Name = "tbOperator"
        Me.tbOperator.Size = New System.Drawing.Size(53, 20)
        Me.tbOperator.TabIndex = 6
        '
        'ctlAnalogChannelParameters
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.AutoSize = True
        Me.Controls.Add(Me.tbOperator)
        Me.Controls.Add(Me.tbIndex2)
        Me.Controls.Add(Me.tbMU2)
        Me.Controls.Add(Me.tbIndex1)
        Me.Controls.Add(Me.tbMU1)
        Me.Controls.Add(Me.lblElementName)
        Me.Name = "ctlAnalogChannelParameters"
        Me.Size = New System.Drawing.Size(427, 26)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents lblElementName As System.Windows.Forms.Label
    Friend WithEvents tbMU1 As System.Windows.Forms.ComboBox
    Friend WithEvents tbIndex1 As ComboBoxIndex
    Friend WithEvents tbMU2 As System.Windows.Forms.ComboBox
    Friend WithEvents tbIndex2 As ComboBoxIndex
    Friend WithEvents tbOperator As ComboBox
End Class
