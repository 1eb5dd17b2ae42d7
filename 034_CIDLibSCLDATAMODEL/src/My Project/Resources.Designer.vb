Option Strict On
Option Explicit On

Namespace My.Resources

    '''<summary>
    '''  The library's strings (Resources.resx).
    '''</summary>
    <Global.Microsoft.VisualBasic.HideModuleNameAttribute()>
    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager

        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    resourceMan = New Global.System.Resources.ResourceManager("CIDLib.SCL_DATA_MODEL.Resources", GetType(Resources).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        Friend Property Culture() As Global.System.Globalization.CultureInfo

        Friend ReadOnly Property DO_YOU_WANT_TO_SEE_THE_REPORT() As String
            Get
                Return ResourceManager.GetString("DO_YOU_WANT_TO_SEE_THE_REPORT", Culture)
            End Get
        End Property

        Friend ReadOnly Property ERROR_COMP_DECOMP_FAILED() As String
            Get
                Return ResourceManager.GetString("ERROR_COMP_DECOMP_FAILED", Culture)
            End Get
        End Property

        Friend ReadOnly Property ERROR_IED_NAME_EMPTY() As String
            Get
                Return ResourceManager.GetString("ERROR_IED_NAME_EMPTY", Culture)
            End Get
        End Property

        Friend ReadOnly Property ERROR_IED_NAME_INVALID_CHAR() As String
            Get
                Return ResourceManager.GetString("ERROR_IED_NAME_INVALID_CHAR", Culture)
            End Get
        End Property

        Friend ReadOnly Property ERROR_IED_NAME_INVALID_START_CHAR() As String
            Get
                Return ResourceManager.GetString("ERROR_IED_NAME_INVALID_START_CHAR", Culture)
            End Get
        End Property

        Friend ReadOnly Property ERROR_IED_NAME_IS_TEMPLATE() As String
            Get
                Return ResourceManager.GetString("ERROR_IED_NAME_IS_TEMPLATE", Culture)
            End Get
        End Property

        Friend ReadOnly Property ERROR_IED_NAME_TOO_LONG() As String
            Get
                Return ResourceManager.GetString("ERROR_IED_NAME_TOO_LONG", Culture)
            End Get
        End Property

        Friend ReadOnly Property ERROR_SAVE_CID_PATH_EMPTY() As String
            Get
                Return ResourceManager.GetString("ERROR_SAVE_CID_PATH_EMPTY", Culture)
            End Get
        End Property

        Friend ReadOnly Property ERROR_SAVE_FAILED() As String
            Get
                Return ResourceManager.GetString("ERROR_SAVE_FAILED", Culture)
            End Get
        End Property

        Friend ReadOnly Property ERROR_SAVE_ICD_INVALID() As String
            Get
                Return ResourceManager.GetString("ERROR_SAVE_ICD_INVALID", Culture)
            End Get
        End Property

        Friend ReadOnly Property ERROR_SAVE_ICD_INVALID_EDITION() As String
            Get
                Return ResourceManager.GetString("ERROR_SAVE_ICD_INVALID_EDITION", Culture)
            End Get
        End Property

        Friend ReadOnly Property ERROR_SAVE_SCHEMA_INVALID() As String
            Get
                Return ResourceManager.GetString("ERROR_SAVE_SCHEMA_INVALID", Culture)
            End Get
        End Property

        Friend ReadOnly Property ERROR_SCL_ID_EMPTY() As String
            Get
                Return ResourceManager.GetString("ERROR_SCL_ID_EMPTY", Culture)
            End Get
        End Property

        Friend ReadOnly Property ERROR_SCL_ID_TOO_LONG() As String
            Get
                Return ResourceManager.GetString("ERROR_SCL_ID_TOO_LONG", Culture)
            End Get
        End Property

        Friend ReadOnly Property INREF_IS_MISSING_FOR_SOME_IND() As String
            Get
                Return ResourceManager.GetString("INREF_IS_MISSING_FOR_SOME_IND", Culture)
            End Get
        End Property

        Friend ReadOnly Property INREF_MISSING_FOR_THE_FOLLOWING_IND() As String
            Get
                Return ResourceManager.GetString("INREF_MISSING_FOR_THE_FOLLOWING_IND", Culture)
            End Get
        End Property

        Friend ReadOnly Property STATUS_CID_FILE_FOOTER() As String
            Get
                Return ResourceManager.GetString("STATUS_CID_FILE_FOOTER", Culture)
            End Get
        End Property

        Friend ReadOnly Property STATUS_CID_FILE_HEADER() As String
            Get
                Return ResourceManager.GetString("STATUS_CID_FILE_HEADER", Culture)
            End Get
        End Property

        Friend ReadOnly Property STATUS_COURIER_PROTOCOL_HEADER() As String
            Get
                Return ResourceManager.GetString("STATUS_COURIER_PROTOCOL_HEADER", Culture)
            End Get
        End Property

        Friend ReadOnly Property STATUS_DECODING() As String
            Get
                Return ResourceManager.GetString("STATUS_DECODING", Culture)
            End Get
        End Property

        Friend ReadOnly Property STATUS_DECOMPRESSING() As String
            Get
                Return ResourceManager.GetString("STATUS_DECOMPRESSING", Culture)
            End Get
        End Property

        Friend ReadOnly Property STATUS_ENCODING() As String
            Get
                Return ResourceManager.GetString("STATUS_ENCODING", Culture)
            End Get
        End Property

        Friend ReadOnly Property STATUS_EXPORTING_ANI() As String
            Get
                Return ResourceManager.GetString("STATUS_EXPORTING_ANI", Culture)
            End Get
        End Property

        Friend ReadOnly Property STATUS_EXPORTING_COMMS() As String
            Get
                Return ResourceManager.GetString("STATUS_EXPORTING_COMMS", Culture)
            End Get
        End Property

        Friend ReadOnly Property STATUS_EXPORTING_CONF_DA() As String
            Get
                Return ResourceManager.GetString("STATUS_EXPORTING_CONF_DA", Culture)
            End Get
        End Property

        Friend ReadOnly Property STATUS_EXPORTING_DATASETS() As String
            Get
                Return ResourceManager.GetString("STATUS_EXPORTING_DATASETS", Culture)
            End Get
        End Property

        Friend ReadOnly Property STATUS_EXPORTING_EXTREF() As String
            Get
                Return ResourceManager.GetString("STATUS_EXPORTING_EXTREF", Culture)
            End Get
        End Property

        Friend ReadOnly Property STATUS_EXPORTING_IED_NAME() As String
            Get
                Return ResourceManager.GetString("STATUS_EXPORTING_IED_NAME", Culture)
            End Get
        End Property

        Friend ReadOnly Property STATUS_EXPORTING_PUBLISHING() As String
            Get
                Return ResourceManager.GetString("STATUS_EXPORTING_PUBLISHING", Culture)
            End Get
        End Property

        Friend ReadOnly Property STATUS_EXPORTING_RCB() As String
            Get
                Return ResourceManager.GetString("STATUS_EXPORTING_RCB", Culture)
            End Get
        End Property

        Friend ReadOnly Property STATUS_EXPORTING_SCL_HEADER() As String
            Get
                Return ResourceManager.GetString("STATUS_EXPORTING_SCL_HEADER", Culture)
            End Get
        End Property

        Friend ReadOnly Property STATUS_EXPORTING_SNTP() As String
            Get
                Return ResourceManager.GetString("STATUS_EXPORTING_SNTP", Culture)
            End Get
        End Property

        Friend ReadOnly Property STATUS_EXPORTING_UNQCTRL() As String
            Get
                Return ResourceManager.GetString("STATUS_EXPORTING_UNQCTRL", Culture)
            End Get
        End Property

        Friend ReadOnly Property STATUS_EXPORTING_VI() As String
            Get
                Return ResourceManager.GetString("STATUS_EXPORTING_VI", Culture)
            End Get
        End Property

        Friend ReadOnly Property STATUS_GENERATING_FILE() As String
            Get
                Return ResourceManager.GetString("STATUS_GENERATING_FILE", Culture)
            End Get
        End Property

        Friend ReadOnly Property UNABLE_TO_PERFORM_EXTERNAL_BINDING_MAPPING() As String
            Get
                Return ResourceManager.GetString("UNABLE_TO_PERFORM_EXTERNAL_BINDING_MAPPING", Culture)
            End Get
        End Property

        Friend ReadOnly Property VALUE_COMPRESSION() As String
            Get
                Return ResourceManager.GetString("VALUE_COMPRESSION", Culture)
            End Get
        End Property

        Friend ReadOnly Property VALUE_DECOMPPRESSION() As String
            Get
                Return ResourceManager.GetString("VALUE_DECOMPPRESSION", Culture)
            End Get
        End Property

        Friend ReadOnly Property VALUE_SCL() As String
            Get
                Return ResourceManager.GetString("VALUE_SCL", Culture)
            End Get
        End Property

        Friend ReadOnly Property WARNING() As String
            Get
                Return ResourceManager.GetString("WARNING", Culture)
            End Get
        End Property
    End Module
End Namespace
