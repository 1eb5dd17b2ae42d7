<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class VLANControl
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
        Me.ipcIpAddress = New MyControlLib.IPAddressControl()
        Me.ipcSubnetMask = New MyControlLib.IPAddressControl()
        Me.ipcGateway = New MyControlLib.IPAddressControl()
        Me.npdVLANId = New System.Windows.Forms.NumericUpDown()
        Me.tableLayoutPanelContainer = New System.Windows.Forms.TableLayoutPanel()
        CType(Me.npdVLANId, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tableLayoutPanelContainer.SuspendLayout()
        Me.SuspendLayout()
        '
        'ipcIpAddress
        '
        Me.ipcIpAddress.AutoSize = True
        Me.ipcIpAddress.BackColor = System.Drawing.SystemColors.Window
        Me.ipcIpAddress.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.ipcIpAddress.Location = New System.Drawing.Point(3, 29)
        Me.ipcIpAddress.MinimumSize = New System.Drawing.Size(136, 20)
        Me.ipcIpAddress.Name = "ipcIpAddress"
        Me.ipcIpAddress.ReadOnly = False
        Me.ipcIpAddress.Size = New System.Drawing.Size(136, 20)
        Me.ipcIpAddress.TabIndex = 0
        '
        'ipcSubnetMask
        '
        Me.ipcSubnetMask.AutoSize = True
        Me.ipcSubnetMask.BackColor = System.Drawing.SystemColors.Window
        Me.ipcSubnetMask.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.ipcSubnetMask.Location = New System.Drawing.Point(3, 55)
        Me.ipcSubnetMask.MinimumSize = New System.Drawing.Size(136, 20)
        Me.ipcSubnetMask.Name = "ipcSubnetMask"
        Me.ipcSubnetMask.ReadOnly = False
        Me.ipcSubnetMask.Size = New System.Drawing.Size(136, 20)
        Me.ipcSubnetMask.TabIndex = 1
        '
        'ipcGateway
        '
        Me.ipcGateway.AutoSize = True
        Me.ipcGateway.BackColor = System.Drawing.SystemColors.Window
        Me.ipcGateway.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.ipcGateway.Location = New System.Drawing.Point(3, 81)
        Me.ipcGateway.MinimumSize = New System.Drawing.Size(136, 20)
        Me.ipcGateway.Name = "ipcGateway"
        Me.ipcGateway.ReadOnly = False
        Me.ipcGateway.Size = New System.Drawing.Size(136, 20)
        Me.ipcGateway.TabIndex = 2
        '
        'npdVLANId
        '
        Me.npdVLANId.AutoSize = True
        Me.npdVLANId.Location = New System.Drawing.Point(3, 3)
        Me.npdVLANId.Maximum = New Decimal(New Integer() {4094, 0, 0, 0})
        Me.npdVLANId.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.npdVLANId.Name = "npdVLANId"
        Me.npdVLANId.Size = New System.Drawing.Size(47, 20)
        Me.npdVLANId.TabIndex = 3
        Me.npdVLANId.Value = New Decimal(New Integer() {1, 0, 0, 0})
        Me.npdVLANId.Hexadecimal = True
        '
        'tableLayoutPanelContainer
        '
        Me.tableLayoutPanelContainer.AutoSize = True
        Me.tableLayoutPanelContainer.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.tableLayoutPanelContainer.ColumnCount = 1
        Me.tableLayoutPanelContainer.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.tableLayoutPanelContainer.Controls.Add(Me.ipcGateway, 0, 3)
        Me.tableLayoutPanelContainer.Controls.Add(Me.ipcIpAddress, 0, 1)
        Me.tableLayoutPanelContainer.Controls.Add(Me.ipcSubnetMask, 0, 2)
        Me.tableLayoutPanelContainer.Controls.Add(Me.npdVLANId, 0, 0)
        Me.tableLayoutPanelContainer.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tableLayoutPanelContainer.Location = New System.Drawing.Point(0, 0)
        Me.tableLayoutPanelContainer.Name = "tableLayoutPanelContainer"
        Me.tableLayoutPanelContainer.RowCount = 4
        Me.tableLayoutPanelContainer.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tableLayoutPanelContainer.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tableLayoutPanelContainer.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tableLayoutPanelContainer.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tableLayoutPanelContainer.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.tableLayoutPanelContainer.Size = New System.Drawing.Size(142, 104)
        Me.tableLayoutPanelContainer.TabIndex = 4
        '
        'VLANControl
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.AutoSize = True
        Me.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.Controls.Add(Me.tableLayoutPanelContainer)
        Me.Name = "VLANControl"
        Me.Size = New System.Drawing.Size(142, 104)
        CType(Me.npdVLANId, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tableLayoutPanelContainer.ResumeLayout(False)
        Me.tableLayoutPanelContainer.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents ipcIpAddress As MyControlLib.IPAddressControl
    Friend WithEvents ipcSubnetMask As MyControlLib.IPAddressControl
    Friend WithEvents ipcGateway As MyControlLib.IPAddressControl
    Friend WithEvents npdVLANId As System.Windows.Forms.NumericUpDown
    Friend WithEvents tableLayoutPanelContainer As TableLayoutPanel
End Class
