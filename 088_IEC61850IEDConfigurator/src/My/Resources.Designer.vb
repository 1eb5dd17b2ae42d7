Namespace My.Resources

    ''' <summary>
    ''' The configurator's strings and images (My/Resources.resx).
    ''' </summary>
    <Global.Microsoft.VisualBasic.HideModuleName()>
    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager

        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If resourceMan Is Nothing Then
                    resourceMan = New Global.System.Resources.ResourceManager("IEC61850_IED_Configurator.My.Resources", GetType(Resources).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        Friend Property Culture() As Global.System.Globalization.CultureInfo

        Friend ReadOnly Property CLOSING() As String
            Get
                Return ResourceManager.GetString("CLOSING", Culture)
            End Get
        End Property

        Friend ReadOnly Property ChangesInTheFileStructure() As String
            Get
                Return ResourceManager.GetString("ChangesInTheFileStructure", Culture)
            End Get
        End Property

        Friend ReadOnly Property DATASET_ATTR_COUNT_LABEL() As String
            Get
                Return ResourceManager.GetString("DATASET_ATTR_COUNT_LABEL", Culture)
            End Get
        End Property

        Friend ReadOnly Property DIALOG_BROWSE_SCHEMA() As String
            Get
                Return ResourceManager.GetString("DIALOG_BROWSE_SCHEMA", Culture)
            End Get
        End Property

        Friend ReadOnly Property DIALOG_SCHEMA_SELECTION() As String
            Get
                Return ResourceManager.GetString("DIALOG_SCHEMA_SELECTION", Culture)
            End Get
        End Property

        Friend ReadOnly Property DatasetSizeExceededTheLimit() As String
            Get
                Return ResourceManager.GetString("DatasetSizeExceededTheLimit", Culture)
            End Get
        End Property

        Friend ReadOnly Property ERROR_ATTR_LENGTH_INVALID() As String
            Get
                Return ResourceManager.GetString("ERROR_ATTR_LENGTH_INVALID", Culture)
            End Get
        End Property

        Friend ReadOnly Property ERROR_ATTR_PATTERN_MISMATCH() As String
            Get
                Return ResourceManager.GetString("ERROR_ATTR_PATTERN_MISMATCH", Culture)
            End Get
        End Property

        Friend ReadOnly Property ERROR_BAD_SCHEMA_DIR_NAME() As String
            Get
                Return ResourceManager.GetString("ERROR_BAD_SCHEMA_DIR_NAME", Culture)
            End Get
        End Property

        Friend ReadOnly Property ERROR_BIN_CID_CONV_FAILED() As String
            Get
                Return ResourceManager.GetString("ERROR_BIN_CID_CONV_FAILED", Culture)
            End Get
        End Property

        Friend ReadOnly Property ERROR_CB_ALREADY_EXISTS_IN_LN() As String
            Get
                Return ResourceManager.GetString("ERROR_CB_ALREADY_EXISTS_IN_LN", Culture)
            End Get
        End Property

        Friend ReadOnly Property ERROR_COMMS_OPTIONS_UNAVAILABLE() As String
            Get
                Return ResourceManager.GetString("ERROR_COMMS_OPTIONS_UNAVAILABLE", Culture)
            End Get
        End Property

        Friend ReadOnly Property ERROR_CONFIG_DATA_NOT_VALID() As String
            Get
                Return ResourceManager.GetString("ERROR_CONFIG_DATA_NOT_VALID", Culture)
            End Get
        End Property

        Friend ReadOnly Property ERROR_CONF_NOT_SAVED() As String
            Get
                Return ResourceManager.GetString("ERROR_CONF_NOT_SAVED", Culture)
            End Get
        End Property

        Friend ReadOnly Property ERROR_CONTINUE_DOWNLOAD() As String
            Get
                Return ResourceManager.GetString("ERROR_CONTINUE_DOWNLOAD", Culture)
            End Get
        End Property

        Friend ReadOnly Property ERROR_CONTROL_BLOCK_DATASET_TOO_LARGE() As String
            Get
                Return ResourceManager.GetString("ERROR_CONTROL_BLOCK_DATASET_TOO_LARGE", Culture)
            End Get
        End Property

        Friend ReadOnly Property ERROR_CORR_ICD_FILE_NOT_FOUND() As String
            Get
                Return ResourceManager.GetString("ERROR_CORR_ICD_FILE_NOT_FOUND", Culture)
            End Get
        End Property

        Friend ReadOnly Property ERROR_DATASET_ALREADY_EXISTS_IN_LN() As String
            Get
                Return ResourceManager.GetString("ERROR_DATASET_ALREADY_EXISTS_IN_LN", Culture)
            End Get
        End Property

        Friend ReadOnly Property ERROR_DATASET_NAME_INVALID() As String
            Get
                Return ResourceManager.GetString("ERROR_DATASET_NAME_INVALID", Culture)
            End Get
        End Property

        Friend ReadOnly Property ERROR_DATASET_NAME_TO_HPG() As String
            Get
                Return ResourceManager.GetString("ERROR_DATASET_NAME_TO_HPG", Culture)
            End Get
        End Property

        Friend ReadOnly Property ERROR_DWNL_ABORTED() As String
            Get
                Return ResourceManager.GetString("ERROR_DWNL_ABORTED", Culture)
            End Get
        End Property

        Friend ReadOnly Property ERROR_DWNL_FILE_PREP_FAILED() As String
            Get
                Return ResourceManager.GetString("ERROR_DWNL_FILE_PREP_FAILED", Culture)
            End Get
        End Property

        Friend ReadOnly Property ERROR_EXTREF_CAPABILITIES_DIFFER_FROM_TEMPLATE_FILE() As String
            Get
                Return ResourceManager.GetString("ERROR_EXTREF_CAPABILITIES_DIFFER_FROM_TEMPLATE_FILE", Culture)
            End Get
        End Property

        Friend ReadOnly Property ERROR_FATAL_CANT_MERGE_SCL_BANK() As String
            Get
                Return ResourceManager.GetString("ERROR_FATAL_CANT_MERGE_SCL_BANK", Culture)
            End Get
        End Property

        Friend ReadOnly Property ERROR_FATAL_DOWNLOADING() As String
            Get
                Return ResourceManager.GetString("ERROR_FATAL_DOWNLOADING", Culture)
            End Get
        End Property

        Friend ReadOnly Property ERROR_FATAL_ERROR_FOR_FILE_ACCESS() As String
            Get
                Return ResourceManager.GetString("ERROR_FATAL_ERROR_FOR_FILE_ACCESS", Culture)
            End Get
        End Property

        Friend ReadOnly Property ERROR_FATAL_IID_EXPORT() As String
            Get
                Return ResourceManager.GetString("ERROR_FATAL_IID_EXPORT", Culture)
            End Get
        End Property

        Friend ReadOnly Property ERROR_FATAL_NEW_CONFIGURATION() As String
            Get
                Return ResourceManager.GetString("ERROR_FATAL_NEW_CONFIGURATION", Culture)
            End Get
        End Property

        Friend ReadOnly Property ERROR_FATAL_NO_COMMS_ON_RESTART() As String
            Get
                Return ResourceManager.GetString("ERROR_FATAL_NO_COMMS_ON_RESTART", Culture)
            End Get
        End Property

        Friend ReadOnly Property ERROR_FATAL_OPENING_EDITOR_FROM_CCID() As String
            Get
                Return ResourceManager.GetString("ERROR_FATAL_OPENING_EDITOR_FROM_CCID", Culture)
            End Get
        End Property

        Friend ReadOnly Property ERROR_FATAL_OPENING_EDITOR_FROM_ICD() As String
            Get
                Return ResourceManager.GetString("ERROR_FATAL_OPENING_EDITOR_FROM_ICD", Culture)
            End Get
        End Property

        Friend ReadOnly Property ERROR_FATAL_OPENING_EDITOR_FROM_MCL() As String
            Get
                Return ResourceManager.GetString("ERROR_FATAL_OPENING_EDITOR_FROM_MCL", Culture)
            End Get
        End Property

        Friend ReadOnly Property ERROR_FATAL_OPENING_EDITOR_FROM_SCD() As String
            Get
                Return ResourceManager.GetString("ERROR_FATAL_OPENING_EDITOR_FROM_SCD", Culture)
            End Get
        End Property

        Friend ReadOnly Property ERROR_FATAL_OPENING_SCL_VIEWER() As String
            Get
                Return ResourceManager.GetString("ERROR_FATAL_OPENING_SCL_VIEWER", Culture)
            End Get
        End Property

        Friend ReadOnly Property ERROR_FATAL_OPEN_CONFIGURED_SCL() As String
            Get
                Return ResourceManager.GetString("ERROR_FATAL_OPEN_CONFIGURED_SCL", Culture)
            End Get
        End Property

        Friend ReadOnly Property ERROR_FATAL_OPEN_MCL_FILE() As String
            Get
                Return ResourceManager.GetString("ERROR_FATAL_OPEN_MCL_FILE", Culture)
            End Get
        End Property

        Friend ReadOnly Property ERROR_FATAL_OPEN_UNCONFIGURED_SCL() As String
            Get
                Return ResourceManager.GetString("ERROR_FATAL_OPEN_UNCONFIGURED_SCL", Culture)
            End Get
        End Property

        Friend ReadOnly Property ERROR_FATAL_QUAL_QUICKPICK_FAIL() As String
            Get
                Return ResourceManager.GetString("ERROR_FATAL_QUAL_QUICKPICK_FAIL", Culture)
            End Get
        End Property

        Friend ReadOnly Property ERROR_FATAL_SAVING_CONFIGURATION() As String
            Get
                Return ResourceManager.GetString("ERROR_FATAL_SAVING_CONFIGURATION", Culture)
            End Get
        End Property

        Friend ReadOnly Property ERROR_FATAL_UPLOADING() As String
            Get
                Return ResourceManager.GetString("ERROR_FATAL_UPLOADING", Culture)
            End Get
        End Property

        Friend ReadOnly Property ERROR_FATAL_VALIDATING_CONFIGURATION() As String
            Get
                Return ResourceManager.GetString("ERROR_FATAL_VALIDATING_CONFIGURATION", Culture)
            End Get
        End Property

        Friend ReadOnly Property ERROR_FCDA_MAX_ATTRIBUTES() As String
            Get
                Return ResourceManager.GetString("ERROR_FCDA_MAX_ATTRIBUTES", Culture)
            End Get
        End Property

        Friend ReadOnly Property ERROR_FILE_CREATION_FAILED() As String
            Get
                Return ResourceManager.GetString("ERROR_FILE_CREATION_FAILED", Culture)
            End Get
        End Property

        Friend ReadOnly Property ERROR_FILE_NOT_EXIST() As String
            Get
                Return ResourceManager.GetString("ERROR_FILE_NOT_EXIST", Culture)
            End Get
        End Property

        Friend ReadOnly Property ERROR_GOOSE_PICK_MCL_NOT_ALLOWED() As String
            Get
                Return ResourceManager.GetString("ERROR_GOOSE_PICK_MCL_NOT_ALLOWED", Culture)
            End Get
        End Property

        Friend ReadOnly Property ERROR_HELP_NOT_AVAILABLE() As String
            Get
                Return ResourceManager.GetString("ERROR_HELP_NOT_AVAILABLE", Culture)
            End Get
        End Property

        Friend ReadOnly Property ERROR_INCOMPATIABLE_ICD_FILE() As String
            Get
                Return ResourceManager.GetString("ERROR_INCOMPATIABLE_ICD_FILE", Culture)
            End Get
        End Property

        Friend ReadOnly Property ERROR_INCORRECT_PRIVILEGES() As String
            Get
                Return ResourceManager.GetString("ERROR_INCORRECT_PRIVILEGES", Culture)
            End Get
        End Property

        Friend ReadOnly Property ERROR_INVALID_EDITION() As String
            Get
                Return ResourceManager.GetString("ERROR_INVALID_EDITION", Culture)
            End Get
        End Property

        Friend ReadOnly Property ERROR_INVALID_REFERENCE() As String
            Get
                Return ResourceManager.GetString("ERROR_INVALID_REFERENCE", Culture)
            End Get
        End Property

        Friend ReadOnly Property ERROR_LOGOFF_FAILED() As String
            Get
                Return ResourceManager.GetString("ERROR_LOGOFF_FAILED", Culture)
            End Get
        End Property

        Friend ReadOnly Property ERROR_MEASUREMENTS_MISSING_DEADBAND() As String
            Get
                Return ResourceManager.GetString("ERROR_MEASUREMENTS_MISSING_DEADBAND", Culture)
            End Get
        End Property

        Friend ReadOnly Property ERROR_NO_SCHEMA_FILES_FOUND() As String
            Get
                Return ResourceManager.GetString("ERROR_NO_SCHEMA_FILES_FOUND", Culture)
            End Get
        End Property

        Friend ReadOnly Property ERROR_OPERATION_TERMINATED() As String
            Get
                Return ResourceManager.GetString("ERROR_OPERATION_TERMINATED", Culture)
            End Get
        End Property

        Friend ReadOnly Property ERROR_PRE_CONF_GOOSE_DATASET_DEL() As String
            Get
                Return ResourceManager.GetString("ERROR_PRE_CONF_GOOSE_DATASET_DEL", Culture)
            End Get
        End Property

        Friend ReadOnly Property ERROR_PROBLEM_WITH_MERGING_CAPABILITIES() As String
            Get
                Return ResourceManager.GetString("ERROR_PROBLEM_WITH_MERGING_CAPABILITIES", Culture)
            End Get
        End Property

        Friend ReadOnly Property ERROR_PUBLISHING_CAPABILITIES_DIFFER_FROM_TEMPLATE_FILE() As String
            Get
                Return ResourceManager.GetString("ERROR_PUBLISHING_CAPABILITIES_DIFFER_FROM_TEMPLATE_FILE", Culture)
            End Get
        End Property

        Friend ReadOnly Property ERROR_RCB_CAPABILITIES_DIFFER_FROM_TEMPLATE_FILE() As String
            Get
                Return ResourceManager.GetString("ERROR_RCB_CAPABILITIES_DIFFER_FROM_TEMPLATE_FILE", Culture)
            End Get
        End Property

        Friend ReadOnly Property ERROR_RCB_NAME_DUPLICATE() As String
            Get
                Return ResourceManager.GetString("ERROR_RCB_NAME_DUPLICATE", Culture)
            End Get
        End Property

        Friend ReadOnly Property ERROR_RCB_NAME_INVALID() As String
            Get
                Return ResourceManager.GetString("ERROR_RCB_NAME_INVALID", Culture)
            End Get
        End Property

        Friend ReadOnly Property ERROR_RCB_NAME_LENGTH_INCORRECT() As String
            Get
                Return ResourceManager.GetString("ERROR_RCB_NAME_LENGTH_INCORRECT", Culture)
            End Get
        End Property

        Friend ReadOnly Property ERROR_RCB_REPORTID_NULL() As String
            Get
                Return ResourceManager.GetString("ERROR_RCB_REPORTID_NULL", Culture)
            End Get
        End Property

        Friend ReadOnly Property ERROR_RCB_REPORTID_TOO_LONG() As String
            Get
                Return ResourceManager.GetString("ERROR_RCB_REPORTID_TOO_LONG", Culture)
            End Get
        End Property

        Friend ReadOnly Property ERROR_SCHEMA_ALREADY_INSTALLED() As String
            Get
                Return ResourceManager.GetString("ERROR_SCHEMA_ALREADY_INSTALLED", Culture)
            End Get
        End Property

        Friend ReadOnly Property ERROR_SNTP_CAPABILITIES_DIFFER_FROM_TEMPLATE_FILE() As String
            Get
                Return ResourceManager.GetString("ERROR_SNTP_CAPABILITIES_DIFFER_FROM_TEMPLATE_FILE", Culture)
            End Get
        End Property

        Friend ReadOnly Property ERROR_STRING() As String
            Get
                Return ResourceManager.GetString("ERROR_STRING", Culture)
            End Get
        End Property

        Friend ReadOnly Property ERROR_UNSUPPORTED_DEVICE() As String
            Get
                Return ResourceManager.GetString("ERROR_UNSUPPORTED_DEVICE", Culture)
            End Get
        End Property

        Friend ReadOnly Property ERROR_UNSUPPORTED_FILE() As String
            Get
                Return ResourceManager.GetString("ERROR_UNSUPPORTED_FILE", Culture)
            End Get
        End Property

        Friend ReadOnly Property ERROR_UPDATING_TEMPLATE() As String
            Get
                Return ResourceManager.GetString("ERROR_UPDATING_TEMPLATE", Culture)
            End Get
        End Property

        Friend ReadOnly Property ERROR_VALIDATION_ERROR() As String
            Get
                Return ResourceManager.GetString("ERROR_VALIDATION_ERROR", Culture)
            End Get
        End Property

        Friend ReadOnly Property EXPORT_CONFIG_ED2() As String
            Get
                Return ResourceManager.GetString("EXPORT_CONFIG_ED2", Culture)
            End Get
        End Property

        Friend ReadOnly Property ExportConfigurationAborted() As String
            Get
                Return ResourceManager.GetString("ExportConfigurationAborted", Culture)
            End Get
        End Property

        Friend ReadOnly Property ExportConfigurationSummaryAborted() As String
            Get
                Return ResourceManager.GetString("ExportConfigurationSummaryAborted", Culture)
            End Get
        End Property

        Friend ReadOnly Property FILETYPE_ALL_FILES() As String
            Get
                Return ResourceManager.GetString("FILETYPE_ALL_FILES", Culture)
            End Get
        End Property

        Friend ReadOnly Property FILETYPE_BIN() As String
            Get
                Return ResourceManager.GetString("FILETYPE_BIN", Culture)
            End Get
        End Property

        Friend ReadOnly Property FILETYPE_CID() As String
            Get
                Return ResourceManager.GetString("FILETYPE_CID", Culture)
            End Get
        End Property

        Friend ReadOnly Property FILETYPE_ICD() As String
            Get
                Return ResourceManager.GetString("FILETYPE_ICD", Culture)
            End Get
        End Property

        Friend ReadOnly Property FILETYPE_IID() As String
            Get
                Return ResourceManager.GetString("FILETYPE_IID", Culture)
            End Get
        End Property

        Friend ReadOnly Property FILETYPE_MCB() As String
            Get
                Return ResourceManager.GetString("FILETYPE_MCB", Culture)
            End Get
        End Property

        Friend ReadOnly Property FILETYPE_RTF() As String
            Get
                Return ResourceManager.GetString("FILETYPE_RTF", Culture)
            End Get
        End Property

        Friend ReadOnly Property FILETYPE_SCD() As String
            Get
                Return ResourceManager.GetString("FILETYPE_SCD", Culture)
            End Get
        End Property

        Friend ReadOnly Property FILETYPE_TXT() As String
            Get
                Return ResourceManager.GetString("FILETYPE_TXT", Culture)
            End Get
        End Property

        Friend ReadOnly Property FILETYPE_XML() As String
            Get
                Return ResourceManager.GetString("FILETYPE_XML", Culture)
            End Get
        End Property

        Friend ReadOnly Property GCBCanBePublishedOnOneInterfaceOnly() As String
            Get
                Return ResourceManager.GetString("GCBCanBePublishedOnOneInterfaceOnly", Culture)
            End Get
        End Property

        Friend ReadOnly Property HelpFile() As String
            Get
                Return ResourceManager.GetString("HelpFile", Culture)
            End Get
        End Property

        Friend ReadOnly Property IEC_EDITION_1() As String
            Get
                Return ResourceManager.GetString("IEC_EDITION_1", Culture)
            End Get
        End Property

        Friend ReadOnly Property IEC_EDITION_2() As String
            Get
                Return ResourceManager.GetString("IEC_EDITION_2", Culture)
            End Get
        End Property

        Friend ReadOnly Property IPAddressesAreInTheSameSubnetwork() As String
            Get
                Return ResourceManager.GetString("IPAddressesAreInTheSameSubnetwork", Culture)
            End Get
        End Property

        Friend ReadOnly Property IPAddressesAreTheSame() As String
            Get
                Return ResourceManager.GetString("IPAddressesAreTheSame", Culture)
            End Get
        End Property

        Friend ReadOnly Property IS_MISSING() As String
            Get
                Return ResourceManager.GetString("IS_MISSING", Culture)
            End Get
        End Property

        Friend ReadOnly Property IfFitted() As String
            Get
                Return ResourceManager.GetString("IfFitted", Culture)
            End Get
        End Property

        Friend ReadOnly Property Interface1CanBeUsedToConfigure() As String
            Get
                Return ResourceManager.GetString("Interface1CanBeUsedToConfigure", Culture)
            End Get
        End Property

        Friend ReadOnly Property Interface2CanBeUsedToConfigure() As String
            Get
                Return ResourceManager.GetString("Interface2CanBeUsedToConfigure", Culture)
            End Get
        End Property

        Friend ReadOnly Property InvalidDatasetsForProcessBusGCBs() As String
            Get
                Return ResourceManager.GetString("InvalidDatasetsForProcessBusGCBs", Culture)
            End Get
        End Property

        Friend ReadOnly Property LANG_CHANGE_SO_RESTART() As String
            Get
                Return ResourceManager.GetString("LANG_CHANGE_SO_RESTART", Culture)
            End Get
        End Property

        Friend ReadOnly Property MERGE_CONFIGURATION_TITLE() As String
            Get
                Return ResourceManager.GetString("MERGE_CONFIGURATION_TITLE", Culture)
            End Get
        End Property

        Friend ReadOnly Property MESSAGE_CONTACT_FILE_AUTHOR() As String
            Get
                Return ResourceManager.GetString("MESSAGE_CONTACT_FILE_AUTHOR", Culture)
            End Get
        End Property

        Friend ReadOnly Property MSGBOX_ALWAYS_MAKE_DOWNLOADED_CONFIG_ACTIVE() As String
            Get
                Return ResourceManager.GetString("MSGBOX_ALWAYS_MAKE_DOWNLOADED_CONFIG_ACTIVE", Culture)
            End Get
        End Property

        Friend ReadOnly Property MSGBOX_ALWAYS_RESTRICTED_EDITING_WHEN_NO_TEMPLATE_FOUND() As String
            Get
                Return ResourceManager.GetString("MSGBOX_ALWAYS_RESTRICTED_EDITING_WHEN_NO_TEMPLATE_FOUND", Culture)
            End Get
        End Property

        Friend ReadOnly Property MSGBOX_ASSIGN_EXTREF() As String
            Get
                Return ResourceManager.GetString("MSGBOX_ASSIGN_EXTREF", Culture)
            End Get
        End Property

        Friend ReadOnly Property MSGBOX_AUTO_SAVE() As String
            Get
                Return ResourceManager.GetString("MSGBOX_AUTO_SAVE", Culture)
            End Get
        End Property

        Friend ReadOnly Property MSGBOX_CLEAR_ALL_BINDINGS() As String
            Get
                Return ResourceManager.GetString("MSGBOX_CLEAR_ALL_BINDINGS", Culture)
            End Get
        End Property

        Friend ReadOnly Property MSGBOX_CLEAR_ALL_ORDRUN() As String
            Get
                Return ResourceManager.GetString("MSGBOX_CLEAR_ALL_ORDRUN", Culture)
            End Get
        End Property

        Friend ReadOnly Property MSGBOX_CLEAR_ALL_PUBLISHERS() As String
            Get
                Return ResourceManager.GetString("MSGBOX_CLEAR_ALL_PUBLISHERS", Culture)
            End Get
        End Property

        Friend ReadOnly Property MSGBOX_CLIENTS_EXCEED_INSTANCES() As String
            Get
                Return ResourceManager.GetString("MSGBOX_CLIENTS_EXCEED_INSTANCES", Culture)
            End Get
        End Property

        Friend ReadOnly Property MSGBOX_COPY_CLIENTLNS() As String
            Get
                Return ResourceManager.GetString("MSGBOX_COPY_CLIENTLNS", Culture)
            End Get
        End Property

        Friend ReadOnly Property MSGBOX_DELETE_DATASET() As String
            Get
                Return ResourceManager.GetString("MSGBOX_DELETE_DATASET", Culture)
            End Get
        End Property

        Friend ReadOnly Property MSGBOX_DELETE_DATASETS() As String
            Get
                Return ResourceManager.GetString("MSGBOX_DELETE_DATASETS", Culture)
            End Get
        End Property

        Friend ReadOnly Property MSGBOX_DELETE_DATASET_FCDA() As String
            Get
                Return ResourceManager.GetString("MSGBOX_DELETE_DATASET_FCDA", Culture)
            End Get
        End Property

        Friend ReadOnly Property MSGBOX_DEVICE_REQ_RESTART() As String
            Get
                Return ResourceManager.GetString("MSGBOX_DEVICE_REQ_RESTART", Culture)
            End Get
        End Property

        Friend ReadOnly Property MSGBOX_DIDNT_MERGE_SCL_BANK() As String
            Get
                Return ResourceManager.GetString("MSGBOX_DIDNT_MERGE_SCL_BANK", Culture)
            End Get
        End Property

        Friend ReadOnly Property MSGBOX_DO_NOT_SHOW_AGAIN() As String
            Get
                Return ResourceManager.GetString("MSGBOX_DO_NOT_SHOW_AGAIN", Culture)
            End Get
        End Property

        Friend ReadOnly Property MSGBOX_EXCEPTION() As String
            Get
                Return ResourceManager.GetString("MSGBOX_EXCEPTION", Culture)
            End Get
        End Property

        Friend ReadOnly Property MSGBOX_EXPORT_CONF_FAILURE() As String
            Get
                Return ResourceManager.GetString("MSGBOX_EXPORT_CONF_FAILURE", Culture)
            End Get
        End Property

        Friend ReadOnly Property MSGBOX_EXPORT_CONF_SUCCESS() As String
            Get
                Return ResourceManager.GetString("MSGBOX_EXPORT_CONF_SUCCESS", Culture)
            End Get
        End Property

        Friend ReadOnly Property MSGBOX_FILE_ALREADY_OPEN() As String
            Get
                Return ResourceManager.GetString("MSGBOX_FILE_ALREADY_OPEN", Culture)
            End Get
        End Property

        Friend ReadOnly Property MSGBOX_MAKE_DOWNLOADED_CONFIG_ACTIVE() As String
            Get
                Return ResourceManager.GetString("MSGBOX_MAKE_DOWNLOADED_CONFIG_ACTIVE", Culture)
            End Get
        End Property

        Friend ReadOnly Property MSGBOX_MCL_VER_NOT_COMPATIBLE() As String
            Get
                Return ResourceManager.GetString("MSGBOX_MCL_VER_NOT_COMPATIBLE", Culture)
            End Get
        End Property

        Friend ReadOnly Property MSGBOX_NOSAVE_AS_IEDNAME_TEMPLATE() As String
            Get
                Return ResourceManager.GetString("MSGBOX_NOSAVE_AS_IEDNAME_TEMPLATE", Culture)
            End Get
        End Property

        Friend ReadOnly Property MSGBOX_OPEN_FOR_RESTRICTED_EDITING() As String
            Get
                Return ResourceManager.GetString("MSGBOX_OPEN_FOR_RESTRICTED_EDITING", Culture)
            End Get
        End Property

        Friend ReadOnly Property MSGBOX_PREVENT_SCHEMA_CHECK() As String
            Get
                Return ResourceManager.GetString("MSGBOX_PREVENT_SCHEMA_CHECK", Culture)
            End Get
        End Property

        Friend ReadOnly Property MSGBOX_QUICKPICK_FROM_MCL_DIALOGS() As String
            Get
                Return ResourceManager.GetString("MSGBOX_QUICKPICK_FROM_MCL_DIALOGS", Culture)
            End Get
        End Property

        Friend ReadOnly Property MSGBOX_RESTART_IED_Q() As String
            Get
                Return ResourceManager.GetString("MSGBOX_RESTART_IED_Q", Culture)
            End Get
        End Property

        Friend ReadOnly Property MSGBOX_SAVE_CHANGES() As String
            Get
                Return ResourceManager.GetString("MSGBOX_SAVE_CHANGES", Culture)
            End Get
        End Property

        Friend ReadOnly Property MSGBOX_UNMAP_ALL_BINDINGS() As String
            Get
                Return ResourceManager.GetString("MSGBOX_UNMAP_ALL_BINDINGS", Culture)
            End Get
        End Property

        Friend ReadOnly Property MSGBOX_UPDATE_WARNING_CID() As String
            Get
                Return ResourceManager.GetString("MSGBOX_UPDATE_WARNING_CID", Culture)
            End Get
        End Property

        Friend ReadOnly Property MSGBOX_UPDATE_WARNING_MCL() As String
            Get
                Return ResourceManager.GetString("MSGBOX_UPDATE_WARNING_MCL", Culture)
            End Get
        End Property

        Friend ReadOnly Property MSGBOX_WISH_TO_CONTINUE() As String
            Get
                Return ResourceManager.GetString("MSGBOX_WISH_TO_CONTINUE", Culture)
            End Get
        End Property

        Friend ReadOnly Property NOT_AVAILABLE() As String
            Get
                Return ResourceManager.GetString("NOT_AVAILABLE", Culture)
            End Get
        End Property

        Friend ReadOnly Property NoPortAssignmentsPredefined() As String
            Get
                Return ResourceManager.GetString("NoPortAssignmentsPredefined", Culture)
            End Get
        End Property

        Friend ReadOnly Property NoVLANsPredefined() As String
            Get
                Return ResourceManager.GetString("NoVLANsPredefined", Culture)
            End Get
        End Property

        Friend ReadOnly Property NumberOfInstancesExceedsNumberOfClientEntries() As String
            Get
                Return ResourceManager.GetString("NumberOfInstancesExceedsNumberOfClientEntries", Culture)
            End Get
        End Property

        Friend ReadOnly Property PRODUCT_NAME() As String
            Get
                Return ResourceManager.GetString("PRODUCT_NAME", Culture)
            End Get
        End Property

        Friend ReadOnly Property Parameters() As String
            Get
                Return ResourceManager.GetString("Parameters", Culture)
            End Get
        End Property

        Friend ReadOnly Property PleaseSeeDetailsBelow() As String
            Get
                Return ResourceManager.GetString("PleaseSeeDetailsBelow", Culture)
            End Get
        End Property

        Friend ReadOnly Property PleaseSplitDownDatasetInto2Smaller() As String
            Get
                Return ResourceManager.GetString("PleaseSplitDownDatasetInto2Smaller", Culture)
            End Get
        End Property

        Friend ReadOnly Property PredefinedInfoMissingInFile() As String
            Get
                Return ResourceManager.GetString("PredefinedInfoMissingInFile", Culture)
            End Get
        End Property

        Friend ReadOnly Property PreparingFileToSclTransformationFailed() As String
            Get
                Return ResourceManager.GetString("PreparingFileToSclTransformationFailed", Culture)
            End Get
        End Property

        Friend ReadOnly Property RCB() As String
            Get
                Return ResourceManager.GetString("RCB", Culture)
            End Get
        End Property

        Friend ReadOnly Property REQ10_CouldNotFindMatchingTemplateFile() As String
            Get
                Return ResourceManager.GetString("REQ10_CouldNotFindMatchingTemplateFile", Culture)
            End Get
        End Property

        Friend ReadOnly Property REQ10_CouldNotOpenTemplateFile() As String
            Get
                Return ResourceManager.GetString("REQ10_CouldNotOpenTemplateFile", Culture)
            End Get
        End Property

        Friend ReadOnly Property REQ10_GenerateCIDFiles() As String
            Get
                Return ResourceManager.GetString("REQ10_GenerateCIDFiles", Culture)
            End Get
        End Property

        Friend ReadOnly Property REQ10_GenerateConfiguration() As String
            Get
                Return ResourceManager.GetString("REQ10_GenerateConfiguration", Culture)
            End Get
        End Property

        Friend ReadOnly Property REQ10_GenerateIIDFiles() As String
            Get
                Return ResourceManager.GetString("REQ10_GenerateIIDFiles", Culture)
            End Get
        End Property

        Friend ReadOnly Property REQ10_SchemaVersionNotSupported() As String
            Get
                Return ResourceManager.GetString("REQ10_SchemaVersionNotSupported", Culture)
            End Get
        End Property

        Friend ReadOnly Property SCLExporter_path() As String
            Get
                Return ResourceManager.GetString("SCLExporter_path", Culture)
            End Get
        End Property

        Friend ReadOnly Property SECTION_CHANNEL_INFORMATION() As String
            Get
                Return ResourceManager.GetString("SECTION_CHANNEL_INFORMATION", Culture)
            End Get
        End Property

        Friend ReadOnly Property SECTION_COMMS() As String
            Get
                Return ResourceManager.GetString("SECTION_COMMS", Culture)
            End Get
        End Property

        Friend ReadOnly Property SECTION_CONF_DA() As String
            Get
                Return ResourceManager.GetString("SECTION_CONF_DA", Culture)
            End Get
        End Property

        Friend ReadOnly Property SECTION_CONTROLS() As String
            Get
                Return ResourceManager.GetString("SECTION_CONTROLS", Culture)
            End Get
        End Property

        Friend ReadOnly Property SECTION_DATASETS() As String
            Get
                Return ResourceManager.GetString("SECTION_DATASETS", Culture)
            End Get
        End Property

        Friend ReadOnly Property SECTION_GOOSE_PUBLISHING() As String
            Get
                Return ResourceManager.GetString("SECTION_GOOSE_PUBLISHING", Culture)
            End Get
        End Property

        Friend ReadOnly Property SECTION_GOOSE_PUBLISHING_PB() As String
            Get
                Return ResourceManager.GetString("SECTION_GOOSE_PUBLISHING_PB", Culture)
            End Get
        End Property

        Friend ReadOnly Property SECTION_GOOSE_PUBLISHING_SB() As String
            Get
                Return ResourceManager.GetString("SECTION_GOOSE_PUBLISHING_SB", Culture)
            End Get
        End Property

        Friend ReadOnly Property SECTION_GOOSE_SUBSCRIBE() As String
            Get
                Return ResourceManager.GetString("SECTION_GOOSE_SUBSCRIBE", Culture)
            End Get
        End Property

        Friend ReadOnly Property SECTION_IED_DETAILS() As String
            Get
                Return ResourceManager.GetString("SECTION_IED_DETAILS", Culture)
            End Get
        End Property

        Friend ReadOnly Property SECTION_MEASUREMENTS() As String
            Get
                Return ResourceManager.GetString("SECTION_MEASUREMENTS", Culture)
            End Get
        End Property

        Friend ReadOnly Property SECTION_RCB() As String
            Get
                Return ResourceManager.GetString("SECTION_RCB", Culture)
            End Get
        End Property

        Friend ReadOnly Property SECTION_SMV() As String
            Get
                Return ResourceManager.GetString("SECTION_SMV", Culture)
            End Get
        End Property

        Friend ReadOnly Property SECTION_SNTP() As String
            Get
                Return ResourceManager.GetString("SECTION_SNTP", Culture)
            End Get
        End Property

        Friend ReadOnly Property STATUS_ACTIVE_BANK_CHANGED() As String
            Get
                Return ResourceManager.GetString("STATUS_ACTIVE_BANK_CHANGED", Culture)
            End Get
        End Property

        Friend ReadOnly Property STATUS_ACTUAL_DB_VAL() As String
            Get
                Return ResourceManager.GetString("STATUS_ACTUAL_DB_VAL", Culture)
            End Get
        End Property

        Friend ReadOnly Property STATUS_CONV_BIN_TO_CID() As String
            Get
                Return ResourceManager.GetString("STATUS_CONV_BIN_TO_CID", Culture)
            End Get
        End Property

        Friend ReadOnly Property STATUS_DOWNLOAD_SUCCESSFUL() As String
            Get
                Return ResourceManager.GetString("STATUS_DOWNLOAD_SUCCESSFUL", Culture)
            End Get
        End Property

        Friend ReadOnly Property STATUS_GENERATING_MCB() As String
            Get
                Return ResourceManager.GetString("STATUS_GENERATING_MCB", Culture)
            End Get
        End Property

        Friend ReadOnly Property STATUS_GENERATING_MCL() As String
            Get
                Return ResourceManager.GetString("STATUS_GENERATING_MCL", Culture)
            End Get
        End Property

        Friend ReadOnly Property STATUS_IDLE() As String
            Get
                Return ResourceManager.GetString("STATUS_IDLE", Culture)
            End Get
        End Property

        Friend ReadOnly Property STATUS_LOADING_SCL_FOR_BROWING() As String
            Get
                Return ResourceManager.GetString("STATUS_LOADING_SCL_FOR_BROWING", Culture)
            End Get
        End Property

        Friend ReadOnly Property STATUS_LOADING_VALIDATION_LOG() As String
            Get
                Return ResourceManager.GetString("STATUS_LOADING_VALIDATION_LOG", Culture)
            End Get
        End Property

        Friend ReadOnly Property STATUS_MANAGE_BANKS_READING_DATA() As String
            Get
                Return ResourceManager.GetString("STATUS_MANAGE_BANKS_READING_DATA", Culture)
            End Get
        End Property

        Friend ReadOnly Property STATUS_MANIPULATING_SCL() As String
            Get
                Return ResourceManager.GetString("STATUS_MANIPULATING_SCL", Culture)
            End Get
        End Property

        Friend ReadOnly Property STATUS_OPENING_EXPLORER_VIEW() As String
            Get
                Return ResourceManager.GetString("STATUS_OPENING_EXPLORER_VIEW", Culture)
            End Get
        End Property

        Friend ReadOnly Property STATUS_OPENING_FILE() As String
            Get
                Return ResourceManager.GetString("STATUS_OPENING_FILE", Culture)
            End Get
        End Property

        Friend ReadOnly Property STATUS_OPENING_MCL_EDITOR() As String
            Get
                Return ResourceManager.GetString("STATUS_OPENING_MCL_EDITOR", Culture)
            End Get
        End Property

        Friend ReadOnly Property STATUS_PERFORMING_DOWNLOAD() As String
            Get
                Return ResourceManager.GetString("STATUS_PERFORMING_DOWNLOAD", Culture)
            End Get
        End Property

        Friend ReadOnly Property STATUS_PERFORMING_UPLOAD() As String
            Get
                Return ResourceManager.GetString("STATUS_PERFORMING_UPLOAD", Culture)
            End Get
        End Property

        Friend ReadOnly Property STATUS_PERFORMING_VALIDATION() As String
            Get
                Return ResourceManager.GetString("STATUS_PERFORMING_VALIDATION", Culture)
            End Get
        End Property

        Friend ReadOnly Property STATUS_READING_MODEL_TEMPLATES() As String
            Get
                Return ResourceManager.GetString("STATUS_READING_MODEL_TEMPLATES", Culture)
            End Get
        End Property

        Friend ReadOnly Property STATUS_RESTART_REQD() As String
            Get
                Return ResourceManager.GetString("STATUS_RESTART_REQD", Culture)
            End Get
        End Property

        Friend ReadOnly Property STATUS_SAVING_BINARY_FILE() As String
            Get
                Return ResourceManager.GetString("STATUS_SAVING_BINARY_FILE", Culture)
            End Get
        End Property

        Friend ReadOnly Property STATUS_SAVING_FILE_TO_DISK() As String
            Get
                Return ResourceManager.GetString("STATUS_SAVING_FILE_TO_DISK", Culture)
            End Get
        End Property

        Friend ReadOnly Property STATUS_SAVING_MCL_DATA() As String
            Get
                Return ResourceManager.GetString("STATUS_SAVING_MCL_DATA", Culture)
            End Get
        End Property

        Friend ReadOnly Property STATUS_SAVING_SCL_FILE() As String
            Get
                Return ResourceManager.GetString("STATUS_SAVING_SCL_FILE", Culture)
            End Get
        End Property

        Friend ReadOnly Property STATUS_SCHEMA_VALIDATION() As String
            Get
                Return ResourceManager.GetString("STATUS_SCHEMA_VALIDATION", Culture)
            End Get
        End Property

        Friend ReadOnly Property STATUS_TEMPLATES_READ() As String
            Get
                Return ResourceManager.GetString("STATUS_TEMPLATES_READ", Culture)
            End Get
        End Property

        Friend ReadOnly Property SclFileTransformationFailed() As String
            Get
                Return ResourceManager.GetString("SclFileTransformationFailed", Culture)
            End Get
        End Property

        Friend ReadOnly Property SclPluginsValidation() As String
            Get
                Return ResourceManager.GetString("SclPluginsValidation", Culture)
            End Get
        End Property

        Friend ReadOnly Property StationBusPublishing() As String
            Get
                Return ResourceManager.GetString("StationBusPublishing", Culture)
            End Get
        End Property

        Friend ReadOnly Property TITLE_BROWSE_ICD() As String
            Get
                Return ResourceManager.GetString("TITLE_BROWSE_ICD", Culture)
            End Get
        End Property

        Friend ReadOnly Property TITLE_CHOOSE_SCL() As String
            Get
                Return ResourceManager.GetString("TITLE_CHOOSE_SCL", Culture)
            End Get
        End Property

        Friend ReadOnly Property TITLE_DEADBAND() As String
            Get
                Return ResourceManager.GetString("TITLE_DEADBAND", Culture)
            End Get
        End Property

        Friend ReadOnly Property TITLE_EXPORT_FILE() As String
            Get
                Return ResourceManager.GetString("TITLE_EXPORT_FILE", Culture)
            End Get
        End Property

        Friend ReadOnly Property TITLE_GOOSE_QUICK_PICK() As String
            Get
                Return ResourceManager.GetString("TITLE_GOOSE_QUICK_PICK", Culture)
            End Get
        End Property

        Friend ReadOnly Property TITLE_IMPORT_SCL() As String
            Get
                Return ResourceManager.GetString("TITLE_IMPORT_SCL", Culture)
            End Get
        End Property

        Friend ReadOnly Property TITLE_OPEN_CID() As String
            Get
                Return ResourceManager.GetString("TITLE_OPEN_CID", Culture)
            End Get
        End Property

        Friend ReadOnly Property TITLE_OPEN_MCB() As String
            Get
                Return ResourceManager.GetString("TITLE_OPEN_MCB", Culture)
            End Get
        End Property

        Friend ReadOnly Property TITLE_SAVE_FILE_AS() As String
            Get
                Return ResourceManager.GetString("TITLE_SAVE_FILE_AS", Culture)
            End Get
        End Property

        Friend ReadOnly Property TITLE_SAVE_UPLOADED_FILE_AS() As String
            Get
                Return ResourceManager.GetString("TITLE_SAVE_UPLOADED_FILE_AS", Culture)
            End Get
        End Property

        Friend ReadOnly Property TOOLTIP_DATASET_HAS_NO_FCDA() As String
            Get
                Return ResourceManager.GetString("TOOLTIP_DATASET_HAS_NO_FCDA", Culture)
            End Get
        End Property

        Friend ReadOnly Property TOOTLIP_DEADBAND() As String
            Get
                Return ResourceManager.GetString("TOOTLIP_DEADBAND", Culture)
            End Get
        End Property

        Friend ReadOnly Property TheFileIsModified() As String
            Get
                Return ResourceManager.GetString("TheFileIsModified", Culture)
            End Get
        End Property

        Friend ReadOnly Property TheValueEnteredIsAboveTheLimit() As String
            Get
                Return ResourceManager.GetString("TheValueEnteredIsAboveTheLimit", Culture)
            End Get
        End Property

        Friend ReadOnly Property TheValueEnteredIsBelowTheLimit() As String
            Get
                Return ResourceManager.GetString("TheValueEnteredIsBelowTheLimit", Culture)
            End Get
        End Property

        Friend ReadOnly Property ThereShouldBeExactly() As String
            Get
                Return ResourceManager.GetString("ThereShouldBeExactly", Culture)
            End Get
        End Property

        Friend ReadOnly Property ThereShouldBeMaximum() As String
            Get
                Return ResourceManager.GetString("ThereShouldBeMaximum", Culture)
            End Get
        End Property

        Friend ReadOnly Property ThereShouldBeMinimum() As String
            Get
                Return ResourceManager.GetString("ThereShouldBeMinimum", Culture)
            End Get
        End Property

        Friend ReadOnly Property ThereShouldBeMinumumAndMaximum() As String
            Get
                Return ResourceManager.GetString("ThereShouldBeMinumumAndMaximum", Culture)
            End Get
        End Property

        Friend ReadOnly Property TransformationConfigIsInvalid() As String
            Get
                Return ResourceManager.GetString("TransformationConfigIsInvalid", Culture)
            End Get
        End Property

        Friend ReadOnly Property TransformationConfigIsValid() As String
            Get
                Return ResourceManager.GetString("TransformationConfigIsValid", Culture)
            End Get
        End Property

        Friend ReadOnly Property VALIDATION_ACSI_NAME_INVALID() As String
            Get
                Return ResourceManager.GetString("VALIDATION_ACSI_NAME_INVALID", Culture)
            End Get
        End Property

        Friend ReadOnly Property VALIDATION_APPID_INVALID() As String
            Get
                Return ResourceManager.GetString("VALIDATION_APPID_INVALID", Culture)
            End Get
        End Property

        Friend ReadOnly Property VALIDATION_BAD_DATASET_FCDA() As String
            Get
                Return ResourceManager.GetString("VALIDATION_BAD_DATASET_FCDA", Culture)
            End Get
        End Property

        Friend ReadOnly Property VALIDATION_BAD_DATASET_REF() As String
            Get
                Return ResourceManager.GetString("VALIDATION_BAD_DATASET_REF", Culture)
            End Get
        End Property

        Friend ReadOnly Property VALIDATION_BAD_GATEWAY_ADDRESS() As String
            Get
                Return ResourceManager.GetString("VALIDATION_BAD_GATEWAY_ADDRESS", Culture)
            End Get
        End Property

        Friend ReadOnly Property VALIDATION_BAD_RCB_NAME() As String
            Get
                Return ResourceManager.GetString("VALIDATION_BAD_RCB_NAME", Culture)
            End Get
        End Property

        Friend ReadOnly Property VALIDATION_COMMS_NO_SUBNET_NAME() As String
            Get
                Return ResourceManager.GetString("VALIDATION_COMMS_NO_SUBNET_NAME", Culture)
            End Get
        End Property

        Friend ReadOnly Property VALIDATION_CONFREV_INVALID() As String
            Get
                Return ResourceManager.GetString("VALIDATION_CONFREV_INVALID", Culture)
            End Get
        End Property

        Friend ReadOnly Property VALIDATION_DATASET_INVALID() As String
            Get
                Return ResourceManager.GetString("VALIDATION_DATASET_INVALID", Culture)
            End Get
        End Property

        Friend ReadOnly Property VALIDATION_DATASET_MAX_ATTR() As String
            Get
                Return ResourceManager.GetString("VALIDATION_DATASET_MAX_ATTR", Culture)
            End Get
        End Property

        Friend ReadOnly Property VALIDATION_DATASET_NAME_CONTAINS_INVALID_CHAR() As String
            Get
                Return ResourceManager.GetString("VALIDATION_DATASET_NAME_CONTAINS_INVALID_CHAR", Culture)
            End Get
        End Property

        Friend ReadOnly Property VALIDATION_DATASET_NAME_TOO_LONG() As String
            Get
                Return ResourceManager.GetString("VALIDATION_DATASET_NAME_TOO_LONG", Culture)
            End Get
        End Property

        Friend ReadOnly Property VALIDATION_DATASET_TOO_LARGE_FOR_CB() As String
            Get
                Return ResourceManager.GetString("VALIDATION_DATASET_TOO_LARGE_FOR_CB", Culture)
            End Get
        End Property

        Friend ReadOnly Property VALIDATION_DATASET_TOO_MANY() As String
            Get
                Return ResourceManager.GetString("VALIDATION_DATASET_TOO_MANY", Culture)
            End Get
        End Property

        Friend ReadOnly Property VALIDATION_DA_IN_DO_CONSTRAINT() As String
            Get
                Return ResourceManager.GetString("VALIDATION_DA_IN_DO_CONSTRAINT", Culture)
            End Get
        End Property

        Friend ReadOnly Property VALIDATION_DS_NAME_STARTS_WITH_INVALID_CHAR() As String
            Get
                Return ResourceManager.GetString("VALIDATION_DS_NAME_STARTS_WITH_INVALID_CHAR", Culture)
            End Get
        End Property

        Friend ReadOnly Property VALIDATION_ETHERNET_BAD_SUBNET() As String
            Get
                Return ResourceManager.GetString("VALIDATION_ETHERNET_BAD_SUBNET", Culture)
            End Get
        End Property

        Friend ReadOnly Property VALIDATION_ETHERNET_GATEWAY_ADDRESS_SET_TO_BROADCAST() As String
            Get
                Return ResourceManager.GetString("VALIDATION_ETHERNET_GATEWAY_ADDRESS_SET_TO_BROADCAST", Culture)
            End Get
        End Property

        Friend ReadOnly Property VALIDATION_ETHERNET_GATEWAY_ADDRESS_SET_TO_LOCAL_HOST() As String
            Get
                Return ResourceManager.GetString("VALIDATION_ETHERNET_GATEWAY_ADDRESS_SET_TO_LOCAL_HOST", Culture)
            End Get
        End Property

        Friend ReadOnly Property VALIDATION_ETHERNET_GATEWAY_ADDRESS_SET_TO_SUBNET_BROADCAST() As String
            Get
                Return ResourceManager.GetString("VALIDATION_ETHERNET_GATEWAY_ADDRESS_SET_TO_SUBNET_BROADCAST", Culture)
            End Get
        End Property

        Friend ReadOnly Property VALIDATION_ETHERNET_GATEWAY_IS_IP() As String
            Get
                Return ResourceManager.GetString("VALIDATION_ETHERNET_GATEWAY_IS_IP", Culture)
            End Get
        End Property

        Friend ReadOnly Property VALIDATION_ETHERNET_IP_ADDRESS_SET_TO_BROADCAST() As String
            Get
                Return ResourceManager.GetString("VALIDATION_ETHERNET_IP_ADDRESS_SET_TO_BROADCAST", Culture)
            End Get
        End Property

        Friend ReadOnly Property VALIDATION_ETHERNET_IP_ADDRESS_SET_TO_LOCAL_HOST() As String
            Get
                Return ResourceManager.GetString("VALIDATION_ETHERNET_IP_ADDRESS_SET_TO_LOCAL_HOST", Culture)
            End Get
        End Property

        Friend ReadOnly Property VALIDATION_ETHERNET_IP_ADDRESS_SET_TO_SUBNET_BROADCAST() As String
            Get
                Return ResourceManager.GetString("VALIDATION_ETHERNET_IP_ADDRESS_SET_TO_SUBNET_BROADCAST", Culture)
            End Get
        End Property

        Friend ReadOnly Property VALIDATION_ETHERNET_NO_GATEWAY_ADDRESS() As String
            Get
                Return ResourceManager.GetString("VALIDATION_ETHERNET_NO_GATEWAY_ADDRESS", Culture)
            End Get
        End Property

        Friend ReadOnly Property VALIDATION_ETHERNET_NO_IP_ADDRESS() As String
            Get
                Return ResourceManager.GetString("VALIDATION_ETHERNET_NO_IP_ADDRESS", Culture)
            End Get
        End Property

        Friend ReadOnly Property VALIDATION_ETHERNET_NO_SUBNET_MASK() As String
            Get
                Return ResourceManager.GetString("VALIDATION_ETHERNET_NO_SUBNET_MASK", Culture)
            End Get
        End Property

        Friend ReadOnly Property VALIDATION_EXTREF_BAD_QUAL_IDX() As String
            Get
                Return ResourceManager.GetString("VALIDATION_EXTREF_BAD_QUAL_IDX", Culture)
            End Get
        End Property

        Friend ReadOnly Property VALIDATION_EXTREF_BAD_SRCPATH() As String
            Get
                Return ResourceManager.GetString("VALIDATION_EXTREF_BAD_SRCPATH", Culture)
            End Get
        End Property

        Friend ReadOnly Property VALIDATION_EXTREF_BAD_TARGET_VALUE() As String
            Get
                Return ResourceManager.GetString("VALIDATION_EXTREF_BAD_TARGET_VALUE", Culture)
            End Get
        End Property

        Friend ReadOnly Property VALIDATION_EXTREF_DATATYPE_UNKNOWN() As String
            Get
                Return ResourceManager.GetString("VALIDATION_EXTREF_DATATYPE_UNKNOWN", Culture)
            End Get
        End Property

        Friend ReadOnly Property VALIDATION_EXTREF_IDENTICIAL_GOID_DIFFERING_APPID() As String
            Get
                Return ResourceManager.GetString("VALIDATION_EXTREF_IDENTICIAL_GOID_DIFFERING_APPID", Culture)
            End Get
        End Property

        Friend ReadOnly Property VALIDATION_EXTREF_IDENTICIAL_GOID_DIFFERING_CONFREV() As String
            Get
                Return ResourceManager.GetString("VALIDATION_EXTREF_IDENTICIAL_GOID_DIFFERING_CONFREV", Culture)
            End Get
        End Property

        Friend ReadOnly Property VALIDATION_EXTREF_IDENTICIAL_GOID_DIFFERING_DATASET() As String
            Get
                Return ResourceManager.GetString("VALIDATION_EXTREF_IDENTICIAL_GOID_DIFFERING_DATASET", Culture)
            End Get
        End Property

        Friend ReadOnly Property VALIDATION_EXTREF_MISMATCH_DATATYPE() As String
            Get
                Return ResourceManager.GetString("VALIDATION_EXTREF_MISMATCH_DATATYPE", Culture)
            End Get
        End Property

        Friend ReadOnly Property VALIDATION_EXTREF_NOT_MAPPED() As String
            Get
                Return ResourceManager.GetString("VALIDATION_EXTREF_NOT_MAPPED", Culture)
            End Get
        End Property

        Friend ReadOnly Property VALIDATION_EXTREF_NO_SRCPATH() As String
            Get
                Return ResourceManager.GetString("VALIDATION_EXTREF_NO_SRCPATH", Culture)
            End Get
        End Property

        Friend ReadOnly Property VALIDATION_FIXED_DATSET() As String
            Get
                Return ResourceManager.GetString("VALIDATION_FIXED_DATSET", Culture)
            End Get
        End Property

        Friend ReadOnly Property VALIDATION_GCB01_NO_HIGH_PERFORM_DS() As String
            Get
                Return ResourceManager.GetString("VALIDATION_GCB01_NO_HIGH_PERFORM_DS", Culture)
            End Get
        End Property

        Friend ReadOnly Property VALIDATION_GOID_INVALID() As String
            Get
                Return ResourceManager.GetString("VALIDATION_GOID_INVALID", Culture)
            End Get
        End Property

        Friend ReadOnly Property VALIDATION_GOID_TOO_LONG() As String
            Get
                Return ResourceManager.GetString("VALIDATION_GOID_TOO_LONG", Culture)
            End Get
        End Property

        Friend ReadOnly Property VALIDATION_IED_IS_TEMPLATE() As String
            Get
                Return ResourceManager.GetString("VALIDATION_IED_IS_TEMPLATE", Culture)
            End Get
        End Property

        Friend ReadOnly Property VALIDATION_IED_NAME_CONTAINS_INVALID_CHAR() As String
            Get
                Return ResourceManager.GetString("VALIDATION_IED_NAME_CONTAINS_INVALID_CHAR", Culture)
            End Get
        End Property

        Friend ReadOnly Property VALIDATION_IED_NAME_STARTS_WITH_INVALID_CHAR() As String
            Get
                Return ResourceManager.GetString("VALIDATION_IED_NAME_STARTS_WITH_INVALID_CHAR", Culture)
            End Get
        End Property

        Friend ReadOnly Property VALIDATION_IED_NAME_TOO_LONG() As String
            Get
                Return ResourceManager.GetString("VALIDATION_IED_NAME_TOO_LONG", Culture)
            End Get
        End Property

        Friend ReadOnly Property VALIDATION_IED_NO_NAME() As String
            Get
                Return ResourceManager.GetString("VALIDATION_IED_NO_NAME", Culture)
            End Get
        End Property

        Friend ReadOnly Property VALIDATION_IED_NO_SCLID() As String
            Get
                Return ResourceManager.GetString("VALIDATION_IED_NO_SCLID", Culture)
            End Get
        End Property

        Friend ReadOnly Property VALIDATION_IED_NO_SCLVERSION() As String
            Get
                Return ResourceManager.GetString("VALIDATION_IED_NO_SCLVERSION", Culture)
            End Get
        End Property

        Friend ReadOnly Property VALIDATION_MEAS_BAD_RANGE() As String
            Get
                Return ResourceManager.GetString("VALIDATION_MEAS_BAD_RANGE", Culture)
            End Get
        End Property

        Friend ReadOnly Property VALIDATION_MEAS_INSTANTANEOUS() As String
            Get
                Return ResourceManager.GetString("VALIDATION_MEAS_INSTANTANEOUS", Culture)
            End Get
        End Property

        Friend ReadOnly Property VALIDATION_NAME_DUPLICATE() As String
            Get
                Return ResourceManager.GetString("VALIDATION_NAME_DUPLICATE", Culture)
            End Get
        End Property

        Friend ReadOnly Property VALIDATION_NAME_LENGTH_INCORRECT() As String
            Get
                Return ResourceManager.GetString("VALIDATION_NAME_LENGTH_INCORRECT", Culture)
            End Get
        End Property

        Friend ReadOnly Property VALIDATION_NO_DATASETS() As String
            Get
                Return ResourceManager.GetString("VALIDATION_NO_DATASETS", Culture)
            End Get
        End Property

        Friend ReadOnly Property VALIDATION_NO_DATASET_ELEMENTS() As String
            Get
                Return ResourceManager.GetString("VALIDATION_NO_DATASET_ELEMENTS", Culture)
            End Get
        End Property

        Friend ReadOnly Property VALIDATION_NO_EXCEPTIONS_FOUND() As String
            Get
                Return ResourceManager.GetString("VALIDATION_NO_EXCEPTIONS_FOUND", Culture)
            End Get
        End Property

        Friend ReadOnly Property VALIDATION_NO_RCB_CONFIGS() As String
            Get
                Return ResourceManager.GetString("VALIDATION_NO_RCB_CONFIGS", Culture)
            End Get
        End Property

        Friend ReadOnly Property VALIDATION_NO_SNTP_SERVERS() As String
            Get
                Return ResourceManager.GetString("VALIDATION_NO_SNTP_SERVERS", Culture)
            End Get
        End Property

        Friend ReadOnly Property VALIDATION_PUBLISHENABLE_INVALID() As String
            Get
                Return ResourceManager.GetString("VALIDATION_PUBLISHENABLE_INVALID", Culture)
            End Get
        End Property

        Friend ReadOnly Property VALIDATION_PUBLISHING_MULTICAST_ADDRESS_OUT_OF_RANGE_GOOSE() As String
            Get
                Return ResourceManager.GetString("VALIDATION_PUBLISHING_MULTICAST_ADDRESS_OUT_OF_RANGE_GOOSE", Culture)
            End Get
        End Property

        Friend ReadOnly Property VALIDATION_PUBLISHING_MULTICAST_ADDRESS_OUT_OF_RANGE_GSSE() As String
            Get
                Return ResourceManager.GetString("VALIDATION_PUBLISHING_MULTICAST_ADDRESS_OUT_OF_RANGE_GSSE", Culture)
            End Get
        End Property

        Friend ReadOnly Property VALIDATION_RCB_RPTID_INVALID() As String
            Get
                Return ResourceManager.GetString("VALIDATION_RCB_RPTID_INVALID", Culture)
            End Get
        End Property

        Friend ReadOnly Property VALIDATION_RCB_RPTID_TOO_LONG() As String
            Get
                Return ResourceManager.GetString("VALIDATION_RCB_RPTID_TOO_LONG", Culture)
            End Get
        End Property

        Friend ReadOnly Property VALIDATION_SCL_FILE_ID_TOO_LONG() As String
            Get
                Return ResourceManager.GetString("VALIDATION_SCL_FILE_ID_TOO_LONG", Culture)
            End Get
        End Property

        Friend ReadOnly Property VALIDATION_SNTP_SERVER_NO_ON_LOCAL_NETWORK() As String
            Get
                Return ResourceManager.GetString("VALIDATION_SNTP_SERVER_NO_ON_LOCAL_NETWORK", Culture)
            End Get
        End Property

        Friend ReadOnly Property VALIDATION_SNTP_SERVER_USES_LOCAL_HOST() As String
            Get
                Return ResourceManager.GetString("VALIDATION_SNTP_SERVER_USES_LOCAL_HOST", Culture)
            End Get
        End Property

        Friend ReadOnly Property VALIDATION_SNTP_SERVER_USES_LOCAL_IP() As String
            Get
                Return ResourceManager.GetString("VALIDATION_SNTP_SERVER_USES_LOCAL_IP", Culture)
            End Get
        End Property

        Friend ReadOnly Property VALIDATION_SUBNET_NAME_DUPLICATE() As String
            Get
                Return ResourceManager.GetString("VALIDATION_SUBNET_NAME_DUPLICATE", Culture)
            End Get
        End Property

        Friend ReadOnly Property VALIDATION_WILL_NOT_BE_CONFIGURED() As String
            Get
                Return ResourceManager.GetString("VALIDATION_WILL_NOT_BE_CONFIGURED", Culture)
            End Get
        End Property

        Friend ReadOnly Property VALUE_ADDRESS() As String
            Get
                Return ResourceManager.GetString("VALUE_ADDRESS", Culture)
            End Get
        End Property

        Friend ReadOnly Property VALUE_AS_DOTS() As String
            Get
                Return ResourceManager.GetString("VALUE_AS_DOTS", Culture)
            End Get
        End Property

        Friend ReadOnly Property VALUE_CONFIGURED() As String
            Get
                Return ResourceManager.GetString("VALUE_CONFIGURED", Culture)
            End Get
        End Property

        Friend ReadOnly Property VALUE_CUSTOM_VAL() As String
            Get
                Return ResourceManager.GetString("VALUE_CUSTOM_VAL", Culture)
            End Get
        End Property

        Friend ReadOnly Property VALUE_DATASETREF() As String
            Get
                Return ResourceManager.GetString("VALUE_DATASETREF", Culture)
            End Get
        End Property

        Friend ReadOnly Property VALUE_DEFAULT_CLIENT_APREF() As String
            Get
                Return ResourceManager.GetString("VALUE_DEFAULT_CLIENT_APREF", Culture)
            End Get
        End Property

        Friend ReadOnly Property VALUE_DEFAULT_CLIENT_DESC() As String
            Get
                Return ResourceManager.GetString("VALUE_DEFAULT_CLIENT_DESC", Culture)
            End Get
        End Property

        Friend ReadOnly Property VALUE_DEFAULT_CLIENT_IEDNAME() As String
            Get
                Return ResourceManager.GetString("VALUE_DEFAULT_CLIENT_IEDNAME", Culture)
            End Get
        End Property

        Friend ReadOnly Property VALUE_DEFAULT_CLIENT_LDINST() As String
            Get
                Return ResourceManager.GetString("VALUE_DEFAULT_CLIENT_LDINST", Culture)
            End Get
        End Property

        Friend ReadOnly Property VALUE_DEFAULT_CLIENT_LNCLASS() As String
            Get
                Return ResourceManager.GetString("VALUE_DEFAULT_CLIENT_LNCLASS", Culture)
            End Get
        End Property

        Friend ReadOnly Property VALUE_ERROR() As String
            Get
                Return ResourceManager.GetString("VALUE_ERROR", Culture)
            End Get
        End Property

        Friend ReadOnly Property VALUE_EXTERNAL() As String
            Get
                Return ResourceManager.GetString("VALUE_EXTERNAL", Culture)
            End Get
        End Property

        Friend ReadOnly Property VALUE_FIRST_ETHERNET_PORT() As String
            Get
                Return ResourceManager.GetString("VALUE_FIRST_ETHERNET_PORT", Culture)
            End Get
        End Property

        Friend ReadOnly Property VALUE_FULLY() As String
            Get
                Return ResourceManager.GetString("VALUE_FULLY", Culture)
            End Get
        End Property

        Friend ReadOnly Property VALUE_GCB() As String
            Get
                Return ResourceManager.GetString("VALUE_GCB", Culture)
            End Get
        End Property

        Friend ReadOnly Property VALUE_GOID() As String
            Get
                Return ResourceManager.GetString("VALUE_GOID", Culture)
            End Get
        End Property

        Friend ReadOnly Property VALUE_INFORMATION() As String
            Get
                Return ResourceManager.GetString("VALUE_INFORMATION", Culture)
            End Get
        End Property

        Friend ReadOnly Property VALUE_INTERFACE_1() As String
            Get
                Return ResourceManager.GetString("VALUE_INTERFACE_1", Culture)
            End Get
        End Property

        Friend ReadOnly Property VALUE_INTERFACE_2() As String
            Get
                Return ResourceManager.GetString("VALUE_INTERFACE_2", Culture)
            End Get
        End Property

        Friend ReadOnly Property VALUE_INVALID() As String
            Get
                Return ResourceManager.GetString("VALUE_INVALID", Culture)
            End Get
        End Property

        Friend ReadOnly Property VALUE_ITEMS() As String
            Get
                Return ResourceManager.GetString("VALUE_ITEMS", Culture)
            End Get
        End Property

        Friend ReadOnly Property VALUE_NOTHING_FOUND() As String
            Get
                Return ResourceManager.GetString("VALUE_NOTHING_FOUND", Culture)
            End Get
        End Property

        Friend ReadOnly Property VALUE_NOT_CONFIGURABLE() As String
            Get
                Return ResourceManager.GetString("VALUE_NOT_CONFIGURABLE", Culture)
            End Get
        End Property

        Friend ReadOnly Property VALUE_NOT_CONFIGURED() As String
            Get
                Return ResourceManager.GetString("VALUE_NOT_CONFIGURED", Culture)
            End Get
        End Property

        Friend ReadOnly Property VALUE_NOT_SPECIFIED() As String
            Get
                Return ResourceManager.GetString("VALUE_NOT_SPECIFIED", Culture)
            End Get
        End Property

        Friend ReadOnly Property VALUE_NO_INFO_AVAILABLE() As String
            Get
                Return ResourceManager.GetString("VALUE_NO_INFO_AVAILABLE", Culture)
            End Get
        End Property

        Friend ReadOnly Property VALUE_PARTIALLY() As String
            Get
                Return ResourceManager.GetString("VALUE_PARTIALLY", Culture)
            End Get
        End Property

        Friend ReadOnly Property VALUE_REPORT_CLIENT() As String
            Get
                Return ResourceManager.GetString("VALUE_REPORT_CLIENT", Culture)
            End Get
        End Property

        Friend ReadOnly Property VALUE_SAVE() As String
            Get
                Return ResourceManager.GetString("VALUE_SAVE", Culture)
            End Get
        End Property

        Friend ReadOnly Property VALUE_SCHEMA_VAL() As String
            Get
                Return ResourceManager.GetString("VALUE_SCHEMA_VAL", Culture)
            End Get
        End Property

        Friend ReadOnly Property VALUE_SCLID() As String
            Get
                Return ResourceManager.GetString("VALUE_SCLID", Culture)
            End Get
        End Property

        Friend ReadOnly Property VALUE_SCLREVISION() As String
            Get
                Return ResourceManager.GetString("VALUE_SCLREVISION", Culture)
            End Get
        End Property

        Friend ReadOnly Property VALUE_SCLVERSION() As String
            Get
                Return ResourceManager.GetString("VALUE_SCLVERSION", Culture)
            End Get
        End Property

        Friend ReadOnly Property VALUE_SEC_ETHERNET_PORT() As String
            Get
                Return ResourceManager.GetString("VALUE_SEC_ETHERNET_PORT", Culture)
            End Get
        End Property

        Friend ReadOnly Property VALUE_SERVER() As String
            Get
                Return ResourceManager.GetString("VALUE_SERVER", Culture)
            End Get
        End Property

        Friend ReadOnly Property VALUE_SERVERS() As String
            Get
                Return ResourceManager.GetString("VALUE_SERVERS", Culture)
            End Get
        End Property

        Friend ReadOnly Property VALUE_SOURCECBNAME() As String
            Get
                Return ResourceManager.GetString("VALUE_SOURCECBNAME", Culture)
            End Get
        End Property

        Friend ReadOnly Property VALUE_SUBNETWORK() As String
            Get
                Return ResourceManager.GetString("VALUE_SUBNETWORK", Culture)
            End Get
        End Property

        Friend ReadOnly Property VALUE_SUMMARY() As String
            Get
                Return ResourceManager.GetString("VALUE_SUMMARY", Culture)
            End Get
        End Property

        Friend ReadOnly Property VALUE_SUPPORTED() As String
            Get
                Return ResourceManager.GetString("VALUE_SUPPORTED", Culture)
            End Get
        End Property

        Friend ReadOnly Property VALUE_UNMAPPED() As String
            Get
                Return ResourceManager.GetString("VALUE_UNMAPPED", Culture)
            End Get
        End Property

        Friend ReadOnly Property VALUE_WARNING() As String
            Get
                Return ResourceManager.GetString("VALUE_WARNING", Culture)
            End Get
        End Property

        Friend ReadOnly Property VLANIdsAreTheSame() As String
            Get
                Return ResourceManager.GetString("VLANIdsAreTheSame", Culture)
            End Get
        End Property

        Friend ReadOnly Property WARNING_DATASET_ASSIGNED_TO_CONTROL_BLOCK() As String
            Get
                Return ResourceManager.GetString("WARNING_DATASET_ASSIGNED_TO_CONTROL_BLOCK", Culture)
            End Get
        End Property

        Friend ReadOnly Property WARNING_INVALID_MEAS_RANGE() As String
            Get
                Return ResourceManager.GetString("WARNING_INVALID_MEAS_RANGE", Culture)
            End Get
        End Property

        Friend ReadOnly Property WARNING_MCL_MERGE_INTRO() As String
            Get
                Return ResourceManager.GetString("WARNING_MCL_MERGE_INTRO", Culture)
            End Get
        End Property

        Friend ReadOnly Property WARNING_MERGE_DATASET_MCL_SUPPORTED() As String
            Get
                Return ResourceManager.GetString("WARNING_MERGE_DATASET_MCL_SUPPORTED", Culture)
            End Get
        End Property

        Friend ReadOnly Property WARNING_MERGE_GCB_DATSET_MCL_SUPPORTED() As String
            Get
                Return ResourceManager.GetString("WARNING_MERGE_GCB_DATSET_MCL_SUPPORTED", Culture)
            End Get
        End Property

        Friend ReadOnly Property WARNING_MERGE_RCB_MCL_SUPPORTED() As String
            Get
                Return ResourceManager.GetString("WARNING_MERGE_RCB_MCL_SUPPORTED", Culture)
            End Get
        End Property

        Friend ReadOnly Property WARNING_PRE_CONF_DATASET_MODIFY() As String
            Get
                Return ResourceManager.GetString("WARNING_PRE_CONF_DATASET_MODIFY", Culture)
            End Get
        End Property

        Friend ReadOnly Property WARNING_PRE_CONF_DATASET_REF_CHANGE() As String
            Get
                Return ResourceManager.GetString("WARNING_PRE_CONF_DATASET_REF_CHANGE", Culture)
            End Get
        End Property

        Friend ReadOnly Property Add_Schema() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Add_Schema", Culture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Dataset_Delete() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Dataset_Delete", Culture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Delete_Schema() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Delete_Schema", Culture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Download() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Download", Culture), Global.System.Drawing.Bitmap)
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

        Friend ReadOnly Property IconInfo16() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("IconInfo16", Culture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property IconWarning16() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("IconWarning16", Culture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property IconWarning32() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("IconWarning32", Culture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property IconsError16() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("IconsError16", Culture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property MainBackground() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("MainBackground", Culture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property MelrovexSplashScreen() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("MelrovexSplashScreen", Culture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property SCLFile() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("SCLFile", Culture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Switch_banks() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Switch_banks", Culture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Validate() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Validate", Culture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property mobsync() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("mobsync", Culture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property question() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("question", Culture), Global.System.Drawing.Bitmap)
            End Get
        End Property
    End Module
End Namespace
