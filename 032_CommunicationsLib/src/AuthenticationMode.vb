''' <summary>
''' Lists named states valued 0 through 9 in declaration order, so reordering changes their values.
''' </summary>
Public Enum AuthenticationMode
    Init
    OK
    Insufficient
    Invalid
    InvalidCyberSecurity
    BlockedTemporarilyCyberSecurity
    UnknownError
    InvalidUsername
    NoSettings
    BlockedPermanentlyCyberSecurity
End Enum
