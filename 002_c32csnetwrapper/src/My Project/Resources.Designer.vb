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
                    resourceMan = New Global.System.Resources.ResourceManager("c32cs_net_wrapper.Resources", GetType(Resources).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        Friend Property Culture() As Global.System.Globalization.CultureInfo

        Friend ReadOnly Property C32CS_DATA_ERR_ENG_ABORTED() As String
            Get
                Return ResourceManager.GetString("C32CS_DATA_ERR_ENG_ABORTED", Culture)
            End Get
        End Property

        Friend ReadOnly Property C32CS_DATA_ERR_ENG_FAILED_PARSING_FILE() As String
            Get
                Return ResourceManager.GetString("C32CS_DATA_ERR_ENG_FAILED_PARSING_FILE", Culture)
            End Get
        End Property

        Friend ReadOnly Property C32CS_DATA_ERR_ENG_FAILED_SAVING_FILE() As String
            Get
                Return ResourceManager.GetString("C32CS_DATA_ERR_ENG_FAILED_SAVING_FILE", Culture)
            End Get
        End Property

        Friend ReadOnly Property C32CS_DATA_ERR_ENG_GENERAL() As String
            Get
                Return ResourceManager.GetString("C32CS_DATA_ERR_ENG_GENERAL", Culture)
            End Get
        End Property

        Friend ReadOnly Property C32CS_DATA_ERR_ENG_NEED_PW() As String
            Get
                Return ResourceManager.GetString("C32CS_DATA_ERR_ENG_NEED_PW", Culture)
            End Get
        End Property

        Friend ReadOnly Property C32CS_DATA_ERR_ENG_NO_ACCESS() As String
            Get
                Return ResourceManager.GetString("C32CS_DATA_ERR_ENG_NO_ACCESS", Culture)
            End Get
        End Property

        Friend ReadOnly Property C32CS_DATA_ERR_ENG_NO_ERROR() As String
            Get
                Return ResourceManager.GetString("C32CS_DATA_ERR_ENG_NO_ERROR", Culture)
            End Get
        End Property

        Friend ReadOnly Property C32CS_DATA_ERR_ENG_NO_EVENTS() As String
            Get
                Return ResourceManager.GetString("C32CS_DATA_ERR_ENG_NO_EVENTS", Culture)
            End Get
        End Property

        Friend ReadOnly Property C32CS_DATA_ERR_ENG_NOT_RESETABLE() As String
            Get
                Return ResourceManager.GetString("C32CS_DATA_ERR_ENG_NOT_RESETABLE", Culture)
            End Get
        End Property

        Friend ReadOnly Property C32CS_DATA_ERR_ENG_NOT_SUPPORTED() As String
            Get
                Return ResourceManager.GetString("C32CS_DATA_ERR_ENG_NOT_SUPPORTED", Culture)
            End Get
        End Property

        Friend ReadOnly Property C32CS_DATA_ERR_ENG_REF_NOT_SUPPORTED() As String
            Get
                Return ResourceManager.GetString("C32CS_DATA_ERR_ENG_REF_NOT_SUPPORTED", Culture)
            End Get
        End Property

        Friend ReadOnly Property C32CS_DATA_ERR_ENG_TIME_SYNCH_FAILED() As String
            Get
                Return ResourceManager.GetString("C32CS_DATA_ERR_ENG_TIME_SYNCH_FAILED", Culture)
            End Get
        End Property

        Friend ReadOnly Property C32CS_DATA_ERR_ENG_VER_NOT_SUPPORTED() As String
            Get
                Return ResourceManager.GetString("C32CS_DATA_ERR_ENG_VER_NOT_SUPPORTED", Culture)
            End Get
        End Property

        Friend ReadOnly Property C32CS_DATA_ERR_FAILED_ADDR_CHANGE() As String
            Get
                Return ResourceManager.GetString("C32CS_DATA_ERR_FAILED_ADDR_CHANGE", Culture)
            End Get
        End Property

        Friend ReadOnly Property C32CS_DR_EXTRACTING_CFG() As String
            Get
                Return ResourceManager.GetString("C32CS_DR_EXTRACTING_CFG", Culture)
            End Get
        End Property

        Friend ReadOnly Property C32CS_DR_EXTRACTING_DAT() As String
            Get
                Return ResourceManager.GetString("C32CS_DR_EXTRACTING_DAT", Culture)
            End Get
        End Property

        Friend ReadOnly Property C32CS_ENG_BAD_MODEL_CONTINUE() As String
            Get
                Return ResourceManager.GetString("C32CS_ENG_BAD_MODEL_CONTINUE", Culture)
            End Get
        End Property

        Friend ReadOnly Property C32CS_ENG_BLK_XFER_ABORTED() As String
            Get
                Return ResourceManager.GetString("C32CS_ENG_BLK_XFER_ABORTED", Culture)
            End Get
        End Property

        Friend ReadOnly Property C32CS_ENG_BLK_XFER_FAILED_READING_MODEL_NUM() As String
            Get
                Return ResourceManager.GetString("C32CS_ENG_BLK_XFER_FAILED_READING_MODEL_NUM", Culture)
            End Get
        End Property

        Friend ReadOnly Property C32CS_ENG_BLK_XFER_FAILED_TO_DOWNLOAD() As String
            Get
                Return ResourceManager.GetString("C32CS_ENG_BLK_XFER_FAILED_TO_DOWNLOAD", Culture)
            End Get
        End Property

        Friend ReadOnly Property C32CS_ENG_BLK_XFER_FAILED_TO_FINALISE_TRANSFER() As String
            Get
                Return ResourceManager.GetString("C32CS_ENG_BLK_XFER_FAILED_TO_FINALISE_TRANSFER", Culture)
            End Get
        End Property

        Friend ReadOnly Property C32CS_ENG_BLK_XFER_FAILED_TO_INITIALISE() As String
            Get
                Return ResourceManager.GetString("C32CS_ENG_BLK_XFER_FAILED_TO_INITIALISE", Culture)
            End Get
        End Property

        Friend ReadOnly Property C32CS_ENG_BLK_XFER_FAILED_TO_PREPARE_FOR_DOWNLOAD() As String
            Get
                Return ResourceManager.GetString("C32CS_ENG_BLK_XFER_FAILED_TO_PREPARE_FOR_DOWNLOAD", Culture)
            End Get
        End Property

        Friend ReadOnly Property C32CS_ENG_BLK_XFER_FAILED_TO_PREPARE_FOR_UPLOAD() As String
            Get
                Return ResourceManager.GetString("C32CS_ENG_BLK_XFER_FAILED_TO_PREPARE_FOR_UPLOAD", Culture)
            End Get
        End Property

        Friend ReadOnly Property C32CS_ENG_BLK_XFER_FAILED_TO_READ_REF() As String
            Get
                Return ResourceManager.GetString("C32CS_ENG_BLK_XFER_FAILED_TO_READ_REF", Culture)
            End Get
        End Property

        Friend ReadOnly Property C32CS_ENG_BLK_XFER_FAILED_TO_READ_VER() As String
            Get
                Return ResourceManager.GetString("C32CS_ENG_BLK_XFER_FAILED_TO_READ_VER", Culture)
            End Get
        End Property

        Friend ReadOnly Property C32CS_ENG_BLK_XFER_FAILED_TO_SET_DOMAIN() As String
            Get
                Return ResourceManager.GetString("C32CS_ENG_BLK_XFER_FAILED_TO_SET_DOMAIN", Culture)
            End Get
        End Property

        Friend ReadOnly Property C32CS_ENG_BLK_XFER_FAILED_TO_SET_REF() As String
            Get
                Return ResourceManager.GetString("C32CS_ENG_BLK_XFER_FAILED_TO_SET_REF", Culture)
            End Get
        End Property

        Friend ReadOnly Property C32CS_ENG_BLK_XFER_FAILED_TO_SET_SUBDOMAIN() As String
            Get
                Return ResourceManager.GetString("C32CS_ENG_BLK_XFER_FAILED_TO_SET_SUBDOMAIN", Culture)
            End Get
        End Property

        Friend ReadOnly Property C32CS_ENG_BLK_XFER_FAILED_TO_SET_VER() As String
            Get
                Return ResourceManager.GetString("C32CS_ENG_BLK_XFER_FAILED_TO_SET_VER", Culture)
            End Get
        End Property

        Friend ReadOnly Property C32CS_ENG_BLK_XFER_FAILED_TO_UPLOAD() As String
            Get
                Return ResourceManager.GetString("C32CS_ENG_BLK_XFER_FAILED_TO_UPLOAD", Culture)
            End Get
        End Property

        Friend ReadOnly Property C32CS_ENG_BLK_XFER_NO_PROBS() As String
            Get
                Return ResourceManager.GetString("C32CS_ENG_BLK_XFER_NO_PROBS", Culture)
            End Get
        End Property

        Friend ReadOnly Property C32CS_ENG_BLK_XFER_UNKNOWN_TRANFSER_MODE() As String
            Get
                Return ResourceManager.GetString("C32CS_ENG_BLK_XFER_UNKNOWN_TRANFSER_MODE", Culture)
            End Get
        End Property

        Friend ReadOnly Property C32CS_ENG_FAILED_TO_INITIALISE() As String
            Get
                Return ResourceManager.GetString("C32CS_ENG_FAILED_TO_INITIALISE", Culture)
            End Get
        End Property

        Friend ReadOnly Property C32CS_ENG_FAILED_TO_OPEN_PORT() As String
            Get
                Return ResourceManager.GetString("C32CS_ENG_FAILED_TO_OPEN_PORT", Culture)
            End Get
        End Property

        Friend ReadOnly Property C32CS_ENG_MODEL_NOT_SUPPORTED_IN_BIN_FILE() As String
            Get
                Return ResourceManager.GetString("C32CS_ENG_MODEL_NOT_SUPPORTED_IN_BIN_FILE", Culture)
            End Get
        End Property

        Friend ReadOnly Property C32CS_ENG_SETTINGS_UPLOAD_FAILED() As String
            Get
                Return ResourceManager.GetString("C32CS_ENG_SETTINGS_UPLOAD_FAILED", Culture)
            End Get
        End Property

        Friend ReadOnly Property C32CS_ENG_SETTINGS_UPLOAD_OK() As String
            Get
                Return ResourceManager.GetString("C32CS_ENG_SETTINGS_UPLOAD_OK", Culture)
            End Get
        End Property

        Friend ReadOnly Property C32CS_ENG_SETTINGS_WARNINGS() As String
            Get
                Return ResourceManager.GetString("C32CS_ENG_SETTINGS_WARNINGS", Culture)
            End Get
        End Property
    End Module
End Namespace
