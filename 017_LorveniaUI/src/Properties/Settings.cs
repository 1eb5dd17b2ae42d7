namespace Lorvenia.UI.Properties
{
    /// <summary>
    /// The user settings of the program: its name, the file filters of the dialogs, the names
    /// inside project archives, and the language.
    /// </summary>
    internal sealed class Settings : global::System.Configuration.ApplicationSettingsBase
    {
        public static Settings Default { get; } = (Settings)Synchronized(new Settings());

        [global::System.Configuration.UserScopedSetting]
        [global::System.Configuration.DefaultSettingValue(@"Lorvenia SettingConverter")]
        public string AppName
        {
            get => (string)this["AppName"];
            set => this["AppName"] = value;
        }

        [global::System.Configuration.UserScopedSetting]
        [global::System.Configuration.DefaultSettingValue(@"Converts relay setting files to P3/P5 devices")]
        public string AppDescription
        {
            get => (string)this["AppDescription"];
            set => this["AppDescription"] = value;
        }

        [global::System.Configuration.UserScopedSetting]
        [global::System.Configuration.DefaultSettingValue(@"")]
        public string CurrentLanguage
        {
            get => (string)this["CurrentLanguage"];
            set => this["CurrentLanguage"] = value;
        }

        [global::System.Configuration.UserScopedSetting]
        [global::System.Configuration.DefaultSettingValue(@"Setting files (*.rpg;*.xml)|*.rpg;*.xml")]
        public string InputExtensionsFilter
        {
            get => (string)this["InputExtensionsFilter"];
            set => this["InputExtensionsFilter"] = value;
        }

        [global::System.Configuration.UserScopedSetting]
        [global::System.Configuration.DefaultSettingValue(@"P3/P5 setting files (*.vf2;*.epz)|*.vf2;*.epz")]
        public string P5ExtensionsFilter
        {
            get => (string)this["P5ExtensionsFilter"];
            set => this["P5ExtensionsFilter"] = value;
        }

        [global::System.Configuration.UserScopedSetting]
        [global::System.Configuration.DefaultSettingValue(@"P3/P5 setting files (*.vf2;*.epz)|*.vf2;*.epz")]
        public string OutputFileExtensions
        {
            get => (string)this["OutputFileExtensions"];
            set => this["OutputFileExtensions"] = value;
        }

        [global::System.Configuration.UserScopedSetting]
        [global::System.Configuration.DefaultSettingValue(@"Conversion templates (*.xml)|*.xml")]
        public string DictionaryExtensionsFilter
        {
            get => (string)this["DictionaryExtensionsFilter"];
            set => this["DictionaryExtensionsFilter"] = value;
        }

        [global::System.Configuration.UserScopedSetting]
        [global::System.Configuration.DefaultSettingValue(@"Mapping projects (*.lmap)|*.lmap")]
        public string MappingWorkspaceExtensionsFilter
        {
            get => (string)this["MappingWorkspaceExtensionsFilter"];
            set => this["MappingWorkspaceExtensionsFilter"] = value;
        }

        [global::System.Configuration.UserScopedSetting]
        [global::System.Configuration.DefaultSettingValue(@"Conversion projects (*.lconv)|*.lconv")]
        public string ConversionWorkspaceExtensionsFilter
        {
            get => (string)this["ConversionWorkspaceExtensionsFilter"];
            set => this["ConversionWorkspaceExtensionsFilter"] = value;
        }

        [global::System.Configuration.UserScopedSetting]
        [global::System.Configuration.DefaultSettingValue(@"")]
        public string ObsoleteMappingWorkspaceExtensionsFilter
        {
            get => (string)this["ObsoleteMappingWorkspaceExtensionsFilter"];
            set => this["ObsoleteMappingWorkspaceExtensionsFilter"] = value;
        }

        [global::System.Configuration.UserScopedSetting]
        [global::System.Configuration.DefaultSettingValue(@"")]
        public string ObsoleteConversionWorkspaceExtensionsFilter
        {
            get => (string)this["ObsoleteConversionWorkspaceExtensionsFilter"];
            set => this["ObsoleteConversionWorkspaceExtensionsFilter"] = value;
        }

        [global::System.Configuration.UserScopedSetting]
        [global::System.Configuration.DefaultSettingValue(@"project.xml")]
        public string ProjectZipName
        {
            get => (string)this["ProjectZipName"];
            set => this["ProjectZipName"] = value;
        }

        [global::System.Configuration.UserScopedSetting]
        [global::System.Configuration.DefaultSettingValue(@"template.xml")]
        public string CTZipName
        {
            get => (string)this["CTZipName"];
            set => this["CTZipName"] = value;
        }

        [global::System.Configuration.UserScopedSetting]
        [global::System.Configuration.DefaultSettingValue(@"Lorvenia\Extracted.{0}")]
        public string ExtractedDirectoryExtension
        {
            get => (string)this["ExtractedDirectoryExtension"];
            set => this["ExtractedDirectoryExtension"] = value;
        }

        [global::System.Configuration.UserScopedSetting]
        [global::System.Configuration.DefaultSettingValue(@"True")]
        public bool WorkspaceRelativePaths
        {
            get => (bool)this["WorkspaceRelativePaths"];
            set => this["WorkspaceRelativePaths"] = value;
        }

        [global::System.Configuration.UserScopedSetting]
        [global::System.Configuration.DefaultSettingValue(@"1.0")]
        public string ConversionTemplateVersion
        {
            get => (string)this["ConversionTemplateVersion"];
            set => this["ConversionTemplateVersion"] = value;
        }

        [global::System.Configuration.UserScopedSetting]
        [global::System.Configuration.DefaultSettingValue(@"{localappdata}\Lorvenia\ConversionTemplate.{timestamp}.xml")]
        public string DefaultExportLocationPattern
        {
            get => (string)this["DefaultExportLocationPattern"];
            set => this["DefaultExportLocationPattern"] = value;
        }
    }
}
