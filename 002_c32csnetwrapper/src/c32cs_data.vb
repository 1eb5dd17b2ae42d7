''' <summary>
''' What one Courier request hands back to its owner in the Response event: the engine's response
''' code, the data read (Nothing when none), and the request's own error number and text.
''' </summary>
Public Class c32cs_data
    Implements ICloneable

    Public Enum c32cs_data_ERROR
        ERR_OK
        ERR_GENERAL
        ERR_ABORTED
        ERR_ANOTHER_IN_PROGRESS
        ERR_NO_ACCESS
        ERR_NOT_SUPPORTED
        ERR_REFERENCE_NOT_SUPPORTED
        ERR_NOT_RESETABLE
        ERR_NO_EVENTS
        ERR_PASSWORD_MODE
        ERR_PASSWORD_REQUIRED
        ERR_READ_ACCESS_MODE
        ERR_ALREADY_UNLOCKED
        ERR_BLOCKED
        ERR_ADDR_CHANGE_FAILED
        ERR_TIME_SYNCH_FAILED
        ERR_BAD_FILE_FORMAT
        ERR_FILE_READ_IO
        ERR_COULD_NOT_SAVE
        ERR_SETTINGS_TRANSFER_WARNINGS
        ERR_UNSUPPORTED_MODEL
        ERR_VERSION_NOT_SUPPORTED
        W_MAKE_SUPPORTED_FAILED
    End Enum

    Public c32cs_response_code As Long
    Public Data As Object
    Public Error_number As c32cs_data_ERROR = c32cs_data_ERROR.ERR_OK
    Public Error_description As String = String.Empty

    Public Function Clone() As Object Implements ICloneable.Clone
        Return Me.MemberwiseClone()
    End Function

End Class
