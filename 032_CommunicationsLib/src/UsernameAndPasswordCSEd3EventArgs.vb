''' <summary>
''' Extends the username-and-password request with the extra login details a third-edition device
''' reports. These are the current username, maximum username length, an integer authentication mode
''' kept apart from the base AuthentMode, the failed-login count, the last login texts, and the
''' configuration and signature-key settings. The constructor forwards the enum mode, device data,
''' password length, usernames, blocking minutes and tries to the base, passing 0 for one base
''' argument. configDisabled and defaultPasswordAllowed arrive as strings and go through CBool, so
''' text that CBool cannot convert throws InvalidCastException. MaxUsernameLenght is stored as
''' String. The presenter writes CurrentUsername back after OK.
''' </summary>
Public Class UsernameAndPasswordCSEd3EventArgs
    Inherits UsernameAndPasswordEventArgs

#Region "Constructor"
    Public Sub New(ByVal authenticationMode As Global.CommunicationsLib.AuthenticationMode, ByVal deviceData As Dictionary(Of String, String), ByVal maxPasswordLength As Integer, ByVal availableUsernames As String(), ByVal currentUsername As String, ByVal maxUsernameLenght As Integer, ByVal blockedMinutes As Integer, ByVal remainingTries As Integer, ByVal authMode As Integer, ByVal failedLoginCnt As Integer, ByVal lastSuccessfulLogin As String, ByVal lastFailedLogin As String, ByVal configDisabled As String, ByVal defaultPasswordAllowed As String, ByVal signatureKeysSupport As Integer)
        MyBase.New(authenticationMode, deviceData, maxPasswordLength, availableUsernames, 0, blockedMinutes, remainingTries)
        Me.CurrentUsername = currentUsername
        Me.MaxUsernameLenght = maxUsernameLenght
        Me.AuthenticationMode = authMode
        Me.FailedLoginCnt = failedLoginCnt
        Me.LastSuccessfulLogin = lastSuccessfulLogin
        Me.LastFailedLogin = lastFailedLogin
        Me.ConfigDisabled = CBool(configDisabled)
        Me.DefaultPasswordAllowed = CBool(defaultPasswordAllowed)
        Me.SignatureKeysSupport = signatureKeysSupport
    End Sub
#End Region

#Region "Property"
    Public Property CurrentUsername() As String
    Public Property MaxUsernameLenght() As String
    Public Property AuthenticationMode() As Integer
    Public Property FailedLoginCnt() As Integer
    Public Property LastSuccessfulLogin() As String
    Public Property LastFailedLogin() As String
    Public Property ConfigDisabled() As Boolean
    Public Property DefaultPasswordAllowed() As Boolean
    Public Property SignatureKeysSupport() As Integer
#End Region

End Class
