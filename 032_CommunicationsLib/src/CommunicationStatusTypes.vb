''' <summary>
''' Status values reported by a device session. The authentication mode read from the device is
''' 0 or higher; NoValue marks that none was reported.
''' </summary>
Public Class CommunicationStatusTypes

    Public Enum eCsAuthenticationMode
        eCsAuthenticationModeNoValue = -1
    End Enum

End Class
