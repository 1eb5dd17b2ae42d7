Public NotInheritable Class frmSplash
    Const CLOSE_TIMEOUT As Integer = 4000
    Private Const BULLET_CHAR As String = "□"

    Private Sub SplashForm_Load(sender As Object, e As System.EventArgs) Handles Me.Load
        Dim RegistryLib As New cRegistryData

        Compile_Application_titles()

        tmrClose.Interval = CLOSE_TIMEOUT
        tmrClose.Start()

        lblPackageVersion.Visible = False
        If Not String.Equals(RegistryLib.PackageVersion, "?") Then
            lblPackageVersion.Visible = True
            ' The version is appended to the label's existing text, and only when cRegistryData
            ' does not return the "?" placeholder.
            lblPackageVersion.Text &= RegistryLib.PackageVersion
        End If
        ' Ampersands are doubled so that the label shows them literally instead of treating them
        ' as mnemonic markers.
        lblCompany.Text = My.Application.Info.CompanyName.Replace("&", "&&")
        lblCopyright.Text = My.Application.Info.Copyright

        'Allow the user to click on the screen to make it disappear
        AddControlForMouseClick(Me)
    End Sub

    Private Sub tmrClose_Tick(sender As System.Object, e As System.EventArgs) Handles tmrClose.Tick
        tmrClose.Stop()
        Me.Close()
    End Sub

    Private Sub tmrShow_Tick(sender As System.Object, e As System.EventArgs) Handles tmrShow.Tick
        Me.Opacity += 0.1

        If (Me.Opacity >= 1) Then
            tmrShow.Enabled = False
        End If
    End Sub

    Private Sub frmSplash_MouseClick(sender As System.Object, e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseClick
        tmrClose.Stop()
        Me.Close()
    End Sub

    Private Sub AddControlForMouseClick(ByRef Parent As Control)
        For Each c As Control In Parent.Controls
            AddHandler c.MouseClick, AddressOf frmSplash_MouseClick
            ' Recursion reaches controls nested inside containers, so a click anywhere on the
            ' splash closes it.
            If (c.Controls.Count > 0) Then AddControlForMouseClick(c)
        Next
    End Sub

    Private Sub Compile_Application_titles()
        Dim OtherTitles As String = String.Empty
        Dim My_Exe_Path As String = System.Windows.Forms.Application.ExecutablePath.ToLowerInvariant

        OtherTitles = BULLET_CHAR & Space(2) + My.AppInfo.AppTitle + vbNewLine

        Dim ExeFiles = My.Computer.FileSystem.GetFiles(System.Windows.Forms.Application.StartupPath, FileIO.SearchOption.SearchTopLevelOnly, "*.exe")

        For Each exe In ExeFiles
            exe = exe.ToLowerInvariant
            ' Paths are compared in lowercase so that the Visual Studio hosting copy and the
            ' running executable itself are skipped.
            If Not exe.Contains(".vshost.") And Not exe.Equals(My_Exe_Path) Then
                Dim TmpTitle As String = String.Empty

                Try
                    ' This throws for non-.NET executables or assemblies without a title
                    ' attribute, because index 0 is missing; the catch then falls back to the
                    ' file's ProductName.
                    TmpTitle = TryCast(System.Reflection.Assembly.LoadFrom(exe).GetCustomAttributes(GetType(System.Reflection.AssemblyTitleAttribute), False)(0), System.Reflection.AssemblyTitleAttribute).Title
                Catch ex As Exception
                    TmpTitle = FileVersionInfo.GetVersionInfo(exe).ProductName
                Finally
                    ' Finally appends a line for each candidate whichever branch supplied the
                    ' title.
                    OtherTitles &= BULLET_CHAR & Space(2) + TmpTitle + vbNewLine
                End Try
            End If
        Next

        lblTitles.Text = OtherTitles
    End Sub

End Class
