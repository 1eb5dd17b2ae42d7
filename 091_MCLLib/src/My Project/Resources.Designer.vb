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
                    resourceMan = New Global.System.Resources.ResourceManager("MCLLib.Resources", GetType(Resources).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        Friend Property Culture() As Global.System.Globalization.CultureInfo

        Friend ReadOnly Property ERROR_BAD_EXTREF() As String
            Get
                Return ResourceManager.GetString("ERROR_BAD_EXTREF", Culture)
            End Get
        End Property

        Friend ReadOnly Property ERROR_DECODING_FAIL() As String
            Get
                Return ResourceManager.GetString("ERROR_DECODING_FAIL", Culture)
            End Get
        End Property

        Friend ReadOnly Property ERROR_ENCODING_FAIL() As String
            Get
                Return ResourceManager.GetString("ERROR_ENCODING_FAIL", Culture)
            End Get
        End Property

        Friend ReadOnly Property ERROR_HEADING() As String
            Get
                Return ResourceManager.GetString("ERROR_HEADING", Culture)
            End Get
        End Property

        Friend ReadOnly Property ERROR_MCL_VERSION_INCOMPATIBLE() As String
            Get
                Return ResourceManager.GetString("ERROR_MCL_VERSION_INCOMPATIBLE", Culture)
            End Get
        End Property

        Friend ReadOnly Property FOLLOWING_MAPPINGS_CLEARED() As String
            Get
                Return ResourceManager.GetString("FOLLOWING_MAPPINGS_CLEARED", Culture)
            End Get
        End Property

        Friend ReadOnly Property INVALID_EXTERNAL_BINDING_CONFIGURATION_DETECTED() As String
            Get
                Return ResourceManager.GetString("INVALID_EXTERNAL_BINDING_CONFIGURATION_DETECTED", Culture)
            End Get
        End Property

        Friend ReadOnly Property STATUS_CONF_DA() As String
            Get
                Return ResourceManager.GetString("STATUS_CONF_DA", Culture)
            End Get
        End Property

        Friend ReadOnly Property STATUS_CONTROL() As String
            Get
                Return ResourceManager.GetString("STATUS_CONTROL", Culture)
            End Get
        End Property

        Friend ReadOnly Property STATUS_DATASETS() As String
            Get
                Return ResourceManager.GetString("STATUS_DATASETS", Culture)
            End Get
        End Property

        Friend ReadOnly Property STATUS_ETHERNET_CONFIGURATION() As String
            Get
                Return ResourceManager.GetString("STATUS_ETHERNET_CONFIGURATION", Culture)
            End Get
        End Property

        Friend ReadOnly Property STATUS_ETHERNET_CONFIGURATION_2() As String
            Get
                Return ResourceManager.GetString("STATUS_ETHERNET_CONFIGURATION_2", Culture)
            End Get
        End Property

        Friend ReadOnly Property STATUS_EXTERNAL_BINDING() As String
            Get
                Return ResourceManager.GetString("STATUS_EXTERNAL_BINDING", Culture)
            End Get
        End Property

        Friend ReadOnly Property STATUS_FINALISING() As String
            Get
                Return ResourceManager.GetString("STATUS_FINALISING", Culture)
            End Get
        End Property

        Friend ReadOnly Property STATUS_IED_DETAILS() As String
            Get
                Return ResourceManager.GetString("STATUS_IED_DETAILS", Culture)
            End Get
        End Property

        Friend ReadOnly Property STATUS_MCL_HEADER() As String
            Get
                Return ResourceManager.GetString("STATUS_MCL_HEADER", Culture)
            End Get
        End Property

        Friend ReadOnly Property STATUS_PUBLISHING_CONFIGURATION() As String
            Get
                Return ResourceManager.GetString("STATUS_PUBLISHING_CONFIGURATION", Culture)
            End Get
        End Property

        Friend ReadOnly Property STATUS_RCB_CONFIG() As String
            Get
                Return ResourceManager.GetString("STATUS_RCB_CONFIG", Culture)
            End Get
        End Property

        Friend ReadOnly Property STATUS_SCL_HEADER() As String
            Get
                Return ResourceManager.GetString("STATUS_SCL_HEADER", Culture)
            End Get
        End Property

        Friend ReadOnly Property STATUS_SNTP_CONFIGURATION() As String
            Get
                Return ResourceManager.GetString("STATUS_SNTP_CONFIGURATION", Culture)
            End Get
        End Property

        Friend ReadOnly Property UPDATE_CONFDA_DISCARDED() As String
            Get
                Return ResourceManager.GetString("UPDATE_CONFDA_DISCARDED", Culture)
            End Get
        End Property

        Friend ReadOnly Property UPDATE_CTL_DISCARDED() As String
            Get
                Return ResourceManager.GetString("UPDATE_CTL_DISCARDED", Culture)
            End Get
        End Property

        Friend ReadOnly Property UPDATE_CTL_MODEL_DISCARDED() As String
            Get
                Return ResourceManager.GetString("UPDATE_CTL_MODEL_DISCARDED", Culture)
            End Get
        End Property

        Friend ReadOnly Property UPDATE_CTL_TIMEOUT_DISCARDED() As String
            Get
                Return ResourceManager.GetString("UPDATE_CTL_TIMEOUT_DISCARDED", Culture)
            End Get
        End Property

        Friend ReadOnly Property UPDATE_DATASET_ALL_LOST() As String
            Get
                Return ResourceManager.GetString("UPDATE_DATASET_ALL_LOST", Culture)
            End Get
        End Property

        Friend ReadOnly Property UPDATE_DATASET_DISCARDED() As String
            Get
                Return ResourceManager.GetString("UPDATE_DATASET_DISCARDED", Culture)
            End Get
        End Property

        Friend ReadOnly Property UPDATE_EXTREF_DISCARDED() As String
            Get
                Return ResourceManager.GetString("UPDATE_EXTREF_DISCARDED", Culture)
            End Get
        End Property

        Friend ReadOnly Property UPDATE_GOCB_DATSET_LOST() As String
            Get
                Return ResourceManager.GetString("UPDATE_GOCB_DATSET_LOST", Culture)
            End Get
        End Property

        Friend ReadOnly Property UPDATE_GOCB_DISCARDED() As String
            Get
                Return ResourceManager.GetString("UPDATE_GOCB_DISCARDED", Culture)
            End Get
        End Property

        Friend ReadOnly Property UPDATE_MEASDA_DISCARDED() As String
            Get
                Return ResourceManager.GetString("UPDATE_MEASDA_DISCARDED", Culture)
            End Get
        End Property

        Friend ReadOnly Property UPDATE_RCB_ALL_LOST() As String
            Get
                Return ResourceManager.GetString("UPDATE_RCB_ALL_LOST", Culture)
            End Get
        End Property

        Friend ReadOnly Property UPDATE_RCB_DISCARDED() As String
            Get
                Return ResourceManager.GetString("UPDATE_RCB_DISCARDED", Culture)
            End Get
        End Property

        Friend ReadOnly Property UPDATE_REPORT_TITLE_CID() As String
            Get
                Return ResourceManager.GetString("UPDATE_REPORT_TITLE_CID", Culture)
            End Get
        End Property

        Friend ReadOnly Property UPDATE_REPORT_TITLE_MCL() As String
            Get
                Return ResourceManager.GetString("UPDATE_REPORT_TITLE_MCL", Culture)
            End Get
        End Property

        Friend ReadOnly Property UPDATE_SNTP_SERVER_DISCARDED() As String
            Get
                Return ResourceManager.GetString("UPDATE_SNTP_SERVER_DISCARDED", Culture)
            End Get
        End Property

        Friend ReadOnly Property UPDATE_SNTP_TIME_SERVER_LOST() As String
            Get
                Return ResourceManager.GetString("UPDATE_SNTP_TIME_SERVER_LOST", Culture)
            End Get
        End Property

        Friend ReadOnly Property VALUE_MCB() As String
            Get
                Return ResourceManager.GetString("VALUE_MCB", Culture)
            End Get
        End Property

        Friend ReadOnly Property WARINING() As String
            Get
                Return ResourceManager.GetString("WARINING", Culture)
            End Get
        End Property
    End Module
End Namespace
