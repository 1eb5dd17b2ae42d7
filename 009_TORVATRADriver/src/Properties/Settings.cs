namespace TORVATRA.Driver.Properties
{
    /// <summary>
    /// Settings of the data-model driver: file and folder names of the model trees, registry keys, file tags, and the user's download options.
    /// </summary>
    public sealed partial class Settings : global::System.Configuration.ApplicationSettingsBase
    {
        private static Settings defaultInstance = ((Settings)(global::System.Configuration.ApplicationSettingsBase.Synchronized(new Settings())));

        public static Settings Default
        {
            get
            {
                return defaultInstance;
            }
        }

        [global::System.Configuration.ApplicationScopedSettingAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("Index")]
        public string IndexPath
        {
            get
            {
                return ((string)(this["IndexPath"]));
            }
        }

        [global::System.Configuration.ApplicationScopedSettingAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("index.xml")]
        public string IndexFileName
        {
            get
            {
                return ((string)(this["IndexFileName"]));
            }
        }

        [global::System.Configuration.ApplicationScopedSettingAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("index.7z")]
        public string CompressedIndexFileName
        {
            get
            {
                return ((string)(this["CompressedIndexFileName"]));
            }
        }

        [global::System.Configuration.ApplicationScopedSettingAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("DataModels.7z")]
        public string CompressedDataModelsFileName
        {
            get
            {
                return ((string)(this["CompressedDataModelsFileName"]));
            }
        }

        [global::System.Configuration.ApplicationScopedSettingAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("comment.txt")]
        public string CommentFileName
        {
            get
            {
                return ((string)(this["CommentFileName"]));
            }
        }

        [global::System.Configuration.ApplicationScopedSettingAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("descriptions_{0}.xml")]
        public string DescriptionFileName
        {
            get
            {
                return ((string)(this["DescriptionFileName"]));
            }
        }

        [global::System.Configuration.ApplicationScopedSettingAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("descriptions.xml")]
        public string DescriptionIndexFile
        {
            get
            {
                return ((string)(this["DescriptionIndexFile"]));
            }
        }

        [global::System.Configuration.ApplicationScopedSettingAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("source.xml")]
        public string SourceFileName
        {
            get
            {
                return ((string)(this["SourceFileName"]));
            }
        }

        [global::System.Configuration.ApplicationScopedSettingAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("Service")]
        public string ServiceDataDirectoryName
        {
            get
            {
                return ((string)(this["ServiceDataDirectoryName"]));
            }
        }

        [global::System.Configuration.ApplicationScopedSettingAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("SOFTWARE\\Melrovex")]
        public string RegistryKeyName
        {
            get
            {
                return ((string)(this["RegistryKeyName"]));
            }
        }

        [global::System.Configuration.ApplicationScopedSettingAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("Courier")]
        public string CourierDataModelsRegistryKey
        {
            get
            {
                return ((string)(this["CourierDataModelsRegistryKey"]));
            }
        }

        [global::System.Configuration.ApplicationScopedSettingAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("IEC870-5-103")]
        public string IEC103DataModelsRegistryKey
        {
            get
            {
                return ((string)(this["IEC103DataModelsRegistryKey"]));
            }
        }

        [global::System.Configuration.ApplicationScopedSettingAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("Modbus")]
        public string ModbusDataModelsRegistryKey
        {
            get
            {
                return ((string)(this["ModbusDataModelsRegistryKey"]));
            }
        }

        [global::System.Configuration.ApplicationScopedSettingAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("InstallDir")]
        public string InstallDirKeyValueName
        {
            get
            {
                return ((string)(this["InstallDirKeyValueName"]));
            }
        }

        [global::System.Configuration.ApplicationScopedSettingAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("Courier")]
        public string CourierPath
        {
            get
            {
                return ((string)(this["CourierPath"]));
            }
        }

        [global::System.Configuration.ApplicationScopedSettingAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("Modbus")]
        public string ModbusPath
        {
            get
            {
                return ((string)(this["ModbusPath"]));
            }
        }

        [global::System.Configuration.ApplicationScopedSettingAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("IEC870-5-103")]
        public string IEC103Path
        {
            get
            {
                return ((string)(this["IEC103Path"]));
            }
        }

        [global::System.Configuration.ApplicationScopedSettingAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("User")]
        public string UserIEC103DModPath
        {
            get
            {
                return ((string)(this["UserIEC103DModPath"]));
            }
        }

        [global::System.Configuration.ApplicationScopedSettingAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("Modbus")]
        public string ModbusInstallPath
        {
            get
            {
                return ((string)(this["ModbusInstallPath"]));
            }
        }

        [global::System.Configuration.ApplicationScopedSettingAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("Courier/Monitor")]
        public string CourierMonitorInstallPath
        {
            get
            {
                return ((string)(this["CourierMonitorInstallPath"]));
            }
        }

        [global::System.Configuration.ApplicationScopedSettingAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("Courier/Settings")]
        public string CourierSettingsInstallPath
        {
            get
            {
                return ((string)(this["CourierSettingsInstallPath"]));
            }
        }

        [global::System.Configuration.ApplicationScopedSettingAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("Courier/DNP")]
        public string CourierDNPInstallPath
        {
            get
            {
                return ((string)(this["CourierDNPInstallPath"]));
            }
        }

        [global::System.Configuration.ApplicationScopedSettingAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("Courier/Goose")]
        public string CourierGooseIstallPath
        {
            get
            {
                return ((string)(this["CourierGooseIstallPath"]));
            }
        }

        [global::System.Configuration.ApplicationScopedSettingAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("Courier/Menu")]
        public string CourierMenuInstallPath
        {
            get
            {
                return ((string)(this["CourierMenuInstallPath"]));
            }
        }

        [global::System.Configuration.ApplicationScopedSettingAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("Courier/PSL")]
        public string CourierPSLInstallPath
        {
            get
            {
                return ((string)(this["CourierPSLInstallPath"]));
            }
        }

        [global::System.Configuration.ApplicationScopedSettingAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("Courier/RDF")]
        public string CourierRDFInstallPath
        {
            get
            {
                return ((string)(this["CourierRDFInstallPath"]));
            }
        }

        [global::System.Configuration.ApplicationScopedSettingAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("Courier/ICD")]
        public string ICDInstallPath
        {
            get
            {
                return ((string)(this["ICDInstallPath"]));
            }
        }

        [global::System.Configuration.ApplicationScopedSettingAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("Model:")]
        public string CourierModelTag
        {
            get
            {
                return ((string)(this["CourierModelTag"]));
            }
        }

        [global::System.Configuration.ApplicationScopedSettingAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("S1 Format:")]
        public string CourierS1FormatTag
        {
            get
            {
                return ((string)(this["CourierS1FormatTag"]));
            }
        }

        [global::System.Configuration.ApplicationScopedSettingAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("S1 Version:")]
        public string CourierS1VersionTag
        {
            get
            {
                return ((string)(this["CourierS1VersionTag"]));
            }
        }

        [global::System.Configuration.ApplicationScopedSettingAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("S1 Language:")]
        public string CourierS1LangTag
        {
            get
            {
                return ((string)(this["CourierS1LangTag"]));
            }
        }

        [global::System.Configuration.ApplicationScopedSettingAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("S1 Model:")]
        public string CourierS1ModelTag
        {
            get
            {
                return ((string)(this["CourierS1ModelTag"]));
            }
        }

        [global::System.Configuration.ApplicationScopedSettingAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("Language:")]
        public string CourierLangTag
        {
            get
            {
                return ((string)(this["CourierLangTag"]));
            }
        }

        [global::System.Configuration.ApplicationScopedSettingAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("Date:")]
        public string CourierDateTag
        {
            get
            {
                return ((string)(this["CourierDateTag"]));
            }
        }

        [global::System.Configuration.ApplicationScopedSettingAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("Software Issue:")]
        public string CourierSoftwareIssueTag
        {
            get
            {
                return ((string)(this["CourierSoftwareIssueTag"]));
            }
        }

        [global::System.Configuration.ApplicationScopedSettingAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("Creation Program:")]
        public string CourierCreationProgramTag
        {
            get
            {
                return ((string)(this["CourierCreationProgramTag"]));
            }
        }

        [global::System.Configuration.ApplicationScopedSettingAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("[")]
        public string DBFFileSupportedModelNumberStartFormat
        {
            get
            {
                return ((string)(this["DBFFileSupportedModelNumberStartFormat"]));
            }
        }

        [global::System.Configuration.ApplicationScopedSettingAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("]")]
        public string DBFFileSupportedModelNumberEndFormat
        {
            get
            {
                return ((string)(this["DBFFileSupportedModelNumberEndFormat"]));
            }
        }

        [global::System.Configuration.ApplicationScopedSettingAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("IED")]
        public string ICDFileIEDElementName
        {
            get
            {
                return ((string)(this["ICDFileIEDElementName"]));
            }
        }

        [global::System.Configuration.ApplicationScopedSettingAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("Private")]
        public string ICDFilePrivateElementName
        {
            get
            {
                return ((string)(this["ICDFilePrivateElementName"]));
            }
        }

        [global::System.Configuration.ApplicationScopedSettingAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("type")]
        public string ICDFileElementAttributeName
        {
            get
            {
                return ((string)(this["ICDFileElementAttributeName"]));
            }
        }

        [global::System.Configuration.ApplicationScopedSettingAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("Melrovex-DataModel")]
        public string ICDFileElementAttributeContent
        {
            get
            {
                return ((string)(this["ICDFileElementAttributeContent"]));
            }
        }

        [global::System.Configuration.ApplicationScopedSettingAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("Lang_")]
        public string ModbusLanguagePathIdentifier
        {
            get
            {
                return ((string)(this["ModbusLanguagePathIdentifier"]));
            }
        }

        [global::System.Configuration.ApplicationScopedSettingAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("English")]
        public string ModbusLangEnglish
        {
            get
            {
                return ((string)(this["ModbusLangEnglish"]));
            }
        }

        [global::System.Configuration.ApplicationScopedSettingAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("French")]
        public string ModbusLangFrench
        {
            get
            {
                return ((string)(this["ModbusLangFrench"]));
            }
        }

        [global::System.Configuration.ApplicationScopedSettingAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("German")]
        public string ModbusLangGerman
        {
            get
            {
                return ((string)(this["ModbusLangGerman"]));
            }
        }

        [global::System.Configuration.ApplicationScopedSettingAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("Deutsch")]
        public string ModbusLangDeutsch
        {
            get
            {
                return ((string)(this["ModbusLangDeutsch"]));
            }
        }

        [global::System.Configuration.ApplicationScopedSettingAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("Spanish")]
        public string ModbusLangSpanish
        {
            get
            {
                return ((string)(this["ModbusLangSpanish"]));
            }
        }

        [global::System.Configuration.ApplicationScopedSettingAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("Russian")]
        public string ModbusLangRussian
        {
            get
            {
                return ((string)(this["ModbusLangRussian"]));
            }
        }

        [global::System.Configuration.ApplicationScopedSettingAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("Polish")]
        public string ModbusLangPolish
        {
            get
            {
                return ((string)(this["ModbusLangPolish"]));
            }
        }

        [global::System.Configuration.ApplicationScopedSettingAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("Chinese")]
        public string ModbusLangChinese
        {
            get
            {
                return ((string)(this["ModbusLangChinese"]));
            }
        }

        [global::System.Configuration.ApplicationScopedSettingAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("Italian")]
        public string ModbusLangItalian
        {
            get
            {
                return ((string)(this["ModbusLangItalian"]));
            }
        }

        [global::System.Configuration.ApplicationScopedSettingAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("5.1.0.0")]
        public string ExportIndexVersion
        {
            get
            {
                return ((string)(this["ExportIndexVersion"]));
            }
        }

        [global::System.Configuration.ApplicationScopedSettingAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("3.2.0.0")]
        public string ExportV32IndexVersion
        {
            get
            {
                return ((string)(this["ExportV32IndexVersion"]));
            }
        }

        [global::System.Configuration.ApplicationScopedSettingAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("")]
        public string DefaultServerToken
        {
            get
            {
                return ((string)(this["DefaultServerToken"]));
            }
        }

        [global::System.Configuration.UserScopedSettingAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("")]
        public string DownloadTempPath
        {
            get
            {
                return ((string)(this["DownloadTempPath"]));
            }
            set
            {
                this["DownloadTempPath"] = value;
            }
        }

        [global::System.Configuration.UserScopedSettingAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("3")]
        public int TryNumber
        {
            get
            {
                return ((int)(this["TryNumber"]));
            }
            set
            {
                this["TryNumber"] = value;
            }
        }

        [global::System.Configuration.UserScopedSettingAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("4")]
        public int MaxParallelDownloadConnections
        {
            get
            {
                return ((int)(this["MaxParallelDownloadConnections"]));
            }
            set
            {
                this["MaxParallelDownloadConnections"] = value;
            }
        }

        [global::System.Configuration.UserScopedSettingAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("True")]
        public bool CheckIndexVersion
        {
            get
            {
                return ((bool)(this["CheckIndexVersion"]));
            }
            set
            {
                this["CheckIndexVersion"] = value;
            }
        }

        [global::System.Configuration.UserScopedSettingAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("False")]
        public bool PromoteOnClosing
        {
            get
            {
                return ((bool)(this["PromoteOnClosing"]));
            }
            set
            {
                this["PromoteOnClosing"] = value;
            }
        }

        [global::System.Configuration.UserScopedSettingAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("False")]
        public bool UseProxyAuthentication
        {
            get
            {
                return ((bool)(this["UseProxyAuthentication"]));
            }
            set
            {
                this["UseProxyAuthentication"] = value;
            }
        }

        [global::System.Configuration.UserScopedSettingAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("")]
        public string ProxyLogin
        {
            get
            {
                return ((string)(this["ProxyLogin"]));
            }
            set
            {
                this["ProxyLogin"] = value;
            }
        }

        [global::System.Configuration.UserScopedSettingAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("")]
        public string ProxyPassword
        {
            get
            {
                return ((string)(this["ProxyPassword"]));
            }
            set
            {
                this["ProxyPassword"] = value;
            }
        }

        [global::System.Configuration.UserScopedSettingAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("")]
        public string TempReportsDataPath
        {
            get
            {
                return ((string)(this["TempReportsDataPath"]));
            }
            set
            {
                this["TempReportsDataPath"] = value;
            }
        }

        [global::System.Configuration.UserScopedSettingAttribute()]
        [global::System.Configuration.DefaultSettingValueAttribute("False")]
        public bool TempDataExists
        {
            get
            {
                return ((bool)(this["TempDataExists"]));
            }
            set
            {
                this["TempDataExists"] = value;
            }
        }
    }
}
