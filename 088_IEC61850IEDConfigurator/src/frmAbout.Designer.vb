<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public NotInheritable Class frmAbout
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmAbout))
        Me.cmdOK = New System.Windows.Forms.Button()
        Me.lblWarning = New System.Windows.Forms.Label()
        Me.lblReleaseVersionTitle = New System.Windows.Forms.Label()
        Me.lblCompanyTitle = New System.Windows.Forms.Label()
        Me.lblReleaseVersion = New System.Windows.Forms.Label()
        Me.lblDescriptionTitle = New System.Windows.Forms.Label()
        Me.lblAppVersion = New System.Windows.Forms.Label()
        Me.lblAppVersionTitle = New System.Windows.Forms.Label()
        Me.lblRegisteredOrganization = New System.Windows.Forms.Label()
        Me.lblRegisteredOwner = New System.Windows.Forms.Label()
        Me.lblRegisteredOwnerTitle = New System.Windows.Forms.Label()
        Me.lblTitle = New System.Windows.Forms.Label()
        Me.lstInstalledProds = New System.Windows.Forms.ListBox()
        Me.picIcon = New System.Windows.Forms.PictureBox()
        Me.TextBox1 = New System.Windows.Forms.TextBox()
        Me.txtProdDetails = New System.Windows.Forms.TextBox()
        Me.ShowTimer = New System.Windows.Forms.Timer(Me.components)
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.Panel3 = New System.Windows.Forms.Panel()
        Me.Panel4 = New System.Windows.Forms.Panel()
        CType(Me.picIcon, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TableLayoutPanel1.SuspendLayout()
        Me.Panel1.SuspendLayout()
        Me.Panel3.SuspendLayout()
        Me.Panel4.SuspendLayout()
        Me.SuspendLayout()
        '
        'cmdOK
        '
        resources.ApplyResources(Me.cmdOK, "cmdOK")
        Me.cmdOK.BackColor = System.Drawing.Color.White
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.UseVisualStyleBackColor = False
        '
        'lblWarning
        '
        resources.ApplyResources(Me.lblWarning, "lblWarning")
        Me.lblWarning.BackColor = System.Drawing.Color.Transparent
        Me.lblWarning.ForeColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.lblWarning.Name = "lblWarning"
        '
        'lblReleaseVersionTitle
        '
        Me.lblReleaseVersionTitle.BackColor = System.Drawing.Color.Transparent
        resources.ApplyResources(Me.lblReleaseVersionTitle, "lblReleaseVersionTitle")
        Me.lblReleaseVersionTitle.Name = "lblReleaseVersionTitle"
        '
        'lblCompanyTitle
        '
        resources.ApplyResources(Me.lblCompanyTitle, "lblCompanyTitle")
        Me.lblCompanyTitle.BackColor = System.Drawing.Color.Transparent
        Me.lblCompanyTitle.Name = "lblCompanyTitle"
        '
        'lblReleaseVersion
        '
        Me.lblReleaseVersion.BackColor = System.Drawing.Color.Transparent
        resources.ApplyResources(Me.lblReleaseVersion, "lblReleaseVersion")
        Me.lblReleaseVersion.Name = "lblReleaseVersion"
        '
        'lblDescriptionTitle
        '
        Me.lblDescriptionTitle.BackColor = System.Drawing.Color.Transparent
        resources.ApplyResources(Me.lblDescriptionTitle, "lblDescriptionTitle")
        Me.lblDescriptionTitle.Name = "lblDescriptionTitle"
        '
        'lblAppVersion
        '
        Me.lblAppVersion.BackColor = System.Drawing.Color.Transparent
        resources.ApplyResources(Me.lblAppVersion, "lblAppVersion")
        Me.lblAppVersion.Name = "lblAppVersion"
        '
        'lblAppVersionTitle
        '
        resources.ApplyResources(Me.lblAppVersionTitle, "lblAppVersionTitle")
        Me.lblAppVersionTitle.BackColor = System.Drawing.Color.Transparent
        Me.lblAppVersionTitle.Name = "lblAppVersionTitle"
        '
        'lblRegisteredOrganization
        '
        Me.lblRegisteredOrganization.BackColor = System.Drawing.Color.Transparent
        resources.ApplyResources(Me.lblRegisteredOrganization, "lblRegisteredOrganization")
        Me.lblRegisteredOrganization.Name = "lblRegisteredOrganization"
        '
        'lblRegisteredOwner
        '
        Me.lblRegisteredOwner.BackColor = System.Drawing.Color.Transparent
        resources.ApplyResources(Me.lblRegisteredOwner, "lblRegisteredOwner")
        Me.lblRegisteredOwner.Name = "lblRegisteredOwner"
        '
        'lblRegisteredOwnerTitle
        '
        resources.ApplyResources(Me.lblRegisteredOwnerTitle, "lblRegisteredOwnerTitle")
        Me.lblRegisteredOwnerTitle.BackColor = System.Drawing.Color.Transparent
        Me.lblRegisteredOwnerTitle.Name = "lblRegisteredOwnerTitle"
        '
        'lblTitle
        '
        resources.ApplyResources(Me.lblTitle, "lblTitle")
        Me.lblTitle.BackColor = System.Drawing.Color.Transparent
        Me.lblTitle.Name = "lblTitle"
        Me.lblTitle.UseMnemonic = False
        '
        'lstInstalledProds
        '
        Me.lstInstalledProds.FormattingEnabled = True
        resources.ApplyResources(Me.lstInstalledProds, "lstInstalledProds")
        Me.lstInstalledProds.Name = "lstInstalledProds"
        '
        'picIcon
        '
        Me.picIcon.BackColor = System.Drawing.Color.Transparent
        resources.ApplyResources(Me.picIcon, "picIcon")
        Me.picIcon.Name = "picIcon"
        Me.picIcon.TabStop = False
        '
        'TextBox1
        '
        resources.ApplyResources(Me.TextBox1, "TextBox1")
        Me.TextBox1.Name = "TextBox1"
        '
        'txtProdDetails
        '
        Me.txtProdDetails.BackColor = System.Drawing.SystemColors.Window
        Me.txtProdDetails.BorderStyle = System.Windows.Forms.BorderStyle.None
        resources.ApplyResources(Me.txtProdDetails, "txtProdDetails")
        Me.txtProdDetails.Name = "txtProdDetails"
        Me.txtProdDetails.ReadOnly = True
        '
        'ShowTimer
        '
        Me.ShowTimer.Interval = 30
        '
        'TableLayoutPanel1
        '
        resources.ApplyResources(Me.TableLayoutPanel1, "TableLayoutPanel1")
        Me.TableLayoutPanel1.Controls.Add(Me.Panel1, 0, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.Panel2, 0, 1)
        Me.TableLayoutPanel1.Controls.Add(Me.Panel3, 0, 2)
        Me.TableLayoutPanel1.Controls.Add(Me.Panel4, 0, 3)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.lblTitle)
        resources.ApplyResources(Me.Panel1, "Panel1")
        Me.Panel1.Name = "Panel1"
        '
        'Panel2
        '
        Me.Panel2.BackColor = System.Drawing.Color.DimGray
        resources.ApplyResources(Me.Panel2, "Panel2")
        Me.Panel2.Name = "Panel2"
        '
        'Panel3
        '
        Me.Panel3.Controls.Add(Me.lblWarning)
        Me.Panel3.Controls.Add(Me.txtProdDetails)
        Me.Panel3.Controls.Add(Me.lblDescriptionTitle)
        Me.Panel3.Controls.Add(Me.picIcon)
        Me.Panel3.Controls.Add(Me.TextBox1)
        Me.Panel3.Controls.Add(Me.lstInstalledProds)
        Me.Panel3.Controls.Add(Me.lblReleaseVersionTitle)
        Me.Panel3.Controls.Add(Me.lblRegisteredOwner)
        Me.Panel3.Controls.Add(Me.lblCompanyTitle)
        Me.Panel3.Controls.Add(Me.lblRegisteredOwnerTitle)
        Me.Panel3.Controls.Add(Me.lblReleaseVersion)
        Me.Panel3.Controls.Add(Me.lblRegisteredOrganization)
        Me.Panel3.Controls.Add(Me.lblAppVersion)
        Me.Panel3.Controls.Add(Me.lblAppVersionTitle)
        resources.ApplyResources(Me.Panel3, "Panel3")
        Me.Panel3.Name = "Panel3"
        '
        'Panel4
        '
        Me.Panel4.BackColor = System.Drawing.Color.LightGray
        Me.Panel4.Controls.Add(Me.cmdOK)
        resources.ApplyResources(Me.Panel4, "Panel4")
        Me.Panel4.Name = "Panel4"
        '
        'frmAbout
        '
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.White
        Me.Controls.Add(Me.TableLayoutPanel1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmAbout"
        Me.ShowInTaskbar = False
        CType(Me.picIcon, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.Panel3.ResumeLayout(False)
        Me.Panel3.PerformLayout()
        Me.Panel4.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents cmdOK As System.Windows.Forms.Button
    Friend WithEvents lblWarning As System.Windows.Forms.Label
    Friend WithEvents lblReleaseVersionTitle As System.Windows.Forms.Label
    Friend WithEvents lblCompanyTitle As System.Windows.Forms.Label
    Friend WithEvents lblReleaseVersion As System.Windows.Forms.Label
    Friend WithEvents lblDescriptionTitle As System.Windows.Forms.Label
    Friend WithEvents lblAppVersion As System.Windows.Forms.Label
    Friend WithEvents lblAppVersionTitle As System.Windows.Forms.Label
    Friend WithEvents lblRegisteredOrganization As System.Windows.Forms.Label
    Friend WithEvents lblRegisteredOwner As System.Windows.Forms.Label
    Friend WithEvents lblRegisteredOwnerTitle As System.Windows.Forms.Label
    Friend WithEvents lblTitle As System.Windows.Forms.Label
    Friend WithEvents lstInstalledProds As System.Windows.Forms.ListBox
    Friend WithEvents picIcon As System.Windows.Forms.PictureBox
    Friend WithEvents TextBox1 As System.Windows.Forms.TextBox
    Friend WithEvents txtProdDetails As System.Windows.Forms.TextBox
    Friend WithEvents ShowTimer As System.Windows.Forms.Timer
    Friend WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents Panel3 As System.Windows.Forms.Panel
    Friend WithEvents Panel4 As System.Windows.Forms.Panel

End Class
