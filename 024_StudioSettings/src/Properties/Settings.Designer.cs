// The settings class of Studio.Settings (missing from the code base), written from its callers:
// every setting they read or write, with its default.
namespace Studio.Settings.Properties {
    
    
    public sealed partial class Settings : global::System.Configuration.ApplicationSettingsBase {
        
        private static Settings defaultInstance = ((Settings)(global::System.Configuration.ApplicationSettingsBase.Synchronized(new Settings())));
        
        public static Settings Default {
            get {
                return defaultInstance;
            }
        }
        
        [global::System.Configuration.UserScopedSettingAttribute()]
        [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("True")]
        public bool ApplicationFirstStart {
            get {
                return ((bool)(this["ApplicationFirstStart"]));
            }
            set {
                this["ApplicationFirstStart"] = value;
            }
        }
        
        [global::System.Configuration.UserScopedSettingAttribute()]
        [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("")]
        public string CapeCommonFolder {
            get {
                return ((string)(this["CapeCommonFolder"]));
            }
            set {
                this["CapeCommonFolder"] = value;
            }
        }
        
        [global::System.Configuration.ApplicationScopedSettingAttribute()]
        [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("False")]
        public bool ComtradeAddLocationToFileName {
            get {
                return ((bool)(this["ComtradeAddLocationToFileName"]));
            }
        }
        
        [global::System.Configuration.ApplicationScopedSettingAttribute()]
        [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("")]
        public string ComtradeCompany {
            get {
                return ((string)(this["ComtradeCompany"]));
            }
        }
        
        [global::System.Configuration.ApplicationScopedSettingAttribute()]
        [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("DDMMYY")]
        public global::Studio.Settings.ComtradeFileNameFormat ComtradeFileNameOutputFormat {
            get {
                return ((global::Studio.Settings.ComtradeFileNameFormat)(this["ComtradeFileNameOutputFormat"]));
            }
        }
        
        [global::System.Configuration.ApplicationScopedSettingAttribute()]
        [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("0")]
        public string ComtradeTimeCode {
            get {
                return ((string)(this["ComtradeTimeCode"]));
            }
        }
        
        [global::System.Configuration.UserScopedSettingAttribute()]
        [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("YYYY.MM.DD")]
        public string DateFormatInEventLogs {
            get {
                return ((string)(this["DateFormatInEventLogs"]));
            }
            set {
                this["DateFormatInEventLogs"] = value;
            }
        }
        
        [global::System.Configuration.UserScopedSettingAttribute()]
        [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("True")]
        public bool DisplayConfirmationOfSuccessfulFileOp {
            get {
                return ((bool)(this["DisplayConfirmationOfSuccessfulFileOp"]));
            }
            set {
                this["DisplayConfirmationOfSuccessfulFileOp"] = value;
            }
        }
        
        [global::System.Configuration.UserScopedSettingAttribute()]
        [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("False")]
        public bool DnpFilterOnlyEditable {
            get {
                return ((bool)(this["DnpFilterOnlyEditable"]));
            }
            set {
                this["DnpFilterOnlyEditable"] = value;
            }
        }
        
        [global::System.Configuration.UserScopedSettingAttribute()]
        [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("False")]
        public bool DnpFilterOnlyModified {
            get {
                return ((bool)(this["DnpFilterOnlyModified"]));
            }
            set {
                this["DnpFilterOnlyModified"] = value;
            }
        }
        
        [global::System.Configuration.UserScopedSettingAttribute()]
        [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("True")]
        public bool DocumentCloseStartPageAfterSystemLoad {
            get {
                return ((bool)(this["DocumentCloseStartPageAfterSystemLoad"]));
            }
            set {
                this["DocumentCloseStartPageAfterSystemLoad"] = value;
            }
        }
        
        [global::System.Configuration.UserScopedSettingAttribute()]
        [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("True")]
        public bool DocumentShowStartPageAtStartup {
            get {
                return ((bool)(this["DocumentShowStartPageAtStartup"]));
            }
            set {
                this["DocumentShowStartPageAtStartup"] = value;
            }
        }
        
        [global::System.Configuration.UserScopedSettingAttribute()]
        [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
        public global::Studio.Settings.SerializableDictionary EventFilterDictionary {
            get {
                return ((global::Studio.Settings.SerializableDictionary)(this["EventFilterDictionary"]));
            }
            set {
                this["EventFilterDictionary"] = value;
            }
        }
        
        [global::System.Configuration.UserScopedSettingAttribute()]
        [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("True")]
        public bool ExplorerDisplayFilesExtensions {
            get {
                return ((bool)(this["ExplorerDisplayFilesExtensions"]));
            }
            set {
                this["ExplorerDisplayFilesExtensions"] = value;
            }
        }
        
        [global::System.Configuration.UserScopedSettingAttribute()]
        [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("True")]
        public bool ExplorerDisplayLongFileNames {
            get {
                return ((bool)(this["ExplorerDisplayLongFileNames"]));
            }
            set {
                this["ExplorerDisplayLongFileNames"] = value;
            }
        }
        
        [global::System.Configuration.UserScopedSettingAttribute()]
        [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("False")]
        public bool ExplorerItemShowACLevel {
            get {
                return ((bool)(this["ExplorerItemShowACLevel"]));
            }
            set {
                this["ExplorerItemShowACLevel"] = value;
            }
        }
        
        [global::System.Configuration.UserScopedSettingAttribute()]
        [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("True")]
        public bool ExplorerItemShowExplorer {
            get {
                return ((bool)(this["ExplorerItemShowExplorer"]));
            }
            set {
                this["ExplorerItemShowExplorer"] = value;
            }
        }
        
        [global::System.Configuration.UserScopedSettingAttribute()]
        [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("False")]
        public bool ExplorerItemShowPredecessor {
            get {
                return ((bool)(this["ExplorerItemShowPredecessor"]));
            }
            set {
                this["ExplorerItemShowPredecessor"] = value;
            }
        }
        
        [global::System.Configuration.UserScopedSettingAttribute()]
        [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("True")]
        public bool ExplorerShowTreeViewLines {
            get {
                return ((bool)(this["ExplorerShowTreeViewLines"]));
            }
            set {
                this["ExplorerShowTreeViewLines"] = value;
            }
        }
        
        [global::System.Configuration.UserScopedSettingAttribute()]
        [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("False")]
        public bool ExportShortFileNames {
            get {
                return ((bool)(this["ExportShortFileNames"]));
            }
            set {
                this["ExportShortFileNames"] = value;
            }
        }
        
        [global::System.Configuration.ApplicationScopedSettingAttribute()]
        [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("s1s")]
        public string FileExtenstionSystem {
            get {
                return ((string)(this["FileExtenstionSystem"]));
            }
        }
        
        [global::System.Configuration.ApplicationScopedSettingAttribute()]
        [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("s1a")]
        public string FileExtenstionSystemArchive {
            get {
                return ((string)(this["FileExtenstionSystemArchive"]));
            }
        }
        
        [global::System.Configuration.UserScopedSettingAttribute()]
        [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("False")]
        public bool IEC103AddTelegramFilePrefix {
            get {
                return ((bool)(this["IEC103AddTelegramFilePrefix"]));
            }
            set {
                this["IEC103AddTelegramFilePrefix"] = value;
            }
        }
        
        [global::System.Configuration.UserScopedSettingAttribute()]
        [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("False")]
        public bool IEC103AddTelegramFileSuffix {
            get {
                return ((bool)(this["IEC103AddTelegramFileSuffix"]));
            }
            set {
                this["IEC103AddTelegramFileSuffix"] = value;
            }
        }
        
        [global::System.Configuration.UserScopedSettingAttribute()]
        [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("False")]
        public bool IEC103DataModelLanguage {
            get {
                return ((bool)(this["IEC103DataModelLanguage"]));
            }
            set {
                this["IEC103DataModelLanguage"] = value;
            }
        }
        
        [global::System.Configuration.ApplicationScopedSettingAttribute()]
        [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("")]
        public string IEC103LogDir {
            get {
                return ((string)(this["IEC103LogDir"]));
            }
        }
        
        [global::System.Configuration.ApplicationScopedSettingAttribute()]
        [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("{0}-{1}")]
        public string IEC103PresentedTypeAndModelNameFormat {
            get {
                return ((string)(this["IEC103PresentedTypeAndModelNameFormat"]));
            }
        }
        
        [global::System.Configuration.UserScopedSettingAttribute()]
        [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("False")]
        public bool IEC103RecordTelegramToSingleLocation {
            get {
                return ((bool)(this["IEC103RecordTelegramToSingleLocation"]));
            }
            set {
                this["IEC103RecordTelegramToSingleLocation"] = value;
            }
        }
        
        [global::System.Configuration.UserScopedSettingAttribute()]
        [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("Telegrams.txt")]
        public string IEC103TelegramFile {
            get {
                return ((string)(this["IEC103TelegramFile"]));
            }
            set {
                this["IEC103TelegramFile"] = value;
            }
        }
        
        [global::System.Configuration.UserScopedSettingAttribute()]
        [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("")]
        public string IEC103TelegramFolder {
            get {
                return ((string)(this["IEC103TelegramFolder"]));
            }
            set {
                this["IEC103TelegramFolder"] = value;
            }
        }
        
        [global::System.Configuration.UserScopedSettingAttribute()]
        [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("False")]
        public bool IEC103TelegramRecording {
            get {
                return ((bool)(this["IEC103TelegramRecording"]));
            }
            set {
                this["IEC103TelegramRecording"] = value;
            }
        }
        
        [global::System.Configuration.UserScopedSettingAttribute()]
        [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("")]
        public string ImportSclFileCommonFolder {
            get {
                return ((string)(this["ImportSclFileCommonFolder"]));
            }
            set {
                this["ImportSclFileCommonFolder"] = value;
            }
        }
        
        [global::System.Configuration.ApplicationScopedSettingAttribute()]
        [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("Global\\LANRATECInstancesMutex")]
        public string LANRATECGlobalMutex {
            get {
                return ((string)(this["LANRATECGlobalMutex"]));
            }
        }
        
        [global::System.Configuration.ApplicationScopedSettingAttribute()]
        [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("Global\\LANRATECInstancesSemaphore")]
        public string LANRATECGlobalSemaphore {
            get {
                return ((string)(this["LANRATECGlobalSemaphore"]));
            }
        }
        
        [global::System.Configuration.ApplicationScopedSettingAttribute()]
        [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("en-GB")]
        public string Language {
            get {
                return ((string)(this["Language"]));
            }
        }
        
        [global::System.Configuration.UserScopedSettingAttribute()]
        [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("0, 0")]
        public global::System.Drawing.Point MeaFormPosition {
            get {
                return ((global::System.Drawing.Point)(this["MeaFormPosition"]));
            }
            set {
                this["MeaFormPosition"] = value;
            }
        }
        
        [global::System.Configuration.UserScopedSettingAttribute()]
        [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("0, 0")]
        public global::System.Drawing.Size MeaFormSize {
            get {
                return ((global::System.Drawing.Size)(this["MeaFormSize"]));
            }
            set {
                this["MeaFormSize"] = value;
            }
        }
        
        [global::System.Configuration.ApplicationScopedSettingAttribute()]
        [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("3.0")]
        public string MinDBVersion {
            get {
                return ((string)(this["MinDBVersion"]));
            }
        }
        
        [global::System.Configuration.ApplicationScopedSettingAttribute()]
        [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("LANRATECReady")]
        public string MutexLANRATECReady {
            get {
                return ((string)(this["MutexLANRATECReady"]));
            }
        }
        
        [global::System.Configuration.ApplicationScopedSettingAttribute()]
        [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("mdb")]
        public string OldFileExtenstionSystem {
            get {
                return ((string)(this["OldFileExtenstionSystem"]));
            }
        }
        
        [global::System.Configuration.ApplicationScopedSettingAttribute()]
        [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("zip")]
        public string OldFileExtenstionSystemArchive {
            get {
                return ((string)(this["OldFileExtenstionSystemArchive"]));
            }
        }
        
        [global::System.Configuration.ApplicationScopedSettingAttribute()]
        [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("")]
        public string P30SftpClientConnectionString {
            get {
                return ((string)(this["P30SftpClientConnectionString"]));
            }
        }
        
        [global::System.Configuration.UserScopedSettingAttribute()]
        [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("True")]
        public bool PromptBeforeClosingApp {
            get {
                return ((bool)(this["PromptBeforeClosingApp"]));
            }
            set {
                this["PromptBeforeClosingApp"] = value;
            }
        }
        
        [global::System.Configuration.UserScopedSettingAttribute()]
        [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("True")]
        public bool PromptIfDeviceIsNotSupported {
            get {
                return ((bool)(this["PromptIfDeviceIsNotSupported"]));
            }
            set {
                this["PromptIfDeviceIsNotSupported"] = value;
            }
        }
        
        [global::System.Configuration.UserScopedSettingAttribute()]
        [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("False")]
        public bool RestoreProject {
            get {
                return ((bool)(this["RestoreProject"]));
            }
            set {
                this["RestoreProject"] = value;
            }
        }
        
        [global::System.Configuration.UserScopedSettingAttribute()]
        [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("False")]
        public bool RestoreProjectReady {
            get {
                return ((bool)(this["RestoreProjectReady"]));
            }
            set {
                this["RestoreProjectReady"] = value;
            }
        }
        
        [global::System.Configuration.ApplicationScopedSettingAttribute()]
        [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("index.htm")]
        public string S1StudioWebHelpIndexFile {
            get {
                return ((string)(this["S1StudioWebHelpIndexFile"]));
            }
        }
        
        [global::System.Configuration.UserScopedSettingAttribute()]
        [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("False")]
        public bool SafeRepositoryEnabled {
            get {
                return ((bool)(this["SafeRepositoryEnabled"]));
            }
            set {
                this["SafeRepositoryEnabled"] = value;
            }
        }
        
        [global::System.Configuration.ApplicationScopedSettingAttribute()]
        [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("False")]
        public bool SendDefaultPassword {
            get {
                return ((bool)(this["SendDefaultPassword"]));
            }
        }
        
        [global::System.Configuration.UserScopedSettingAttribute()]
        [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("True")]
        public bool SettingsCompareRaportColumnAddress {
            get {
                return ((bool)(this["SettingsCompareRaportColumnAddress"]));
            }
            set {
                this["SettingsCompareRaportColumnAddress"] = value;
            }
        }
        
        [global::System.Configuration.UserScopedSettingAttribute()]
        [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("True")]
        public bool SettingsCompareRaportColumnFile1MenuText {
            get {
                return ((bool)(this["SettingsCompareRaportColumnFile1MenuText"]));
            }
            set {
                this["SettingsCompareRaportColumnFile1MenuText"] = value;
            }
        }
        
        [global::System.Configuration.UserScopedSettingAttribute()]
        [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("True")]
        public bool SettingsCompareRaportColumnFile1State {
            get {
                return ((bool)(this["SettingsCompareRaportColumnFile1State"]));
            }
            set {
                this["SettingsCompareRaportColumnFile1State"] = value;
            }
        }
        
        [global::System.Configuration.UserScopedSettingAttribute()]
        [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("True")]
        public bool SettingsCompareRaportColumnFile1Value {
            get {
                return ((bool)(this["SettingsCompareRaportColumnFile1Value"]));
            }
            set {
                this["SettingsCompareRaportColumnFile1Value"] = value;
            }
        }
        
        [global::System.Configuration.UserScopedSettingAttribute()]
        [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("True")]
        public bool SettingsCompareRaportColumnFile2MenuText {
            get {
                return ((bool)(this["SettingsCompareRaportColumnFile2MenuText"]));
            }
            set {
                this["SettingsCompareRaportColumnFile2MenuText"] = value;
            }
        }
        
        [global::System.Configuration.UserScopedSettingAttribute()]
        [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("True")]
        public bool SettingsCompareRaportColumnFile2State {
            get {
                return ((bool)(this["SettingsCompareRaportColumnFile2State"]));
            }
            set {
                this["SettingsCompareRaportColumnFile2State"] = value;
            }
        }
        
        [global::System.Configuration.UserScopedSettingAttribute()]
        [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("True")]
        public bool SettingsCompareRaportColumnFile2Value {
            get {
                return ((bool)(this["SettingsCompareRaportColumnFile2Value"]));
            }
            set {
                this["SettingsCompareRaportColumnFile2Value"] = value;
            }
        }
        
        [global::System.Configuration.UserScopedSettingAttribute()]
        [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("True")]
        public bool SettingsCompareRaportColumnGroupName {
            get {
                return ((bool)(this["SettingsCompareRaportColumnGroupName"]));
            }
            set {
                this["SettingsCompareRaportColumnGroupName"] = value;
            }
        }
        
        [global::System.Configuration.UserScopedSettingAttribute()]
        [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("True")]
        public bool SettingsCompareRaportColumnType {
            get {
                return ((bool)(this["SettingsCompareRaportColumnType"]));
            }
            set {
                this["SettingsCompareRaportColumnType"] = value;
            }
        }
        
        [global::System.Configuration.UserScopedSettingAttribute()]
        [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("True")]
        public bool SettingsCompareRaportFilterEqual {
            get {
                return ((bool)(this["SettingsCompareRaportFilterEqual"]));
            }
            set {
                this["SettingsCompareRaportFilterEqual"] = value;
            }
        }
        
        [global::System.Configuration.UserScopedSettingAttribute()]
        [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("True")]
        public bool SettingsCompareRaportFilterLeftOnly {
            get {
                return ((bool)(this["SettingsCompareRaportFilterLeftOnly"]));
            }
            set {
                this["SettingsCompareRaportFilterLeftOnly"] = value;
            }
        }
        
        [global::System.Configuration.UserScopedSettingAttribute()]
        [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("True")]
        public bool SettingsCompareRaportFilterNotEqual {
            get {
                return ((bool)(this["SettingsCompareRaportFilterNotEqual"]));
            }
            set {
                this["SettingsCompareRaportFilterNotEqual"] = value;
            }
        }
        
        [global::System.Configuration.UserScopedSettingAttribute()]
        [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("True")]
        public bool SettingsCompareRaportFilterRightOnly {
            get {
                return ((bool)(this["SettingsCompareRaportFilterRightOnly"]));
            }
            set {
                this["SettingsCompareRaportFilterRightOnly"] = value;
            }
        }
        
        [global::System.Configuration.UserScopedSettingAttribute()]
        [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("False")]
        public bool SettingsFilterOnlyEditable {
            get {
                return ((bool)(this["SettingsFilterOnlyEditable"]));
            }
            set {
                this["SettingsFilterOnlyEditable"] = value;
            }
        }
        
        [global::System.Configuration.UserScopedSettingAttribute()]
        [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("False")]
        public bool SettingsFilterOnlyModified {
            get {
                return ((bool)(this["SettingsFilterOnlyModified"]));
            }
            set {
                this["SettingsFilterOnlyModified"] = value;
            }
        }
        
        [global::System.Configuration.UserScopedSettingAttribute()]
        [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("True")]
        public bool SettingsFilterShowControl {
            get {
                return ((bool)(this["SettingsFilterShowControl"]));
            }
            set {
                this["SettingsFilterShowControl"] = value;
            }
        }
        
        [global::System.Configuration.UserScopedSettingAttribute()]
        [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("True")]
        public bool SettingsFilterShowProtection {
            get {
                return ((bool)(this["SettingsFilterShowProtection"]));
            }
            set {
                this["SettingsFilterShowProtection"] = value;
            }
        }
        
        [global::System.Configuration.UserScopedSettingAttribute()]
        [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("")]
        public string SettingsPrintFooterDisplayText {
            get {
                return ((string)(this["SettingsPrintFooterDisplayText"]));
            }
            set {
                this["SettingsPrintFooterDisplayText"] = value;
            }
        }
        
        [global::System.Configuration.UserScopedSettingAttribute()]
        [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("Center")]
        public global::System.Drawing.StringAlignment SettingsPrintFooterTextAlign {
            get {
                return ((global::System.Drawing.StringAlignment)(this["SettingsPrintFooterTextAlign"]));
            }
            set {
                this["SettingsPrintFooterTextAlign"] = value;
            }
        }
        
        [global::System.Configuration.UserScopedSettingAttribute()]
        [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("")]
        public string SettingsPrintHeaderImagePath {
            get {
                return ((string)(this["SettingsPrintHeaderImagePath"]));
            }
            set {
                this["SettingsPrintHeaderImagePath"] = value;
            }
        }
        
        [global::System.Configuration.UserScopedSettingAttribute()]
        [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("True")]
        public bool SettingsPrintIsDocumentFileNameEnable {
            get {
                return ((bool)(this["SettingsPrintIsDocumentFileNameEnable"]));
            }
            set {
                this["SettingsPrintIsDocumentFileNameEnable"] = value;
            }
        }
        
        [global::System.Configuration.UserScopedSettingAttribute()]
        [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("True")]
        public bool SettingsPrintIsModelNumberEnable {
            get {
                return ((bool)(this["SettingsPrintIsModelNumberEnable"]));
            }
            set {
                this["SettingsPrintIsModelNumberEnable"] = value;
            }
        }
        
        [global::System.Configuration.UserScopedSettingAttribute()]
        [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("True")]
        public bool SettingsPrintIsPageNumbersEnable {
            get {
                return ((bool)(this["SettingsPrintIsPageNumbersEnable"]));
            }
            set {
                this["SettingsPrintIsPageNumbersEnable"] = value;
            }
        }
        
        [global::System.Configuration.UserScopedSettingAttribute()]
        [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("True")]
        public bool SettingsPrintIsPrintDateEnable {
            get {
                return ((bool)(this["SettingsPrintIsPrintDateEnable"]));
            }
            set {
                this["SettingsPrintIsPrintDateEnable"] = value;
            }
        }
        
        [global::System.Configuration.UserScopedSettingAttribute()]
        [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("True")]
        public bool SettingsPrintIsSubstationEnable {
            get {
                return ((bool)(this["SettingsPrintIsSubstationEnable"]));
            }
            set {
                this["SettingsPrintIsSubstationEnable"] = value;
            }
        }
        
        [global::System.Configuration.UserScopedSettingAttribute()]
        [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("True")]
        public bool ShowDisclaimer {
            get {
                return ((bool)(this["ShowDisclaimer"]));
            }
            set {
                this["ShowDisclaimer"] = value;
            }
        }
        
        [global::System.Configuration.ApplicationScopedSettingAttribute()]
        [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("False")]
        public bool StudioLoggerWrapLine {
            get {
                return ((bool)(this["StudioLoggerWrapLine"]));
            }
        }
        
        [global::System.Configuration.UserScopedSettingAttribute()]
        [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("False")]
        public bool SupportPredefinedConn {
            get {
                return ((bool)(this["SupportPredefinedConn"]));
            }
            set {
                this["SupportPredefinedConn"] = value;
            }
        }
        
        [global::System.Configuration.ApplicationScopedSettingAttribute()]
        [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("Systems")]
        public string SystemsDefaultFolderName {
            get {
                return ((string)(this["SystemsDefaultFolderName"]));
            }
        }
        
        [global::System.Configuration.UserScopedSettingAttribute()]
        [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("")]
        public string SystemsDefaultPath {
            get {
                return ((string)(this["SystemsDefaultPath"]));
            }
            set {
                this["SystemsDefaultPath"] = value;
            }
        }
        
        [global::System.Configuration.UserScopedSettingAttribute()]
        [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("True")]
        public bool ValidateAgainstSclSchema {
            get {
                return ((bool)(this["ValidateAgainstSclSchema"]));
            }
            set {
                this["ValidateAgainstSclSchema"] = value;
            }
        }
    }
}
