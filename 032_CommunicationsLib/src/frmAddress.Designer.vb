<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmAddress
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
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmAddress))
        Me.tlp = New System.Windows.Forms.TableLayoutPanel
        Me.Wizard_ToolStrip = New System.Windows.Forms.ToolStrip
        Me.Select_ToolStripButton = New System.Windows.Forms.ToolStripButton
        Me.Cancel_ToolStripButton = New System.Windows.Forms.ToolStripButton
        Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator
        Me.Label1 = New System.Windows.Forms.Label
        Me.ShowTimer = New System.Windows.Forms.Timer(Me.components)
        Me.tlp.SuspendLayout()
        Me.Wizard_ToolStrip.SuspendLayout()
        Me.SuspendLayout()
        '
        'tlp
        '
        Me.tlp.BackColor = System.Drawing.Color.Transparent
        resources.ApplyResources(Me.tlp, "tlp")
        Me.tlp.Controls.Add(Me.Wizard_ToolStrip, 0, 6)
        Me.tlp.Controls.Add(Me.Label1, 0, 0)
        Me.tlp.Name = "tlp"
        '
        'Wizard_ToolStrip
        '
        Me.Wizard_ToolStrip.AllowMerge = False
        resources.ApplyResources(Me.Wizard_ToolStrip, "Wizard_ToolStrip")
        Me.tlp.SetColumnSpan(Me.Wizard_ToolStrip, 2)
        Me.Wizard_ToolStrip.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.Wizard_ToolStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.Select_ToolStripButton, Me.Cancel_ToolStripButton, Me.ToolStripSeparator2})
        Me.Wizard_ToolStrip.Name = "Wizard_ToolStrip"
        Me.Wizard_ToolStrip.Stretch = True
        Me.Wizard_ToolStrip.TabStop = True
        '
        'Select_ToolStripButton
        '
        Me.Select_ToolStripButton.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right
        resources.ApplyResources(Me.Select_ToolStripButton, "Select_ToolStripButton")
        Me.Select_ToolStripButton.BackColor = System.Drawing.Color.Transparent
        Me.Select_ToolStripButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.Select_ToolStripButton.Name = "Select_ToolStripButton"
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
        'Label1
        '
        Me.Label1.BackColor = System.Drawing.SystemColors.Window
        Me.tlp.SetColumnSpan(Me.Label1, 2)
        resources.ApplyResources(Me.Label1, "Label1")
        Me.Label1.Name = "Label1"
        Me.tlp.SetRowSpan(Me.Label1, 2)
        '
        'ShowTimer
        '
        Me.ShowTimer.Interval = 30
        '
        'frmAddress
        '
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.tlp)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.KeyPreview = True
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmAddress"
        Me.ShowInTaskbar = False
        Me.tlp.ResumeLayout(False)
        Me.Wizard_ToolStrip.ResumeLayout(False)
        Me.Wizard_ToolStrip.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents tlp As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents Wizard_ToolStrip As System.Windows.Forms.ToolStrip
    Friend WithEvents Select_ToolStripButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents Cancel_ToolStripButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents ShowTimer As System.Windows.Forms.Timer
End Class
