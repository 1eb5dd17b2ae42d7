''' <summary>
''' Carries one authentication request to the dialog presenter. The mode, cyber-security flag,
''' blocked minutes, remaining attempts, maximum password length and device data are fixed at
''' construction and read-only. Password is the only writable value. The presenter fills it with the
''' space-padded entry after OK or with an empty string after cancel. The device data dictionary
''' reference is stored as passed, so the presenter's in-place rewrite of its type and model entries
''' is seen by whoever built the args.
''' </summary>
Public Class PasswordEventArgs
    Inherits System.EventArgs

    Private mAuthentMode As Integer

    Private mIsCyberSecurity As Boolean

    Private mBlockedMinutes As Integer

    Private mRemainingAttempts As Integer

    Private mMaxPasswordLength As Integer

    Public Property Password As String

    Private mDeviceData As Dictionary(Of String, String)

    Public Sub New(ByVal authenticationMode As Integer, ByVal deviceData As Dictionary(Of String, String), ByVal isCyberSecurity As Boolean, ByVal maxPasswordLength As Integer, ByVal blockedMinutes As Integer, ByVal remainingTries As Integer)
        mAuthentMode = authenticationMode
        mDeviceData = deviceData
        mIsCyberSecurity = isCyberSecurity
        mMaxPasswordLength = maxPasswordLength
        mBlockedMinutes = blockedMinutes
        mRemainingAttempts = remainingTries
    End Sub

    Public ReadOnly Property AuthentMode As Integer
        Get
            Return mAuthentMode
        End Get
    End Property

    Public ReadOnly Property IsCyberSecurity As Boolean
        Get
            Return mIsCyberSecurity
        End Get
    End Property

    Public ReadOnly Property BlockedMinutes As Integer
        Get
            Return mBlockedMinutes
        End Get
    End Property

    Public ReadOnly Property RemainingAttempts As Integer
        Get
            Return mRemainingAttempts
        End Get
    End Property

    Public ReadOnly Property MaxPasswordLength As Integer
        Get
            Return mMaxPasswordLength
        End Get
    End Property

    Public ReadOnly Property DeviceData As Dictionary(Of String, String)
        Get
            Return mDeviceData
        End Get
    End Property
End Class
