<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmInterfaceOverrideMsg
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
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
        Me.MainPanel = New System.Windows.Forms.TableLayoutPanel()
        Me.MainLabel = New System.Windows.Forms.Label()
        Me.InformationPictureBox = New System.Windows.Forms.PictureBox()
        Me.CloseButton = New System.Windows.Forms.Button()
        Me.InterfaceOverriddenGCBs = New System.Windows.Forms.TextBox()
        Me.AdditionalLabel = New System.Windows.Forms.Label()
        Me.MainPanel.SuspendLayout()
        CType(Me.InformationPictureBox, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'MainPanel
        '
        Me.MainPanel.ColumnCount = 2
        Me.MainPanel.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 60.0!))
        Me.MainPanel.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.MainPanel.Controls.Add(Me.MainLabel, 1, 0)
        Me.MainPanel.Controls.Add(Me.InformationPictureBox, 0, 0)
        Me.MainPanel.Controls.Add(Me.CloseButton, 1, 4)
        Me.MainPanel.Controls.Add(Me.InterfaceOverriddenGCBs, 1, 1)
        Me.MainPanel.Controls.Add(Me.AdditionalLabel, 1, 3)
        Me.MainPanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.MainPanel.Location = New System.Drawing.Point(0, 0)
        Me.MainPanel.Name = "MainPanel"
        Me.MainPanel.RowCount = 5
        Me.MainPanel.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 60.0!))
        Me.MainPanel.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.MainPanel.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.MainPanel.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.MainPanel.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 40.0!))
        Me.MainPanel.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.MainPanel.Size = New System.Drawing.Size(568, 210)
        Me.MainPanel.TabIndex = 0
        '
        'MainLabel
        '
        Me.MainLabel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.MainLabel.Location = New System.Drawing.Point(66, 6)
        Me.MainLabel.Margin = New System.Windows.Forms.Padding(6)
        Me.MainLabel.Name = "MainLabel"
        Me.MainLabel.Size = New System.Drawing.Size(496, 48)
        Me.MainLabel.TabIndex = 3
        Me.MainLabel.Text = "GOOSE Control Block (GCB) can be published on one interface only. For consistency" & _
    " reasons, IED Configurator has automatically modified publishing configuration f" & _
    "or some GCBs:"
        Me.MainLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'InformationPictureBox
        '
        Me.InformationPictureBox.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.InformationPictureBox.Location = New System.Drawing.Point(10, 10)
        Me.InformationPictureBox.Margin = New System.Windows.Forms.Padding(10)
        Me.InformationPictureBox.Name = "InformationPictureBox"
        Me.InformationPictureBox.Size = New System.Drawing.Size(40, 40)
        Me.InformationPictureBox.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.InformationPictureBox.TabIndex = 4
        Me.InformationPictureBox.TabStop = False
        '
        'CloseButton
        '
        Me.CloseButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CloseButton.Location = New System.Drawing.Point(487, 181)
        Me.CloseButton.Margin = New System.Windows.Forms.Padding(6)
        Me.CloseButton.Name = "CloseButton"
        Me.CloseButton.Size = New System.Drawing.Size(75, 23)
        Me.CloseButton.TabIndex = 2
        Me.CloseButton.Text = "OK"
        Me.CloseButton.UseVisualStyleBackColor = True
        '
        'InterfaceOverriddenGCBs
        '
        Me.InterfaceOverriddenGCBs.AcceptsReturn = True
        Me.InterfaceOverriddenGCBs.Location = New System.Drawing.Point(66, 66)
        Me.InterfaceOverriddenGCBs.Margin = New System.Windows.Forms.Padding(6)
        Me.InterfaceOverriddenGCBs.Multiline = True
        Me.InterfaceOverriddenGCBs.Name = "InterfaceOverriddenGCBs"
        Me.InterfaceOverriddenGCBs.ReadOnly = True
        Me.InterfaceOverriddenGCBs.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.InterfaceOverriddenGCBs.Size = New System.Drawing.Size(477, 53)
        Me.InterfaceOverriddenGCBs.TabIndex = 5
        Me.InterfaceOverriddenGCBs.TabStop = False
        '
        'AdditionalLabel
        '
        Me.AdditionalLabel.AutoSize = True
        Me.AdditionalLabel.Location = New System.Drawing.Point(66, 137)
        Me.AdditionalLabel.Margin = New System.Windows.Forms.Padding(6, 12, 6, 6)
        Me.AdditionalLabel.Name = "AdditionalLabel"
        Me.AdditionalLabel.Size = New System.Drawing.Size(452, 26)
        Me.AdditionalLabel.TabIndex = 2
        Me.AdditionalLabel.Text = "Please note, changes are in the file structure only and do not affect actual beha" & _
    "vior previously configured in the file."
        '
        'frmInterfaceOverrideMsg
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.ClientSize = New System.Drawing.Size(568, 210)
        Me.Controls.Add(Me.MainPanel)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmInterfaceOverrideMsg"
        Me.ShowIcon = False
        Me.Text = "IED Configurator"
        Me.MainPanel.ResumeLayout(False)
        Me.MainPanel.PerformLayout()
        CType(Me.InformationPictureBox, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents MainPanel As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents CloseButton As System.Windows.Forms.Button
    Friend WithEvents MainLabel As System.Windows.Forms.Label
    Friend WithEvents InformationPictureBox As System.Windows.Forms.PictureBox
    Friend WithEvents InterfaceOverriddenGCBs As System.Windows.Forms.TextBox
    Friend WithEvents AdditionalLabel As System.Windows.Forms.Label
End Class
