Public NotInheritable Class frmSplash

    ''' <summary>
    ''' Overrides the designer's 3000 ms interval on load, so the splash stays open 4 seconds.
    ''' </summary>
    Private Const CLOSE_TIMEOUT As Integer = 4000

    Private Const BULLET_CHAR As String = "□"

    Private Sub SplashForm_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Compile_Application_titles()
        'Set the timeout value from the constant within the form
        tmrClose.Interval = CLOSE_TIMEOUT
        tmrClose.Start()
        ' Labels treat a single & as a mnemonic marker; doubling it shows the character itself.
        lblCompany.Text = My.Application.Info.CompanyName.Replace("&", "&&")
        lblCopyright.Text = My.Application.Info.Copyright
        AddControlForMouseClick(Parent:=Me)     'Add the control event for a mouseClick
    End Sub

    Private Sub tmrClose_Tick(sender As Object, e As EventArgs) Handles tmrClose.Tick
        tmrClose.Stop()
        Close()
    End Sub

    Private Sub frmSplash_MouseClick(sender As Object, e As MouseEventArgs) Handles Me.MouseClick
        tmrClose.Stop()
        Close()
    End Sub

    ''' <summary>
    ''' Recurses so that clicks on labels nested inside the group boxes also close the form.
    ''' </summary>
    Private Sub AddControlForMouseClick(ByRef Parent As Control)
        For Each control As Control In Parent.Controls
            AddHandler control.MouseClick, AddressOf Me.frmSplash_MouseClick
            If control.Controls.Count > 0 Then
                AddControlForMouseClick(Parent:=control)
            End If
        Next
    End Sub

    Private Sub Compile_Application_titles()
        lblTitles.Text = BULLET_CHAR & Space(2) & My.Application.Info.Title & vbNewLine
    End Sub

End Class
