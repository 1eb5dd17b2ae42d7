Option Strict On
Option Explicit On

Namespace My.Resources

    ''' <summary>
    ''' The exporter's strings and icon (My/Resources.resx); an image the file doesn't hold is Nothing.
    ''' </summary>
    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager

        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If resourceMan Is Nothing Then
                    resourceMan = New Global.System.Resources.ResourceManager("SCL_Exporter.Resources", GetType(Resources).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        Friend Property Culture() As Global.System.Globalization.CultureInfo

        Friend ReadOnly Property about() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("about", Culture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Find() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Find", Culture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property ICDSelect() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("ICDSelect", Culture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property MelrovexSplashScreen() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("MelrovexSplashScreen", Culture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property SCL_App_icon() As Global.System.Drawing.Icon
            Get
                Return CType(ResourceManager.GetObject("SCL_App_icon", Culture), Global.System.Drawing.Icon)
            End Get
        End Property

        Friend ReadOnly Property DIALOG_CHANGE_ICD() As String
            Get
                Return ResourceManager.GetString("DIALOG_CHANGE_ICD", Culture)
            End Get
        End Property

        Friend ReadOnly Property DIALOG_IED_NOT_FOUND_IN_SCL() As String
            Get
                Return ResourceManager.GetString("DIALOG_IED_NOT_FOUND_IN_SCL", Culture)
            End Get
        End Property

        Friend ReadOnly Property DIALOG_LOG_MESSAGES() As String
            Get
                Return ResourceManager.GetString("DIALOG_LOG_MESSAGES", Culture)
            End Get
        End Property

        Friend ReadOnly Property DIALOG_SELECT_ICD() As String
            Get
                Return ResourceManager.GetString("DIALOG_SELECT_ICD", Culture)
            End Get
        End Property

        Friend ReadOnly Property DIALOG_SELECT_MCL() As String
            Get
                Return ResourceManager.GetString("DIALOG_SELECT_MCL", Culture)
            End Get
        End Property

        Friend ReadOnly Property DIALOG_SELECT_SCL_WITH_CLIENTLNS() As String
            Get
                Return ResourceManager.GetString("DIALOG_SELECT_SCL_WITH_CLIENTLNS", Culture)
            End Get
        End Property

        Friend ReadOnly Property DIALOG_SPECIFY_SCL() As String
            Get
                Return ResourceManager.GetString("DIALOG_SPECIFY_SCL", Culture)
            End Get
        End Property

        Friend ReadOnly Property LOG_INPUT_SCL_FILE() As String
            Get
                Return ResourceManager.GetString("LOG_INPUT_SCL_FILE", Culture)
            End Get
        End Property

        Friend ReadOnly Property LOG_OUTPUT_SCL_FILE() As String
            Get
                Return ResourceManager.GetString("LOG_OUTPUT_SCL_FILE", Culture)
            End Get
        End Property

        Friend ReadOnly Property LOG_SCL_EXPORT_STARTED() As String
            Get
                Return ResourceManager.GetString("LOG_SCL_EXPORT_STARTED", Culture)
            End Get
        End Property

        Friend ReadOnly Property STATUS_MAIN_EXPORT_MCL() As String
            Get
                Return ResourceManager.GetString("STATUS_MAIN_EXPORT_MCL", Culture)
            End Get
        End Property

        Friend ReadOnly Property STATUS_MAIN_TITLE() As String
            Get
                Return ResourceManager.GetString("STATUS_MAIN_TITLE", Culture)
            End Get
        End Property

        Friend ReadOnly Property SUB_STATUS_ERROR() As String
            Get
                Return ResourceManager.GetString("SUB_STATUS_ERROR", Culture)
            End Get
        End Property

        Friend ReadOnly Property SUB_STATUS_EXPORTING_COMMS() As String
            Get
                Return ResourceManager.GetString("SUB_STATUS_EXPORTING_COMMS", Culture)
            End Get
        End Property

        Friend ReadOnly Property SUB_STATUS_EXPORTING_CONF_DA() As String
            Get
                Return ResourceManager.GetString("SUB_STATUS_EXPORTING_CONF_DA", Culture)
            End Get
        End Property

        Friend ReadOnly Property SUB_STATUS_EXPORTING_DATASETS() As String
            Get
                Return ResourceManager.GetString("SUB_STATUS_EXPORTING_DATASETS", Culture)
            End Get
        End Property

        Friend ReadOnly Property SUB_STATUS_EXPORTING_EXTREF() As String
            Get
                Return ResourceManager.GetString("SUB_STATUS_EXPORTING_EXTREF", Culture)
            End Get
        End Property

        Friend ReadOnly Property SUB_STATUS_EXPORTING_IED_NAME() As String
            Get
                Return ResourceManager.GetString("SUB_STATUS_EXPORTING_IED_NAME", Culture)
            End Get
        End Property

        Friend ReadOnly Property SUB_STATUS_EXPORTING_PUBLISHING() As String
            Get
                Return ResourceManager.GetString("SUB_STATUS_EXPORTING_PUBLISHING", Culture)
            End Get
        End Property

        Friend ReadOnly Property SUB_STATUS_EXPORTING_RCB() As String
            Get
                Return ResourceManager.GetString("SUB_STATUS_EXPORTING_RCB", Culture)
            End Get
        End Property

        Friend ReadOnly Property SUB_STATUS_EXPORTING_SCL_HEADER() As String
            Get
                Return ResourceManager.GetString("SUB_STATUS_EXPORTING_SCL_HEADER", Culture)
            End Get
        End Property

        Friend ReadOnly Property SUB_STATUS_EXPORTING_SNTP() As String
            Get
                Return ResourceManager.GetString("SUB_STATUS_EXPORTING_SNTP", Culture)
            End Get
        End Property

        Friend ReadOnly Property SUB_STATUS_FINALISING() As String
            Get
                Return ResourceManager.GetString("SUB_STATUS_FINALISING", Culture)
            End Get
        End Property

        Friend ReadOnly Property SUB_STATUS_INITIALISING() As String
            Get
                Return ResourceManager.GetString("SUB_STATUS_INITIALISING", Culture)
            End Get
        End Property

        Friend ReadOnly Property TOOLTIP_TITLE() As String
            Get
                Return ResourceManager.GetString("TOOLTIP_TITLE", Culture)
            End Get
        End Property

    End Module
End Namespace
