<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Popup_SclMng_Transformations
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
        Me.tbTransformations = New System.Windows.Forms.TextBox
        Me.lbAvailableTr = New System.Windows.Forms.Label
        Me.FlowLayoutPanel1 = New System.Windows.Forms.FlowLayoutPanel
        Me.SelectionInterceptor = New System.Windows.Forms.TextBox
        Me.FlowLayoutPanel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'tbTransformations
        '
        Me.tbTransformations.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.tbTransformations.Location = New System.Drawing.Point(65, 0)
        Me.tbTransformations.Margin = New System.Windows.Forms.Padding(3, 0, 0, 0)
        Me.tbTransformations.Multiline = True
        Me.tbTransformations.Name = "tbTransformations"
        Me.tbTransformations.ReadOnly = True
        Me.tbTransformations.Size = New System.Drawing.Size(85, 56)
        Me.tbTransformations.TabIndex = 2
        '
        'lbAvailableTr
        '
        Me.lbAvailableTr.AutoSize = True
        Me.lbAvailableTr.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lbAvailableTr.Location = New System.Drawing.Point(0, 0)
        Me.lbAvailableTr.Margin = New System.Windows.Forms.Padding(0, 0, 3, 0)
        Me.lbAvailableTr.Name = "lbAvailableTr"
        Me.lbAvailableTr.Size = New System.Drawing.Size(59, 26)
        Me.lbAvailableTr.TabIndex = 1
        Me.lbAvailableTr.Text = "Available options:"
        '
        'FlowLayoutPanel1
        '
        Me.FlowLayoutPanel1.Controls.Add(Me.lbAvailableTr)
        Me.FlowLayoutPanel1.Controls.Add(Me.tbTransformations)
        Me.FlowLayoutPanel1.Controls.Add(Me.SelectionInterceptor)
        Me.FlowLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.FlowLayoutPanel1.FlowDirection = System.Windows.Forms.FlowDirection.TopDown
        Me.FlowLayoutPanel1.Location = New System.Drawing.Point(0, 0)
        Me.FlowLayoutPanel1.Name = "FlowLayoutPanel1"
        Me.FlowLayoutPanel1.Size = New System.Drawing.Size(62, 52)
        Me.FlowLayoutPanel1.TabIndex = 2
        '
        'SelectionInterceptor
        '
        Me.SelectionInterceptor.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.SelectionInterceptor.Location = New System.Drawing.Point(153, 0)
        Me.SelectionInterceptor.Margin = New System.Windows.Forms.Padding(3, 0, 0, 0)
        Me.SelectionInterceptor.Multiline = True
        Me.SelectionInterceptor.Name = "SelectionInterceptor"
        Me.SelectionInterceptor.ReadOnly = True
        Me.SelectionInterceptor.Size = New System.Drawing.Size(1, 1)
        Me.SelectionInterceptor.TabIndex = 1
        '
        'Popup_SclMng_Transformations
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.AutoSize = True
        Me.Controls.Add(Me.FlowLayoutPanel1)
        Me.Name = "Popup_SclMng_Transformations"
        Me.Size = New System.Drawing.Size(62, 52)
        Me.FlowLayoutPanel1.ResumeLayout(False)
        Me.FlowLayoutPanel1.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents tbTransformations As System.Windows.Forms.TextBox
    Friend WithEvents lbAvailableTr As System.Windows.Forms.Label
    Friend WithEvents FlowLayoutPanel1 As System.Windows.Forms.FlowLayoutPanel
    Friend WithEvents SelectionInterceptor As System.Windows.Forms.TextBox

End Class
