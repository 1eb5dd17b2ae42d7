''' <summary>
''' Three enums of plain integer constants: result codes 0 to 10 for a password request, then
''' maximum password and username lengths keyed by edition name.
''' </summary>
Public Enum CSErrorCodes
    GETPASSWORD_PASS_INIT = 0
    GETPASSWORD_PASS_OK = 1
    GETPASSWORD_PASS_INSUFFICIENT = 2
    GETPASSWORD_PASS_INVALID = 3
    GETPASSWORD_PASS_INVALID_CS = 4
    GETPASSWORD_PASS_BLOCKED_TEMPR_CS = 5
    GETPASSWORD_PASS_UNKNOWN_ERR = 6
    GETPASSWORD_PASS_INVALID_USERNAME = 7
    GETPASSWORD_PASS_NO_SETTINGS = 8
    GETPASSWORD_PASS_BLOCKED_PERMA_CS = 9
    GETPASSWORD_PASS_HASHING_FAIL = 10

End Enum

Public Enum CSPasswordLength 
MAX_COURIER_CSED3_NOSAT_PASSWORD_LENGTH = 16
    ''' <summary>
    ''' At 32, twice the 16 allowed by the other CSED3 entry and by CSED2; CSED1 allows 8.
    ''' </summary>
    MAX_COURIER_CSED3_SAT_PASSWORD_LENGTH = 32
    MAX_COURIER_CSED2_PASSWORD_LENGTH = 16
     MAX_COURIER_CSED1_PASSWORD_LENGTH = 8
    NO_COURIER_CS_PASSWORD_LENGTH = 4
End Enum
    Public Enum  CSUsernameLength
MAX_COURIER_CSED2_USERNAME_LENGTH = 16
    MAX_COURIER_CSED3_NOSAT_USERNAME_LENGTH = 16
    MAX_COURIER_CSED3_SAT_USERNAME_LENGTH = 16
    End Enum
