/*
 * Holds the string identifiers for the studio's commands as public const fields, grouped into
 * regions by menu or area, so that code refers to one shared field instead of repeating a literal.
 * The class has no methods or state. Each value is a compile-time constant, so C# copies the text
 * into every assembly that uses the field, and a changed value reaches that assembly only after it
 * is rebuilt. The string value, not the field name, is the identifier that is compiled in, and in
 * several fields the two differ.
 */
namespace Studio.Infrastructure
{
    /// <summary>
    /// Command names
    /// </summary>
    public static class CommandDefinitions
    {
        #region Studio Level Access Control
        /// <summary>
        /// In this region each value is spelled exactly like its field name, including Toogle.
        /// Changing the spelling in only one place would separate the field name from the text
        /// already compiled into other assemblies.
        /// </summary>
        public const string AccessLevel = "AccessLevel";
        public const string AccessLevelVisibleToogle = "AccessLevelVisibleToogle";
        public const string ChangeLanguage = "ChangeLanguage";
        #endregion

        #region File Menu/StorageControl Repository Commands and help commands
        /// <summary>
        /// The Storage prefix groups these three values. A new storage command given an existing
        /// value could not be told apart from that command by any comparison of the strings.
        /// </summary>
        public const string StorageLogin = "StorageLogin";
        public const string StorageLogout = "StorageLogout";
        public const string StorageChPassword="StorageChPassword";
        #endregion

        #region View Menu Commands

        /// <summary>
        /// Each Panel value repeats its field name. PanelSearchStart and SearchStringStart are
        /// different strings, so the two search entries stay separate identifiers.
        /// </summary>
        public const string PanelExplorerShow = "PanelExplorerShow";
        public const string PanelPropertiesShow = "PanelPropertiesShow";
        public const string PanelApplicationLoggerShow = "PanelApplicationLoggerShow";
        public const string PanelSearchStart = "PanelSearchStart";
        public const string PanelSearchResultsShow = "PanelSearchResultsShow";
        public const string PanelApplicationLogDetailsShow = "PanelApplicationLogDetailsShow";
        public const string PanelAccessControlShow = "PanelAccessControlShow";
        public const string PanelOptionsShow = "PanelOptionsShow";
        public const string PanelFavoritesShow = "PanelFavoritesShow";
        public const string SearchStringStart = "SearchStringStart";

        #endregion // View Menu Commands

        #region Tools commands

        /// <summary>
        /// DocumentOptionsShow is a different value from PanelOptionsShow above, so the two options
        /// entries remain distinct identifiers.
        /// </summary>
        public const string DocumentOptionsShow = "DocumentOptionsShow";
        public const string DocumentStartupShow = "DocumentStartupShow";
        public const string DocumentHelpShow = "DocumentHelpShow";

        #endregion // Tools commands

        #region Help commands

        /// <summary>
        /// DialogAboutShowStartPage is its own value next to DialogAboutShow, so the two are never
        /// equal as strings.
        /// </summary>
        public const string DialogAboutShow = "DialogAboutShow";
        public const string DialogGettingStartedShow = "DialogGettingStartedShow";
        public const string DialogAboutShowStartPage = "DialogAboutShowStartPage";
        #endregion // Help commands

        #region Document-related commands

        public const string DocumentPrint = "DocumentPrint";
        public const string DocumentPrintPreview = "DocumentPrintPreview";
        public const string DocumentPrintSetup = "DocumentPrintSetup";
        /// <summary>
        /// PrintDocumentConfiguration sits in the document region but starts with Print rather than
        /// Document, so a lookup by the Document prefix will not find it.
        /// </summary>
        public const string PrintDocumentConfiguration = "PrintDocumentConfiguration";

        #endregion // Document-related commands

        #region Explorer-related commands

        /// <summary>
        /// The add commands follow the explorer hierarchy: Substorage, System, Substation,
        /// VoltageLevel, Bay and Device. Each node kind has its own value, so a new kind needs a
        /// new constant.
        /// </summary>
        public const string NodeAddSubstorage = "NodeAddSubstorage";
        public const string NodeAddSystem = "NodeAddSystem";
        public const string NodeAddSubstation = "NodeAddSubstation";
        public const string NodeAddVoltageLevel = "NodeAddVoltageLevel";
        public const string NodeAddBay = "NodeAddBay";
        public const string NodeAddDevice = "NodeAddDevice";
        public const string NodeAddUserDataFolder = "NodeAddUserDataFolder";
        public const string NodeAddConnection = "NodeAddConnection";
        public const string NodeAddConnectionPredef = "NodeAddConnectionPredef";
        public const string NodeAddToFavorites = "NodeAddToFavorites";
        public const string NodeNewStorage = "NodeNewStorage";
        public const string NodeAttachStorage = "NodeAttachStorage";
        public const string NodeLoadStorage = "NodeLoadStorage";
        public const string NodeUnloadStorage = "NodeUnloadStorage";
        public const string NodeRemoveStorage = "NodeRemoveStorage";
        public const string NodeDeleteStorage = "NodeDeleteStorage";
        public const string NodeExportSystem = "NodeExportSystem";
        public const string NodeExportDevicesList = "NodeExportDevicesList";
        public const string NodeSystemImportSystemElements = "NodeSystemImportSystemElements";
        /// <summary>
        /// Each ForRoot value is separate from its plain counterpart, here and in the data-model
        /// commands below, so the root-level and node-level variants never share an identifier.
        /// </summary>
        public const string NodeSystemImportSystemElementsForRoot = "NodeSystemImportSystemElementsForRoot";
        public const string NodeSubstationImportSystemElements = "NodeSubstationImportSystemElements";
        public const string NodeVoltageLevelImportSystemElements = "NodeVoltageLevelImportSystemElements";
        public const string NodeBayImportSystemElements = "NodeBayImportSystemElements";
        public const string NodeCompactStorage = "NodeCompactStorage";

        public const string NodeExportDataModels = "NodeExportDataModels";
        public const string NodeUpdateDataModels = "NodeUpdateDataModels";
        public const string NodeImportDataModels = "NodeImportDataModels";

        public const string NodeExportDataModelsForRoot = "NodeExportDataModelsForRoot";
        public const string NodeUpdateDataModelsForRoot = "NodeUpdateDataModelsForRoot";
        public const string NodeImportDataModelsForRoot = "NodeImportDataModelsForRoot";

        /// <summary>
        /// Both dialog values share the ShowCreateOpenStorage prefix and differ only in their last
        /// words, QuickConnect and ScanNetwork.
        /// </summary>
        public const string ShowCreateOpenStorageQuickConnectDialog = "ShowCreateOpenStorageQuickConnectDialog";
        public const string ShowCreateOpenStorageScanNetworkDialog = "ShowCreateOpenStorageScanNetworkDialog";
        
        public const string NodeAddFile = "NodeAddFile";
        public const string NodeAddExistingFile = "NodeAddExistingFile";
        public const string NodeSetDefaultPort = "NodeSetDefaultPort";
        public const string NodeSetDefaultConnection = "NodeSetDefaultConnection";
        public const string NodeSetDefaultFile = "NodeSetDefaultFile";
        public const string DisplayLongFileNames = "DisplayShortFileNames";
        public const string ExportShortFileNames = "ExportShortFileNames";
        /// <summary>
        /// This field's value is OnSCLImport, not its own name, so any text that has to match this
        /// constant must read OnSCLImport.
        /// </summary>
        public const string ImportSCL = "OnSCLImport";
        public const string ExportSclFile = "ExportSclFile";
        public const string VerifyIcdTemplate = "VerifyIcdTemplate";
        /// <summary>
        /// ExtractActiveBank and ExtractInActiveBank differ only by In. Their Ed2 counterparts
        /// further down, such as ExtractActiveBankEd2, are separate values.
        /// </summary>
        public const string ExtractActiveBank="ExtractActiveBank";
        public const string ExtractInActiveBank="ExtractInActiveBank";
        public const string OpenDefaultFile = "OpenDefaultFile";
        public const string OpenFile = "OpenFile";
        public const string SystemOpenWith="SystemOpenWith";
        /// <summary>
        /// The three language variants share the OpenSettingsFileIn prefix and differ only by the
        /// word Selected, Reference or Regional.
        /// </summary>
        public const string OpenSettingsFileInSelectedLanguage="OpenSettingsFileInSelectedLanguage";
        public const string OpenSettingsFileInReferenceLanguage = "OpenSettingsFileInReferenceLanguage";
        public const string OpenSettingsFileInRegionalLanguage = "OpenSettingsFileInRegionalLanguage";
        /// <summary>
        /// Lunch is the spelling in both the name and the value, here and in
        /// LunchMeasurementViewer. It must stay exactly as written wherever the value is matched as
        /// text.
        /// </summary>
        public const string LunchIECTextReplacement = "LunchIECTextReplacement";

        public const string LunchMeasurementViewer = "LunchMeasurementViewer";
        public const string QuickConnect = "QuickConnect";
        public const string NodeDelete = "NodeDelete";
        public const string NodeRemove = "NodeRemove";
        public const string NodeModify = "NodeModify";
        /// <summary>
        /// Each connection type has its own modify value. NodeModifySFTPExtPlatformConnection,
        /// declared near the end of the class, follows the same pattern although it is placed apart
        /// from this group.
        /// </summary>
        public const string NodeModifySerialConnection = "NodeModifySerialConnection";
        public const string NodeModifyModemConnection = "NodeModifyModemConnection";
        public const string NodeModifyParallelConnection = "NodeModifyParallelConnection";
        public const string NodeModifyEthernetConnection = "NodeModifyEthernetConnection";
        public const string NodeModifySerialExtPlatformConnection = "NodeModifySerialExtPlatformConnection"; 
        public const string NodeOpen = "NodeOpen";
        public const string NodeOpenWith = "NodeOpenWith";

        #endregion // Explorer-related commands


        #region Locking services

        /// <summary>
        /// LockStudioSimple and LockStudio are different values, so the two lock variants never
        /// compare equal. UnlockStudio and LockedWaitForProcessExit complete the locking set.
        /// </summary>
        public const string LockStudioSimple = "LockStudioSimple";
        public const string LockStudio = "LockStudio";
        public const string UnlockStudio = "UnlockStudio";      
        public const string LockedWaitForProcessExit = "LockedWaitForProcessExit";
        #endregion // Locking services

        #region Explorer runtime

        public const string PredecessorVisibleToogle = "PredecessorVisibleToogle";
        public const string ExplorerShowLines = "ExplorerShowLines";

        #endregion


        #region Device commands
        public const string DeviceDownload = "DeviceDownload";
        public const string DeviceDownloadAllRecords = "DeviceDownloadAllRecords";
        public const string DeviceDownloadAllConfigs = "DeviceDownloadAllConfigs";

        public const string DeviceUpload = "DeviceUpload";
        public const string DeviceControl2="DeviceControl2";
        /// <summary>
        /// The Exctract spelling runs through both the names and the values of this group, while
        /// the Courier and Modbus entries use Extract. The two spellings are different identifiers
        /// and must not be mixed.
        /// </summary>
        public const string DeviceExctract = "DeviceExctract";
        public const string DeviceCourierExtractEvents = "DeviceCourierExtractEvents";
        public const string DeviceModbusExtractEvents = "DeviceModbusExtractEvents";
        public const string DeviceExctractOverloadEvents = "DeviceExctractOverloadEvents";
        public const string DeviceExctractGroundEvents = "DeviceExctractGroundEvents";
        public const string DeviceExctractOperateEvents = "DeviceExctractOperateEvents";
        public const string DeviceExctractDiagnosticEvents = "DeviceExctractDiagnosticEvents";
        public const string DeviceExctractMonitorEvents = "DeviceExctractMonitorEvents";
        public const string DeviceCourierExtractDisturbances = "DeviceCourierExtractDisturbances";
        public const string DeviceCourierExtractDNP = "DeviceCourierExtractDNP";
        public const string DeviceIEC103ImportSfd = "DeviceIEC103ImportSfd";
        public const string DeviceIEC103ExtractDisturbances = "DeviceIEC103ExtractDisturbances";
        public const string DeviceModbusExtractDisturbances = "DeviceModbusExtractDisturbances";
        /// <summary>
        /// These three field names leave out TSI, but their values include it. For example,
        /// DeviceExtractSettings holds DeviceTSIExtractSettings.
        /// </summary>
        public const string DeviceExtractSettings = "DeviceTSIExtractSettings";
        public const string DeviceExtractDefaultSettings = "DeviceTSIExtractDefaultSettings";
        public const string DeviceExtractPSL = "DeviceTSIExtractPSL";
        public const string DeviceSchedule = "DeviceSchedule";
        public const string DeviceValidate = "DeviceValidate";

        #endregion // Device commands

        #region Folder commands

        public const string FolderExplore = "FolderExplore";

        #endregion // Folder commands

        #region File Upload commands

        /// <summary>
        /// FileUploadMenu and FileUploadEPro share the FileUpload prefix and differ only in their
        /// last word.
        /// </summary>
        public const string FileUploadMenu = "FileUploadMenu";
        public const string FileUploadEPro = "FileUploadEPro";

        #endregion

        #region Settings File commands
        public const string SettingsFileExport = "SettingsFileExport";
        public const string SettingsFileImport = "SettingsFileImport";

        public const string FileExportICD = "FileExportICD";
        public const string FileImportMCL = "FileImportMCL";

        /// <summary>
        /// The three converters share the pattern File + protocol + ConvertSettingsFile and differ
        /// only by Iec103, Modbus or Courier.
        /// </summary>
        public const string FileIec103ConvertSettingsFile = "FileIec103ConvertSettingsFile";
        public const string FileModbusConvertSettingsFile = "FileModbusConvertSettingsFile";
        public const string FileCourierConvertSettingsFile = "FileCourierConvertSettingsFile";
        public const string FileSaveInPrintFile = "FileSaveInPrintFile";
        public const string FileSaveInPrintFileWithUserNotes = "FileSaveInPrintFileWithUserNotes";

        /// <summary>
        /// CyclicReadOut is declared in the settings-file region, although its value does not share
        /// that region's File or SettingsFile prefix.
        /// </summary>
        public const string CyclicReadOut = "CyclicReadOut";
        #endregion // Settings File commands

        #region Disturbances file commands
        public const string FileDisturbancesSaveAs = "FileDisturbancesSaveAs";
        #endregion // Disturbances file commands

        #region Global commands

        public const string CopyElement = "CopyElement";
        public const string CutElement = "CutElement";
        public const string PasteElement = "PasteElement";
        public const string ConnectionTest = "ConnectionTest";
        public const string DisassociateDevice = "DisassociateDevice";
        public const string Dial = "Dial";
        public const string HangUp = "HangUp";
        public const string Connect = "Connect";
        public const string Disconnect = "Disconnect";
        /// <summary>
        /// The settings-file and DNP comparison commands form matching groups of four: To,
        /// Reselect, Files and WithExternal. Each has a distinct value for its file kind.
        /// </summary>
        public const string CompareSettingsFileTo = "CompareSettingsFileTo";
        public const string CompareSettingsFileReselect = "CompareSettingsFileReselect";
        public const string CompareSettingsFiles = "CompareSettingsFiles";
        public const string CompareSettingsFileWithExternal = "CompareSettingsFileWithExternal";
        public const string CompareDnpFileTo = "CompareDnpFileTo";
        public const string CompareDnpFileReselect = "CompareDnpFileReselect";
        public const string CompareDnpFiles = "CompareDnpFiles";
        public const string CompareDnpFileWithExternal = "CompareDnpFileWithExternal";
        public const string ConvertDnpFile = "ConvertDnpFile";
        public const string OpenFileSettings = "OpenFileSettings";
        public const string OpenFileEvents = "OpenFileEvents";
        public const string ReadDataModelIec103 = "ReadDataModelIec103";
        public const string SendDataModelIec103 = "SendDataModelIec103";
        public const string SendCustomizedBayIec103 = "SendCustomizedBayIec103";

        public const string FileFolderOperation = "FileFolderOperation";

        /// <summary>
        /// Exit and ExitStartPage are different values, as are DialogAboutShow and
        /// DialogAboutShowStartPage, so the start-page variants stay separate identifiers.
        /// </summary>
        public const string Exit = "Exit";
        public const string ExitStartPage = "ExitStartPage";
        public const string LogOffDevice = "LogOffDevice";

        #endregion

        #region IEC103 Ext Platform commands
        /// <summary>
        /// These two field names carry the Iec103ExtendedPlatform prefix, but their values start
        /// with BTC. The other four entries in this region keep the prefix in the value as well.
        /// </summary>
        public const string Iec103ExtendedPlatformBTCConvertToBinaryFile = "BTCConvertToBinaryFile";
        public const string Iec103ExtendedPlatformBTCConvertBTCToBinaryFile = "BTCConvertBTCToBinaryFile";
        public const string Iec103ExtendedPlatformRestartDevice = "Iec103ExtendedPlatformRestartDevice";
        public const string Iec103ExtendedPlatformExtractDefaultFiles = "Iec103ExtendedPlatformExtractDefaultFiles";
        public const string Iec103ExtendedPlatformExtractCustomizedFiles = "Iec103ExtendedPlatformExtractCustomizedFiles";
        public const string Iec103ExtendedPlatformSendFirmware = "Iec103ExtendedPlatformSendFirmware";

        #endregion

        public const string ConnectionNodeDelete = "ConnectionNodeDelete";
        public const string ConnectionNodeRemove = "ConnectionNodeRemove";

        /// <summary>
        /// Only the modem value equals its field name. The Ethernet and Serial values insert
        /// IEC103; for example, IndicateActiveSerialConnectionDisconnected holds
        /// IndicateActiveIEC103SerialConnectionDisconnected.
        /// </summary>
        public const string IndicateActiveModemConnectionDisconnected = "IndicateActiveModemConnectionDisconnected";
        public const string IndicateActiveEthernetConnectionDisconnected = "IndicateActiveIEC103EthernetConnectionDisconnected";
        public const string IndicateActiveSerialConnectionDisconnected = "IndicateActiveIEC103SerialConnectionDisconnected";
         public const string NodeModifySFTPExtPlatformConnection = "NodeModifySFTPExtPlatformConnection";
        public const string ScanNetwork = "ScanNetwork";
        public const string ImportScanedDevice = "ImportScanedDevice";
        public const string AddImportedDevice = "AddImportedDevice";
        public const string ExportSclEd2File = "ExportSclEd2File";
        public const string VerifyCid = "VerifyCid";
        public const string ExtractActiveBankEd2 = "ExtractActiveBankEd2";
        public const string ExtractInActiveBankEd2 = "ExtractInActiveBankEd2";

        /// <summary>
        /// The two edition switches differ only in their final digit, 1 or 2, in both name and
        /// value.
        /// </summary>
        public const string CALVITECPx40SwitchToEdition1 = "CALVITECPx40SwitchToEdition1";
        public const string CALVITECPx40SwitchToEdition2 = "CALVITECPx40SwitchToEdition2";

        public const string UpdateDesignVersion = "UpdateDesignVersion";
        public const string LogFileDesignVersion = "LogFileDesignVersion";
        /// <summary>
        /// All six S30 values begin with @, which a field name cannot contain, so any text compared
        /// against them must include that leading character.
        /// </summary>
        public const string S30ManageStations = "@S30ManageStations";
        public const string S30ReadFiles = "@S30ReadFiles";
        public const string S30CreateProtText = "@S30CreateProtText";
        public const string S30CreateProtExcel = "@S30CreateProtExcel";
        public const string S30ShowStationNames = "@S30ShowStationNames";
        public const string S30DeleteStation = "@S30DeleteStation";
        public const string CyclicSubstationScan = "CyclicSubstationScan";

        public const string SynchronizeSystem = "SynchronizeSystem";

        /// <summary>
        /// The four SafeRepository values share that prefix and differ only in their last word:
        /// Login, Send, Add or Browse.
        /// </summary>
        public const string SafeRepositoryLogin = "SafeRepositoryLogin";
        public const string SafeRepositorySend = "SafeRepositorySend";
        public const string SafeRepositoryAdd = "SafeRepositoryAdd";
        public const string SafeRepositoryBrowse = "SafeRepositoryBrowse";


        public const string PropagateTemplateFiles = "PropagateTemplateFiles";
        public const string TemplateManagement = "TemplateManagement";
        public const string CopyAsTemplate = "CopyAsTemplate";
        public const string ConvertSettingsFiles = "ConvertSettingsFiles";
        public const string P30SaveInPrintFiles = "P30SaveInPrintFiles";
        public const string ExportFiles = "ExportFiles";
        /// <summary>
        /// The value here is ExtractIEC61850Log; it drops the Iec103 prefix that the field name
        /// carries.
        /// </summary>
        public const string Iec103ExtractIEC61850Log = "ExtractIEC61850Log";
    }
}
