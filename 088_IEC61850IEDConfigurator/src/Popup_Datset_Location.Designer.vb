<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Popup_Datset_Location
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
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Popup_Datset_Location))
        Me.AcceptButton = New System.Windows.Forms.Button()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.tvDataModel = New System.Windows.Forms.TreeView()
        Me.tvImageList = New System.Windows.Forms.ImageList(Me.components)
        Me.Cancel_Button = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'AcceptButton
        '
        Me.AcceptButton.AutoSize = True
        Me.AcceptButton.BackColor = System.Drawing.Color.Transparent
        Me.AcceptButton.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.AcceptButton.FlatAppearance.MouseDownBackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.AcceptButton.FlatAppearance.MouseOverBackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.AcceptButton.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.AcceptButton.Location = New System.Drawing.Point(270, 237)
        Me.AcceptButton.Name = "AcceptButton"
        Me.AcceptButton.Size = New System.Drawing.Size(56, 25)
        Me.AcceptButton.TabIndex = 1
        Me.AcceptButton.Text = "Set"
        Me.AcceptButton.UseVisualStyleBackColor = False
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.BackColor = System.Drawing.Color.Transparent
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(16, 13)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(181, 15)
        Me.Label1.TabIndex = 2
        Me.Label1.Text = "Specify location of Dataset:"
        '
        'tvDataModel
        '
        Me.tvDataModel.HideSelection = False
        Me.tvDataModel.ImageIndex = 0
        Me.tvDataModel.ImageList = Me.tvImageList
        Me.tvDataModel.Location = New System.Drawing.Point(19, 31)
        Me.tvDataModel.Name = "tvDataModel"
        Me.tvDataModel.SelectedImageIndex = 0
        Me.tvDataModel.Size = New System.Drawing.Size(348, 200)
        Me.tvDataModel.TabIndex = 0
        '
        'tvImageList
        '
        ' the list's pictures, in the order of its keys below
        Me.tvImageList.Images.AddRange(New System.Drawing.Image() {My.Resources.SCLFile, My.Resources.SCLFile, My.Resources.SCLFile})
        Me.tvImageList.TransparentColor = System.Drawing.Color.Transparent
        Me.tvImageList.Images.SetKeyName(0, "IED")
        Me.tvImageList.Images.SetKeyName(1, "LD")
        Me.tvImageList.Images.SetKeyName(2, "LN")
        '
        'Cancel_Button
        '
        Me.Cancel_Button.AutoSize = True
        Me.Cancel_Button.BackColor = System.Drawing.Color.Transparent
        Me.Cancel_Button.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Cancel_Button.FlatAppearance.MouseDownBackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Cancel_Button.FlatAppearance.MouseOverBackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.Cancel_Button.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Cancel_Button.Location = New System.Drawing.Point(328, 237)
        Me.Cancel_Button.Name = "Cancel_Button"
        Me.Cancel_Button.Size = New System.Drawing.Size(56, 25)
        Me.Cancel_Button.TabIndex = 3
        Me.Cancel_Button.Text = "Cancel"
        Me.Cancel_Button.UseVisualStyleBackColor = False
        '
        'Popup_Datset_Location
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Controls.Add(Me.Cancel_Button)
        Me.Controls.Add(Me.tvDataModel)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.AcceptButton)
        Me.Name = "Popup_Datset_Location"
        Me.Size = New System.Drawing.Size(387, 266)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents AcceptButton As System.Windows.Forms.Button
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents tvDataModel As System.Windows.Forms.TreeView
    Friend WithEvents tvImageList As System.Windows.Forms.ImageList
    Friend WithEvents Cancel_Button As System.Windows.Forms.Button

End Class
