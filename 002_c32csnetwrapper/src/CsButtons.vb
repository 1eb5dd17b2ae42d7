''' <summary>
''' Result of a login step: 0 to continue, 1 when the user interface cancels.
''' </summary>
Public Enum CSButtons
    ''' <summary>
    ''' The standard Login Operation Success Value.
    ''' </summary>
    LOGINOPERATION_OK = 0
    ''' <summary>
    ''' Customer user interface cancels the operation.
    ''' </summary>
    LOGINOPERATION_CANCELED = 1
End Enum
