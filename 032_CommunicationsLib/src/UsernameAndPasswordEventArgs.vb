''' <summary>
''' Adds a list of usernames and the index of the selected one to the password event arguments. The
''' constructor passes True as the base class's third argument and forwards its other values. The
''' caller's array is kept by reference, not copied, and UserIndex is not checked against its
''' bounds.
''' </summary>
Public Class UsernameAndPasswordEventArgs
    Inherits PasswordEventArgs

    Public Property UserIndex As Integer            'index of username
    Protected mAvailableUsernames() As String

    Public ReadOnly Property AvailableUsernames As String()
        Get
            Return Me.mAvailableUsernames
        End Get
    End Property

    Public Sub New(ByVal authenticationMode As Integer, deviceData As Dictionary(Of String, String), maxPasswordLength As Integer, availableUsernames() As String, currentUserIndex As Integer, blockedMinutes As Integer, remainingTries As Integer)
        MyBase.New(authenticationMode, deviceData, True, maxPasswordLength, blockedMinutes, remainingTries)
        mAvailableUsernames = availableUsernames
        Me.UserIndex = currentUserIndex
    End Sub

End Class
