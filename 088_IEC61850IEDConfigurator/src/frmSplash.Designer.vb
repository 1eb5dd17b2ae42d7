<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmSplash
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmSplash))
        Me.grpAppDetails = New System.Windows.Forms.GroupBox()
        Me.lblCopyright = New System.Windows.Forms.Label()
        Me.grpPackageDetails = New System.Windows.Forms.GroupBox()
        Me.lblPackageVersion = New System.Windows.Forms.Label()
        Me.lblPackageTitle = New System.Windows.Forms.Label()
        Me.lblCompany = New System.Windows.Forms.Label()
        Me.lblCopyrightStatement = New System.Windows.Forms.Label()
        Me.tmrClose = New System.Windows.Forms.Timer(Me.components)
        Me.lblTitles = New System.Windows.Forms.Label()
        Me.tmrShow = New System.Windows.Forms.Timer(Me.components)
        Me.grpAppDetails.SuspendLayout()
        Me.grpPackageDetails.SuspendLayout()
        Me.SuspendLayout()
        '
        'grpAppDetails
        '
        Me.grpAppDetails.Controls.Add(Me.lblCopyright)
        Me.grpAppDetails.Controls.Add(Me.grpPackageDetails)
        Me.grpAppDetails.Controls.Add(Me.lblCompany)
        resources.ApplyResources(Me.grpAppDetails, "grpAppDetails")
        Me.grpAppDetails.Name = "grpAppDetails"
        Me.grpAppDetails.TabStop = False
        '
        'lblCopyright
        '
        resources.ApplyResources(Me.lblCopyright, "lblCopyright")
        Me.lblCopyright.Name = "lblCopyright"
        '
        'grpPackageDetails
        '
        Me.grpPackageDetails.Controls.Add(Me.lblPackageVersion)
        Me.grpPackageDetails.Controls.Add(Me.lblPackageTitle)
        resources.ApplyResources(Me.grpPackageDetails, "grpPackageDetails")
        Me.grpPackageDetails.Name = "grpPackageDetails"
        Me.grpPackageDetails.TabStop = False
        '
        'lblPackageVersion
        '
        resources.ApplyResources(Me.lblPackageVersion, "lblPackageVersion")
        Me.lblPackageVersion.Name = "lblPackageVersion"
        '
        'lblPackageTitle
        '
        resources.ApplyResources(Me.lblPackageTitle, "lblPackageTitle")
        Me.lblPackageTitle.Name = "lblPackageTitle"
        '
        'lblCompany
        '
        resources.ApplyResources(Me.lblCompany, "lblCompany")
        Me.lblCompany.Name = "lblCompany"
        '
        'lblCopyrightStatement
        '
        Me.lblCopyrightStatement.BackColor = System.Drawing.Color.Transparent
        Me.lblCopyrightStatement.ForeColor = System.Drawing.Color.White
        resources.ApplyResources(Me.lblCopyrightStatement, "lblCopyrightStatement")
        Me.lblCopyrightStatement.Name = "lblCopyrightStatement"
        '
        'tmrClose
        '
        Me.tmrClose.Interval = 3000
        '
        'lblTitles
        '
        Me.lblTitles.BackColor = System.Drawing.Color.Transparent
        resources.ApplyResources(Me.lblTitles, "lblTitles")
        Me.lblTitles.Name = "lblTitles"
        '
        'tmrShow
        '
        Me.tmrShow.Enabled = True
        Me.tmrShow.Interval = 30
        '
        'frmSplash
        '
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.White
        Me.BackgroundImage = My.Resources.MelrovexSplashScreen
        Me.ControlBox = False
        Me.Controls.Add(Me.lblTitles)
        Me.Controls.Add(Me.grpAppDetails)
        Me.Controls.Add(Me.lblCopyrightStatement)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmSplash"
        Me.Opacity = 0R
        Me.ShowInTaskbar = False
        Me.grpAppDetails.ResumeLayout(False)
        Me.grpPackageDetails.ResumeLayout(False)
        Me.grpPackageDetails.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents grpAppDetails As System.Windows.Forms.GroupBox
    Friend WithEvents grpPackageDetails As System.Windows.Forms.GroupBox
    Friend WithEvents lblPackageVersion As System.Windows.Forms.Label
    Friend WithEvents lblPackageTitle As System.Windows.Forms.Label
    Friend WithEvents lblCopyrightStatement As System.Windows.Forms.Label
    Friend WithEvents lblCopyright As System.Windows.Forms.Label
    Friend WithEvents lblCompany As System.Windows.Forms.Label
    Friend WithEvents tmrClose As System.Windows.Forms.Timer
    Friend WithEvents lblTitles As System.Windows.Forms.Label
    Friend WithEvents tmrShow As System.Windows.Forms.Timer

End Class
