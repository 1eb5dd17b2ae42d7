' Turns a device's authentication request into a modal credential dialog and returns whether the
' user confirmed it. Each public entry point first maps the request's AuthentMode to a warning
' text. When a warning exists, it shows the dialog owned by the main form, calling Invoke first if
' it runs on another thread. After OK it writes the entered credentials back into the event args,
' space-padding the password to MaxPasswordLength, and after cancel it empties the password. The
' outcome goes through the shared status field, which the public function reads right after its
' Ask step, so the two must stay in that order.
Imports System.Windows.Forms
Imports CommonsLib

Public Class DeviceAuthencticationDialogPresenter


#Region "Class member"
    ''' <summary>
    ''' Set by the Show methods through the Ask methods, and read by the public entry points after
    ''' the Ask call returns.
    ''' </summary>
    Private status As Boolean
#End Region

#Region "Function"
    ''' <summary>
    ''' Each delegate matches its Show method, so that method can hand itself to Control.Invoke and
    ''' run again on the main form's UI thread.
    ''' </summary>
    Private Delegate Function ShowPasswordDialogCSEd1Delegate(ByVal allowOnlyAlphaCharacters As Boolean, ByVal warning As String, ByVal e As PasswordEventArgs) As Boolean
    Private Delegate Function ShowUsernameAndPasswordDialogCSEd2Delegate(ByVal warning As String, ByVal e As UsernameAndPasswordEventArgs) As Boolean
    Private Delegate Function ShowUsernameAndPasswordDialogCSEd3Delegate(ByVal warning As String, ByVal e As UsernameAndPasswordCSEd3EventArgs) As Boolean
#End Region

#Region "Public Function(s)"
    Public Function PasswordForCSEd1DeviceRequired(ByVal e As PasswordEventArgs) As Boolean
        AskForCSEd1Password(e)
        Return status
    End Function

    Private Sub AskForCSEd1Password(ByVal e As PasswordEventArgs)
        Dim warning = GetPasswordWarning(e)
        ' GetPasswordWarning returns Nothing for any mode it does not list, so no dialog opens and
        ' status is not assigned in that call.
        If warning <> Nothing Then
            ' Alphabetic-only input is allowed only when the request is not a cyber-security one.
            status = ShowPasswordDialogCSEd1(Not e.IsCyberSecurity, warning, e)
        End If
    End Sub

    Private Function ShowPasswordDialogCSEd1(ByVal allowOnlyAlphaCharacters As Boolean, ByVal warning As String, ByVal e As PasswordEventArgs) As Boolean
        ' When called from a worker thread, Invoke runs this same method on the UI thread and
        ' blocks until the dialog closes. It returns the Boolean boxed as Object, which CBool
        ' unboxes.
        If (WindowManager.MainForm.InvokeRequired) Then
            Dim handler As New ShowPasswordDialogCSEd1Delegate(AddressOf ShowPasswordDialogCSEd1)
            Return CBool(WindowManager.MainForm.Invoke(handler, New Object() {allowOnlyAlphaCharacters, warning, e}))
        Else
            Using dialog As New DeviceAuthenticationDialog(allowOnlyAlphaCharacters, warning, e)
                If dialog.ShowDialog(WindowManager.MainForm) = DialogResult.OK Then
                    ' PadRight only lengthens the text, for example "abc" with MaxPasswordLength 8
                    ' becomes "abc" plus five spaces. A longer entry is left as it is.
                    e.Password = dialog.Password.PadRight(e.MaxPasswordLength, " "c)
                    Return True
                Else
                    e.Password = String.Empty
                    Return False
                End If
            End Using
        End If
    End Function

    Private Function GetPasswordWarning(ByVal e As PasswordEventArgs) As String
        Dim warning As String = Nothing
        Select Case e.AuthentMode
            Case &H0
                ' A single space passes the Nothing check, so mode 0 still opens the dialog but
                ' shows no visible warning.
                warning = " "
            Case &H2
                warning = My.Resources.HigherLevelPasswordIsRequired
            Case &H3
                warning = My.Resources.ThePasswordYouHaveEnteredIsNotValid
            Case &H4
                warning = My.Resources.ThePasswordYouHaveEnteredIsNotValid
                ' A value of -1 leaves out the attempts line. For example, RemainingAttempts 2
                ' adds a second line with the formatted count 2.
                If e.RemainingAttempts <> -1 Then
                    warning &= Environment.NewLine & String.Format(My.Resources.ThereAreXAttemptsRemaining, e.RemainingAttempts)
                End If
            Case &H5
                warning = My.Resources.TheNumberOfAllowablePasswordAttemptsHasBeenReached & Environment.NewLine & String.Format(My.Resources.EntryOfPasswordsIsBlockedForXMinutes, e.BlockedMinutes)
            Case &H9
                warning = My.Resources.TheNumberOfAllowablePasswordAttemptsHasBeenReached & Environment.NewLine & My.Resources.EntryOfPasswordsIsBlockedForThisUser
        End Select
        Return warning
    End Function

    Public Function UsernameAndPasswordForCSEd2DeviceRequired(ByVal e As UsernameAndPasswordEventArgs) As Boolean
        AskForCSEd2UsernameAndPassword(e)
        Return status
    End Function

    Private Sub AskForCSEd2UsernameAndPassword(e As UsernameAndPasswordEventArgs)
        Dim warning As String = GetWarningForCSEd2(e)
        If warning <> Nothing Then
            status = ShowUsernameAndPasswordDialogCSEd2(warning, e)
        End If
    End Sub

    Private Function ShowUsernameAndPasswordDialogCSEd2(ByVal warning As String, ByVal e As UsernameAndPasswordEventArgs) As Boolean
        If (WindowManager.MainForm.InvokeRequired) Then
            Dim handler As New ShowUsernameAndPasswordDialogCSEd2Delegate(AddressOf ShowUsernameAndPasswordDialogCSEd2)
            Return CBool(WindowManager.MainForm.Invoke(handler, New Object() {warning, e}))
        Else
            Using dialog As New DeviceAuthenticationDialog(warning, e)
                If dialog.ShowDialog(WindowManager.MainForm) = DialogResult.OK Then
                    e.Password = dialog.Password.PadRight(e.MaxPasswordLength, " "c)
                    ' On cancel UserIndex is reset to 0 along with the empty password.
                    e.UserIndex = dialog.SelectedUserIndex
                    Return True
                Else
                    e.Password = String.Empty
                    e.UserIndex = 0
                    Return False
                End If
            End Using
        End If
    End Function
    ''' <summary>
    ''' Takes the base PasswordEventArgs, so the username-and-password args derive from it. Here
    ''' mode 8 means an invalid password, and mode 3 is not mapped, so it shows no dialog.
    ''' </summary>
    Private Function GetWarningForCSEd2(ByVal e As PasswordEventArgs) As String
        Dim warning As String = Nothing
        Select Case e.AuthentMode
            Case &H0
                warning = " "
            Case &H2
                warning = My.Resources.InsufficientAccessRights
            Case &H8
                warning = My.Resources.ThePasswordYouHaveEnteredIsNotValid
            Case &H4
                warning = My.Resources.ThePasswordYouHaveEnteredIsNotValid
                If e.RemainingAttempts <> -1 Then
                    warning &= Environment.NewLine & String.Format(My.Resources.ThereAreXAttemptsRemaining, e.RemainingAttempts)
                End If
            Case &H5
                warning = My.Resources.TheNumberOfAllowablePasswordAttemptsHasBeenReached & Environment.NewLine & String.Format(My.Resources.EntryOfPasswordsIsBlockedForXMinutes, e.BlockedMinutes)
            Case &H9
                warning = My.Resources.TheNumberOfAllowablePasswordAttemptsHasBeenReached & Environment.NewLine & My.Resources.EntryOfPasswordsIsBlockedForThisUser
        End Select
        Return warning
    End Function

    Public Function UsernameAndPasswordForCSEd3DeviceRequired(ByVal e As UsernameAndPasswordCSEd3EventArgs) As Boolean
        AskForCSEd3UsernameAndPassword(e)
        Return status
    End Function
    Private Sub AskForCSEd3UsernameAndPassword(e As UsernameAndPasswordCSEd3EventArgs)
        ' Rewrites e.DeviceData in place before the warning is built and before the dialog is
        ' constructed from e.
        SetCorrespondingDeviceInformationFromDataModels(e.DeviceData)

        Dim warning As String = GetWarningForCSEd3(e)
        If warning <> Nothing Then
            status = ShowUsernameAndPasswordDialogCSEd3(warning, e)
        End If
    End Sub

    Private Sub SetCorrespondingDeviceInformationFromDataModels(ByVal deviceInformation As Dictionary(Of String, String))
        ' Nothing changes unless both keys exist. A typeValue of "434" becomes "C434" and any
        ' other non-empty value gets "P". modelValue is then "C434-" followed by the version. An
        ' empty typeValue is not prefixed, yet modelValue is still written. The prefix is added on
        ' each call, so the dictionary must arrive with the unprefixed type.
        If (deviceInformation.ContainsKey("typeValue") AndAlso deviceInformation.ContainsKey("softwareVersionValue")) Then
            If Not (String.IsNullOrEmpty(deviceInformation("typeValue"))) Then
                Dim letterIdentifier = "P"
                If (deviceInformation("typeValue").Equals("434")) Then
                    letterIdentifier = "C"
                End If
                deviceInformation("typeValue") = letterIdentifier + deviceInformation("typeValue")
            End If
            deviceInformation("modelValue") = ConstructIEC103DeviceModel(deviceInformation("typeValue"), deviceInformation("softwareVersionValue"))
        End If
    End Sub

    Private Shared Function ConstructIEC103DeviceModel(ByVal deviceType As String, ByVal softwareVersion As String) As String
        ' Invariant culture keeps the joined "type-version" text independent of the user's locale.
        Return String.Format(System.Globalization.CultureInfo.InvariantCulture, "{0}-{1}", deviceType, softwareVersion)
    End Function

    Private Function ShowUsernameAndPasswordDialogCSEd3(ByVal warning As String, ByVal e As UsernameAndPasswordCSEd3EventArgs) As Boolean
        If (WindowManager.MainForm.InvokeRequired) Then
            Dim handler As New ShowUsernameAndPasswordDialogCSEd3Delegate(AddressOf ShowUsernameAndPasswordDialogCSEd3)
            Return CBool(WindowManager.MainForm.Invoke(handler, New Object() {warning, e}))
        Else
            Using dialog As New DeviceAuthenticationDialog(warning, e)
                If dialog.ShowDialog(WindowManager.MainForm) = DialogResult.OK Then
                    e.Password = dialog.Password.PadRight(e.MaxPasswordLength, " "c)
                    e.UserIndex = dialog.SelectedUserIndex
                    ' Unlike the Ed2 path, cancel here clears only the password and leaves
                    ' UserIndex and CurrentUsername as they were.
                    e.CurrentUsername = dialog.CurrentUsername
                    Return True
                Else
                    e.Password = String.Empty
                    Return False
                End If
            End Using
        End If
    End Function
    ''' <summary>
    ''' In the Ed3 mapping, modes 7 and 4 report a username-or-password error, and mode 8 means the
    ''' device refuses login for now.
    ''' </summary>
    Private Function GetWarningForCSEd3(ByVal e As PasswordEventArgs) As String
        Dim warning As String = Nothing
        Select Case e.AuthentMode
            Case &H0
                warning = " "
            Case &H2
                warning = My.Resources.InsufficientAccessRights
            Case &H7
                warning = My.Resources.ThePasswordOrUsernameYouHaveEnteredIsNotValid
            Case &H4
                warning = My.Resources.ThePasswordOrUsernameYouHaveEnteredIsNotValid
                If e.RemainingAttempts <> -1 Then
                    warning &= Environment.NewLine & String.Format(My.Resources.ThereAreXAttemptsRemaining, e.RemainingAttempts)
                End If
            Case &H8
                ' Each resource text gets a full stop and its own line.
                warning = String.Format("{0}." & Environment.NewLine & "{1}.", My.Resources.CannotLogInToTheDevice, My.Resources.PleaseTryLater)
            Case &H5
                warning = My.Resources.TheNumberOfAllowablePasswordAttemptsHasBeenReached & Environment.NewLine & String.Format(My.Resources.EntryOfPasswordsIsBlockedForXMinutes, e.BlockedMinutes)
            Case &H9
                warning = My.Resources.TheNumberOfAllowablePasswordAttemptsHasBeenReached & Environment.NewLine & My.Resources.EntryOfPasswordsIsBlockedForThisUser
        End Select
        Return warning
    End Function
#End Region

End Class
