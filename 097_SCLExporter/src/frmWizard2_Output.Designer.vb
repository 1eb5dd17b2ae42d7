<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmWizard2_Output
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmWizard2_Output))
        Me.tlp = New System.Windows.Forms.TableLayoutPanel()
        Me.lblSCLFile = New System.Windows.Forms.Label()
        Me.Wizard_ToolStrip = New System.Windows.Forms.ToolStrip()
        Me.Next_ToolStripButton = New System.Windows.Forms.ToolStripButton()
        Me.Cancel_ToolStripButton = New System.Windows.Forms.ToolStripButton()
        Me.PreviousToolStripButton = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator()
        Me.AboutToolStripButton = New System.Windows.Forms.ToolStripButton()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.imgPages = New System.Windows.Forms.ImageList(Me.components)
        Me.Label2 = New System.Windows.Forms.Label()
        Me.BrowseSCL_Button = New System.Windows.Forms.Button()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.cmbSchema = New System.Windows.Forms.ComboBox()
        Me.tlp.SuspendLayout()
        Me.Wizard_ToolStrip.SuspendLayout()
        Me.SuspendLayout()
        '
        'tlp
        '
        Me.tlp.BackColor = System.Drawing.Color.Transparent
        resources.ApplyResources(Me.tlp, "tlp")
        Me.tlp.Controls.Add(Me.lblSCLFile, 1, 4)
        Me.tlp.Controls.Add(Me.Wizard_ToolStrip, 0, 9)
        Me.tlp.Controls.Add(Me.Label1, 0, 0)
        Me.tlp.Controls.Add(Me.Label2, 0, 4)
        Me.tlp.Controls.Add(Me.BrowseSCL_Button, 2, 4)
        Me.tlp.Controls.Add(Me.Label3, 0, 6)
        Me.tlp.Controls.Add(Me.cmbSchema, 1, 6)
        Me.tlp.Name = "tlp"
        '
        'lblSCLFile
        '
        resources.ApplyResources(Me.lblSCLFile, "lblSCLFile")
        Me.lblSCLFile.BackColor = System.Drawing.SystemColors.Window
        Me.lblSCLFile.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblSCLFile.ForeColor = System.Drawing.SystemColors.GrayText
        Me.lblSCLFile.Name = "lblSCLFile"
        '
        'Wizard_ToolStrip
        '
        Me.Wizard_ToolStrip.AllowMerge = False
        resources.ApplyResources(Me.Wizard_ToolStrip, "Wizard_ToolStrip")
        Me.tlp.SetColumnSpan(Me.Wizard_ToolStrip, 3)
        Me.Wizard_ToolStrip.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.Wizard_ToolStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.Next_ToolStripButton, Me.Cancel_ToolStripButton, Me.PreviousToolStripButton, Me.ToolStripSeparator2, Me.AboutToolStripButton})
        Me.Wizard_ToolStrip.Name = "Wizard_ToolStrip"
        Me.Wizard_ToolStrip.Stretch = True
        Me.Wizard_ToolStrip.TabStop = True
        '
        'Next_ToolStripButton
        '
        Me.Next_ToolStripButton.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right
        resources.ApplyResources(Me.Next_ToolStripButton, "Next_ToolStripButton")
        Me.Next_ToolStripButton.BackColor = System.Drawing.Color.Transparent
        Me.Next_ToolStripButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.Next_ToolStripButton.Name = "Next_ToolStripButton"
        '
        'Cancel_ToolStripButton
        '
        Me.Cancel_ToolStripButton.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right
        resources.ApplyResources(Me.Cancel_ToolStripButton, "Cancel_ToolStripButton")
        Me.Cancel_ToolStripButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.Cancel_ToolStripButton.Margin = New System.Windows.Forms.Padding(0, 1, 3, 2)
        Me.Cancel_ToolStripButton.Name = "Cancel_ToolStripButton"
        '
        'PreviousToolStripButton
        '
        Me.PreviousToolStripButton.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right
        resources.ApplyResources(Me.PreviousToolStripButton, "PreviousToolStripButton")
        Me.PreviousToolStripButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.PreviousToolStripButton.Margin = New System.Windows.Forms.Padding(0, 1, 3, 2)
        Me.PreviousToolStripButton.Name = "PreviousToolStripButton"
        '
        'ToolStripSeparator2
        '
        Me.ToolStripSeparator2.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right
        resources.ApplyResources(Me.ToolStripSeparator2, "ToolStripSeparator2")
        Me.ToolStripSeparator2.Margin = New System.Windows.Forms.Padding(0, 0, 10, 0)
        Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
        '
        'AboutToolStripButton
        '
        Me.AboutToolStripButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.AboutToolStripButton.Image = My.Resources.Resources.about
        resources.ApplyResources(Me.AboutToolStripButton, "AboutToolStripButton")
        Me.AboutToolStripButton.Name = "AboutToolStripButton"
        '
        'Label1
        '
        Me.Label1.BackColor = System.Drawing.SystemColors.Window
        Me.tlp.SetColumnSpan(Me.Label1, 3)
        resources.ApplyResources(Me.Label1, "Label1")
        Me.Label1.ImageList = Me.imgPages
        Me.Label1.Name = "Label1"
        Me.tlp.SetRowSpan(Me.Label1, 2)
        '
        'imgPages
        '
        Me.imgPages.Images.AddRange(New System.Drawing.Image() {My.Resources.SCL_App_icon.ToBitmap()})
        Me.imgPages.TransparentColor = System.Drawing.Color.Transparent
        Me.imgPages.Images.SetKeyName(0, "SCL")
        '
        'Label2
        '
        resources.ApplyResources(Me.Label2, "Label2")
        Me.Label2.Name = "Label2"
        '
        'BrowseSCL_Button
        '
        resources.ApplyResources(Me.BrowseSCL_Button, "BrowseSCL_Button")
        Me.BrowseSCL_Button.BackgroundImage = My.Resources.Resources.ICDSelect
        Me.BrowseSCL_Button.FlatAppearance.BorderSize = 0
        Me.BrowseSCL_Button.Name = "BrowseSCL_Button"
        Me.BrowseSCL_Button.UseVisualStyleBackColor = True
        '
        'Label3
        '
        resources.ApplyResources(Me.Label3, "Label3")
        Me.Label3.Name = "Label3"
        '
        'cmbSchema
        '
        resources.ApplyResources(Me.cmbSchema, "cmbSchema")
        Me.cmbSchema.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbSchema.FormattingEnabled = True
        Me.cmbSchema.Name = "cmbSchema"
        '
        'frmWizard2_Output
        '
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.tlp)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmWizard2_Output"
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
        Me.tlp.ResumeLayout(False)
        Me.tlp.PerformLayout()
        Me.Wizard_ToolStrip.ResumeLayout(False)
        Me.Wizard_ToolStrip.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents tlp As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents Wizard_ToolStrip As System.Windows.Forms.ToolStrip
    Friend WithEvents Next_ToolStripButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents Cancel_ToolStripButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents lblSCLFile As System.Windows.Forms.Label
    Friend WithEvents BrowseSCL_Button As System.Windows.Forms.Button
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents cmbSchema As System.Windows.Forms.ComboBox
    Friend WithEvents imgPages As System.Windows.Forms.ImageList
    Friend WithEvents AboutToolStripButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents PreviousToolStripButton As ToolStripButton
End Class
