''' <summary>
''' Status codes returned by the library, with 0 (LAYER_OK) meaning success. Callers compare against
''' these fixed numbers, so renumbering a member changes what they see.
''' </summary>
Public Enum C32status
    '*******************************************************************
    '*  PARSER errors
    '*******************************************************************
    LAYER_P_REPLY_CODE = 17

    ''' <summary>
    ''' Parser errors 22 to 27 fill the gap after 17, and each number from 0 to 71 is used once.
    ''' </summary>
    LAYER_P_WRONG_SERIAL_NUMBER = 22
    LAYER_P_SAME_ADDRESS = 23
    LAYER_P_ADDRESS_ALREADY_EXIST = 24
    LAYER_P_OLD_ADDRESS_CANNOT_BE_FOUND = 25
    LAYER_P_ADDRESS_NOT_CHANGED = 26
    LAYER_P_ADDRESS_MAY_NOT_BE_SET = 27

    '*******************************************************************
    '*  COURIER MEANING errors
    '*******************************************************************
    LAYER_P_REPLY_ERR_NOCODE = &H111 'error code - in command message
    ''' <summary>
    ''' Each reply error is the reply code times 256 plus LAYER_P_REPLY_CODE (17, &amp;H11). For
    ''' example, &amp;H211 = 2 * 256 + 17 = 529, so the low byte of every reply error reads 17.
    ''' </summary>
    LAYER_P_REPLY_ERR_NODATA = &H211 'no such location
    LAYER_P_REPLY_ERR_NOACCESS = &H311 'no read/write access
    LAYER_P_REPLY_ERR_NOVERIFY = &H411 'cannot verify paramet. (new - in command SV)
    LAYER_P_REPLY_ERR_NOSETTINGS = &H511 'no valid setting (old - value out of range)
    LAYER_P_REPLY_ERR_NOPASSWORD = &H611 'Wrong password.  Message missing/invalid
    LAYER_P_REPLY_ERR_LOCAL = &H711 'Local-only command not permitted
    LAYER_P_REPLY_ERR_OKCHANGE = &H811 'In process of change - OK.
    LAYER_P_REPLY_ERR_NOCMD = &H911 'No Command in progress
    LAYER_P_REPLY_ERR_INVALIDCMD = &HA11 'Invalid command
    ''' <summary>
    ''' Listed out of order between &amp;HA11 and &amp;HB11. Only the hex value matters, not the
    ''' position.
    ''' </summary>
    LAYER_P_REPLY_ERR_INVALID_USERNAME = &HE11 'Invalid username
    LAYER_P_REPLY_ERR_PASSWORDBLOCKED = &HB11 'Access blocked - too many invalid attempts
    LAYER_P_REPLY_ERR_OKNOCOMPLIANCE = &HC11
    LAYER_P_REPLY_ERR_READPROTECTED = &HD11 'Read protected
    ''' <summary>
    ''' &amp;HFF11 = 65297, which is above the Short range of 32767, so the enum needs its default
    ''' Integer type.
    ''' </summary>
    LAYER_P_REPLY_ERR_GENERAL = &HFF11 'Other error

    '*******************************************************************
    '*  COMMUNICATION errors
    '*******************************************************************
    LAYER_OK = 0
    ''' <summary>
    ''' All plain status codes are below 256, so they cannot clash with the reply errors, which are
    ''' at least 529.
    ''' </summary>
    LAYER_OK_CHANGE = 1
    LAYER_S_BUSY_COUNTER = 2
    LAYER_B_SEND_BLOCK_NOT_RECEIVED = 3
    LAYER_B_SEND_BLOCK_REPEAT_OVERFLOW = 4
    LAYER_B_SEND_BLOCK_WRONG_ORDERING = 5
    LAYER_B_SEND_BLOCK_FOOTER_ERROR = 6
    LAYER_F_ANOTHER_FUNCTION_IN_PROGRESS = 7
    LAYER_L_COMM_ERROR = 8
    LAYER_P_PARSE_ERROR = 9
    LAYER_F_WRONG_PARAMETERS = 10
    LAYER_L_PORT_OPEN_ERROR = 11
    LAYER_L_PORT_PARA_ERROR = 12
    LAYER_L_NO_PORT_TO_CLOSE = 13
    LAYER_F_DATA_NOT_READY = 14
    LAYER_L_NO_OPENED_PORT = 15
    LAYER_F_DATA_ERROR = 16
    '*******************************************************************
    '*  RELAY DATA PROCESSING errors
    '*******************************************************************
    LAYER_CANCEL_OPERATION = 18

    LAYER_P_DIST_RECORD_NOT_AVAILABLE = 19
    LAYER_P_DIST_CONFIG_NOT_AVAILABLE = 20
    LAYER_P_DIST_RECORD_NOT_COMPRESSED = 21

    LAYER_F_NO_FUNCTION_TO_ABORT = 28
    LAYER_F_ABORT_ALREADY_IN_PROGRESS = 29

    LAYER_P_DIST_REC_NMB_OUT_OF_RANGE = 30
    LAYER_F_CANNOT_BE_SENT_TO_255 = 31                          '/* new in ver 5 */
    LAYER_P_DIST_COL_REF_FORMAT = 32                            '/* new in ver 5 */
    LAYER_P_DIST_CH_NAMES_RC = 33                               '/* new in ver 5 */
    LAYER_P_DIST_NO_CHANNELS_AVAIL = 34                         '/* new in ver 5 */
    LAYER_P_DIST_ANALOG_OFFSET_RC = 35                          '/* new in ver 5 */
    LAYER_P_DIST_ANALOG_OFFSET_ERR = 36                         '/* new in ver 5 */
    LAYER_P_DIST_ANALOG_SC_FACT_RC = 37                         '/* new in ver 5 */
    LAYER_P_DIST_ANALOG_SC_FACT_ERR = 38                        '/* new in ver 5 */
    LAYER_P_DIST_ANALOG_SC_UNIT_RC = 39                         '/* new in ver 5 */
    LAYER_P_DIST_ANALOG_SCEW_ERR = 40                           '/* new in ver 5 */
    LAYER_P_DIST_ANALOG_MIN_ERR = 41                            '/* new in ver 5 */
    LAYER_P_DIST_ANALOG_MAX_ERR = 42                            '/* new in ver 5 */
    LAYER_P_DIST_DIG_CH_NAMES_EXCEEDS_16 = 43                   '/* new in ver 5 */
    LAYER_P_DIST_REC_NMB_CELL_NOCODE = 44
    LAYER_P_DIST_REC_NMB_CELL_NODATA = 45

    '********************************************************************
    '*  TAPI ERROR
    '********************************************************************

    LAYER_TAPI_HANGING_UP = 46
    LAYER_TAPI_ACTIVE = 47
    LAYER_TAPI_NOT_ACTIVE = 48
    LAYER_TAPI_INIT_FAILED = 49
    LAYER_TAPI_LINE_NOT_EXIST = 50
    LAYER_TAPI_THE_LINE_IS_BUSY = 51
    LAYER_TAPI_LINE_WRONG_ADDRESS = 52
    LAYER_TAPI_LINE_CANNOT_MAKE_CALL = 53
    LAYER_TAPI_LINE_CANNOT_OPEN = 54
    LAYER_TAPI_LINE_SET_STATUS_MSG_ERR = 55
    LAYER_TAPI_LINE_GET_ADDRESS_STATUS_ERR = 56
    LAYER_TAPI_LINE_WRONG_CLASS = 57
    LAYER_TAPI_MAKE_CALL_NOT_ACCEPTED = 58
    LAYER_TAPI_MAKE_CALL_TIMEOUT = 59
    LAYER_TAPI_INVALID_COUNTRY = 60
    LAYER_TAPI_TRANSLATE_ADDRESS_ERROR = 61
    LAYER_TAPI_WAIT_FOR_CALL_STATE_ERROR = 62
    LAYER_TAPI_GET_CALL_STATUS_ERROR = 63
    LAYER_TAPI_WAIT_FOR_CALL_STATE_TIMEOUT = 64
    LAYER_TAPI_LINE_DIAL_NOT_ACCEPTED = 65
    LAYER_TAPI_DIAL_TIMEOUT = 66
    LAYER_TAPI_DIAL_ERROR = 67
    LAYER_TAPI_CONNECT_TIMEOUT = 68
    LAYER_TAPI_LINE_DISCONNECTED = 69
    LAYER_TAPI_CALL_PRIVILEGE_ERROR = 70
    LAYER_TAPI_ASYNCHRONOUS_OPERATION_ERROR = 71


    ''' <summary>
    ''' Codes 249 to 255 sit at the top of the byte range, apart from the 0 to 71 block, and new
    ''' codes must avoid both.
    ''' </summary>
    NO_DISTURBANCE_AVAILABLE = 249                                              '/* new in 260597 */
    DISTURBANCE_SAVED_NOT_EXTRACTED = 250
    RELAY_DISOBEYS_COURIER_SPEC = 251                                               'new in Ver. 4.00.02
    DECOMPRESSION_DIDNT_WORK = 252                                                  'new in Ver. 4.00.06
    MISSING_DECOMPRESSION_DLL = 253
    C32CS_PARM_ERROR = 254                                                          'new in Ver. 4.00.36
    ''' <summary>
    ''' 255 is the highest single-byte status code.
    ''' </summary>
    COM_ERROR = 255                                                                 '/*undefined in the ESI, but used in F32 */
End Enum
