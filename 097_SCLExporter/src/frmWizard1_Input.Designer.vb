<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmWizard1_Input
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmWizard1_Input))
        Me.imgPages = New System.Windows.Forms.ImageList(Me.components)
        Me.BrowseICDButton = New System.Windows.Forms.Button()
        Me.BrowseMCLButton = New System.Windows.Forms.Button()
        Me.lblMCLFile = New System.Windows.Forms.Label()
        Me.lblICDTemplateFileDesc = New System.Windows.Forms.Label()
        Me.lblMclFileDesc = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Wizard_ToolStrip = New System.Windows.Forms.ToolStrip()
        Me.Next_ToolStripButton = New System.Windows.Forms.ToolStripButton()
        Me.Cancel_ToolStripButton = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator()
        Me.AboutToolStripButton = New System.Windows.Forms.ToolStripButton()
        Me.lblICDFile = New System.Windows.Forms.Label()
        Me.tlp = New System.Windows.Forms.TableLayoutPanel()
        Me.lblSclFile = New System.Windows.Forms.Label()
        Me.lblSclFileDesc = New System.Windows.Forms.Label()
        Me.lblIedNameDesc = New System.Windows.Forms.Label()
        Me.BrowseSclButton = New System.Windows.Forms.Button()
        Me.ExportClientLNsCheckBox = New System.Windows.Forms.CheckBox()
        Me.txtIedName = New System.Windows.Forms.TextBox()
        Me.Wizard_ToolStrip.SuspendLayout()
        Me.tlp.SuspendLayout()
        Me.SuspendLayout()
        '
        'imgPages
        '
        Me.imgPages.Images.AddRange(New System.Drawing.Image() {My.Resources.SCL_App_icon.ToBitmap()})
        Me.imgPages.TransparentColor = System.Drawing.Color.Transparent
        Me.imgPages.Images.SetKeyName(0, "MCL")
        '
        'BrowseICDButton
        '
        resources.ApplyResources(Me.BrowseICDButton, "BrowseICDButton")
        Me.BrowseICDButton.BackgroundImage = My.Resources.Resources.Find
        Me.BrowseICDButton.Name = "BrowseICDButton"
        Me.BrowseICDButton.UseVisualStyleBackColor = True
        '
        'BrowseMCLButton
        '
        resources.ApplyResources(Me.BrowseMCLButton, "BrowseMCLButton")
        Me.BrowseMCLButton.BackgroundImage = My.Resources.Resources.Find
        Me.BrowseMCLButton.FlatAppearance.BorderSize = 0
        Me.BrowseMCLButton.Name = "BrowseMCLButton"
        Me.BrowseMCLButton.UseVisualStyleBackColor = True
        '
        'lblMCLFile
        '
        resources.ApplyResources(Me.lblMCLFile, "lblMCLFile")
        Me.lblMCLFile.BackColor = System.Drawing.SystemColors.Window
        Me.lblMCLFile.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblMCLFile.ForeColor = System.Drawing.SystemColors.GrayText
        Me.lblMCLFile.Name = "lblMCLFile"
        '
        'lblICDTemplateFileDesc
        '
        resources.ApplyResources(Me.lblICDTemplateFileDesc, "lblICDTemplateFileDesc")
        Me.lblICDTemplateFileDesc.Name = "lblICDTemplateFileDesc"
        '
        'lblMclFileDesc
        '
        resources.ApplyResources(Me.lblMclFileDesc, "lblMclFileDesc")
        Me.lblMclFileDesc.Name = "lblMclFileDesc"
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
        'Wizard_ToolStrip
        '
        Me.Wizard_ToolStrip.AllowMerge = False
        resources.ApplyResources(Me.Wizard_ToolStrip, "Wizard_ToolStrip")
        Me.tlp.SetColumnSpan(Me.Wizard_ToolStrip, 3)
        Me.Wizard_ToolStrip.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.Wizard_ToolStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.Next_ToolStripButton, Me.Cancel_ToolStripButton, Me.ToolStripSeparator2, Me.AboutToolStripButton})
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
        'lblICDFile
        '
        resources.ApplyResources(Me.lblICDFile, "lblICDFile")
        Me.lblICDFile.BackColor = System.Drawing.SystemColors.Window
        Me.lblICDFile.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblICDFile.ForeColor = System.Drawing.SystemColors.GrayText
        Me.lblICDFile.Name = "lblICDFile"
        '
        'tlp
        '
        Me.tlp.BackColor = System.Drawing.Color.Transparent
        resources.ApplyResources(Me.tlp, "tlp")
        Me.tlp.Controls.Add(Me.lblSclFile, 1, 10)
        Me.tlp.Controls.Add(Me.lblICDFile, 1, 6)
        Me.tlp.Controls.Add(Me.Wizard_ToolStrip, 0, 14)
        Me.tlp.Controls.Add(Me.Label1, 0, 0)
        Me.tlp.Controls.Add(Me.lblMclFileDesc, 0, 4)
        Me.tlp.Controls.Add(Me.lblICDTemplateFileDesc, 0, 6)
        Me.tlp.Controls.Add(Me.lblMCLFile, 1, 4)
        Me.tlp.Controls.Add(Me.BrowseMCLButton, 2, 4)
        Me.tlp.Controls.Add(Me.BrowseICDButton, 2, 6)
        Me.tlp.Controls.Add(Me.lblSclFileDesc, 0, 10)
        Me.tlp.Controls.Add(Me.lblIedNameDesc, 0, 12)
        Me.tlp.Controls.Add(Me.BrowseSclButton, 2, 10)
        Me.tlp.Controls.Add(Me.ExportClientLNsCheckBox, 1, 8)
        Me.tlp.Controls.Add(Me.txtIedName, 1, 12)
        Me.tlp.Name = "tlp"
        '
        'lblSclFile
        '
        resources.ApplyResources(Me.lblSclFile, "lblSclFile")
        Me.lblSclFile.BackColor = System.Drawing.SystemColors.Window
        Me.lblSclFile.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblSclFile.ForeColor = System.Drawing.SystemColors.GrayText
        Me.lblSclFile.Name = "lblSclFile"
        '
        'lblSclFileDesc
        '
        resources.ApplyResources(Me.lblSclFileDesc, "lblSclFileDesc")
        Me.lblSclFileDesc.Name = "lblSclFileDesc"
        '
        'lblIedNameDesc
        '
        resources.ApplyResources(Me.lblIedNameDesc, "lblIedNameDesc")
        Me.lblIedNameDesc.Name = "lblIedNameDesc"
        '
        'BrowseSclButton
        '
        resources.ApplyResources(Me.BrowseSclButton, "BrowseSclButton")
        Me.BrowseSclButton.BackgroundImage = My.Resources.Resources.Find
        Me.BrowseSclButton.Name = "BrowseSclButton"
        Me.BrowseSclButton.UseVisualStyleBackColor = True
        '
        'ExportClientLNsCheckBox
        '
        resources.ApplyResources(Me.ExportClientLNsCheckBox, "ExportClientLNsCheckBox")
        Me.ExportClientLNsCheckBox.Name = "ExportClientLNsCheckBox"
        Me.ExportClientLNsCheckBox.UseVisualStyleBackColor = True
        '
        'txtIedName
        '
        resources.ApplyResources(Me.txtIedName, "txtIedName")
        Me.txtIedName.Name = "txtIedName"
        '
        'frmWizard1_Input
        '
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.tlp)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmWizard1_Input"
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
        Me.Wizard_ToolStrip.ResumeLayout(False)
        Me.Wizard_ToolStrip.PerformLayout()
        Me.tlp.ResumeLayout(False)
        Me.tlp.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents imgPages As System.Windows.Forms.ImageList
    Friend WithEvents BrowseICDButton As System.Windows.Forms.Button
    Friend WithEvents BrowseMCLButton As System.Windows.Forms.Button
    Friend WithEvents lblMCLFile As System.Windows.Forms.Label
    Friend WithEvents lblICDTemplateFileDesc As System.Windows.Forms.Label
    Friend WithEvents lblMclFileDesc As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents tlp As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents lblICDFile As System.Windows.Forms.Label
    Friend WithEvents Wizard_ToolStrip As System.Windows.Forms.ToolStrip
    Friend WithEvents Next_ToolStripButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents Cancel_ToolStripButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents AboutToolStripButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents lblSclFile As System.Windows.Forms.Label
    Friend WithEvents ExportClientLNsCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents lblSclFileDesc As System.Windows.Forms.Label
    Friend WithEvents lblIedNameDesc As System.Windows.Forms.Label
    Friend WithEvents BrowseSclButton As System.Windows.Forms.Button
    Friend WithEvents txtIedName As System.Windows.Forms.TextBox
End Class
