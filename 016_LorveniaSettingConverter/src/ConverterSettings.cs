using Lorvenia.SettingConverter.Consts;
using Lorvenia.SettingConverter.Interface;
using Microsoft.Win32;
using System.Diagnostics;
using System.IO;
using System.Reflection;

namespace Lorvenia.SettingConverter
{
    /// <summary>
    /// Represents the converter settings.
    /// </summary>
    public class ConverterSettings : IConverterSettings
    {
        #region Public members

        /// <summary>
        /// Gets the application product version.
        /// </summary>
        public string ApplicationProductVersion { get; }

        /// <summary>
        /// Gets the application file version.
        /// </summary>
        public string ApplicationFileVersion { get; }

        /// <summary>
        /// Gets or sets the data directory.
        /// </summary>
        public string ApplicationDataDir { get; set; }

        /// <summary>
        /// Gets the path of the conversion templates directory.
        /// </summary>
        public string ConversionTemplatesDir
        {
            get
            {
                // Every data path is relative to ApplicationDataDir, which defaults to the folder
                // of the executing assembly and can be replaced through its setter.
                return Path.Combine(ApplicationDataDir, "ConversionTemplates");
            }
        }

        /// <summary>
        /// Gets the path of the conversion templates schemas directory.
        /// </summary>
        public string ConversionTemplateSchemasDir
        {
            get
            {
                return Path.Combine(ApplicationDataDir, "Schemas");
            }
        }

        /// <summary>
        /// Gets the path of the conversion templates schema file.
        /// </summary>
        public string ConversionTemplateSchemaFilePath
        {
            get
            {
                return Path.Combine(ApplicationDataDir, "Schemas\\ConversionTemplate.xsd");
            }
        }

        /// <summary>
        /// Gets the path of the conversion templates transformations directory.
        /// </summary>
        public string ConversionTemplateTransformationsDir
        {
            get
            {
                return Path.Combine(ApplicationDataDir, "Transformations");
            }
        }

        /// <summary>
        /// Gets the path of the conversion templates transformations file.
        /// </summary>
        public string ConversionTemplateTransformationsFilePath
        {
            get
            {
                return Path.Combine(ApplicationDataDir, "Transformations\\ConversionTemplates.xml");
            }
        }

        /// <summary>
        /// Gets the path of the conversion templates transformations schema file.
        /// </summary>
        public string ConversionTemplateTransformationsSchemaFilePath
        {
            get
            {
                return Path.Combine(ApplicationDataDir, "Schemas\\Transformations.xsd");
            }
        }

        /// <summary>
        /// Gets the unit template file path.
        /// </summary>
        public string UnitTemplateFilePath
        {
            get
            {
                return Path.Combine(ApplicationDataDir, "Units\\Units.xml");
            }
        }

        /// <summary>
        /// Gets the unit template schema file path.
        /// </summary>
        public string UnitTemplateSchemaFilePath
        {
            get
            {
                return Path.Combine(ApplicationDataDir, "Schemas\\Units.xsd");
            }
        }

        /// <summary>
        /// Gets the path of the standard report template file path.
        /// </summary>
        public string StandardReportTemplateFilePath
        {
            get
            {
                // Report templates are chosen per language folder, so each supported language
                // needs its own copy of report.xlsx.
                return Path.Combine(ApplicationDataDir, "ReportTemplates", Language, "report.xlsx");
            }
        }

        /// <summary>
        /// Gets the path of the diagnostic report template file path.
        /// </summary>
        public string DiagnosticReportTemplateFilePath
        {
            get
            {
                return Path.Combine(ApplicationDataDir, "ReportTemplates", Language, "report with diagnostic data.xlsx");
            }
        }

        private string language;

        /// <summary>
        /// Gets the language.
        /// </summary>
        public string Language
        {
            get
            {
                return language;
            }
            set
            {
                // Only these five culture names are accepted; any other value, including null,
                // falls back to en-GB.
                if (value != null && (value == "en-GB" || value == "en-US" || value == "es-ES" || value == "fr-FR" || value == "pl-PL"))
                {
                    language = value;
                }
                else
                {
                    language = "en-GB";
                }
            }
        }

        /// <summary>
        /// Gets a value indicating if VelraBex is installed.
        /// </summary>
        public bool VelraBexInstalled => !string.IsNullOrEmpty(VelraBexDir);

        /// <summary>
        /// Gets the version of VelraBex installed.
        /// </summary>
        public string VelraBexProductVersion { get; }

        /// <summary>
        /// Gets the file version of VelraBex.exe.
        /// </summary>
        public string VelraBexFileVersion { get; }

        /// <summary>
        /// Gets or sets the VelraBex directory.
        /// </summary>
        public string VelraBexDir { get; set; }

        /// <summary>
        /// Gets the directory containing device labels files.
        /// </summary>
        public string VelraBexDeviceLabelsDir
        {
            get
            {
                // Returns null when the tool is not installed, so callers must check before using
                // the path.
                if (string.IsNullOrEmpty(VelraBexDir))
                {
                    return null;
                }
                return Path.Combine(VelraBexDir, "DeviceLabels");
            }
        }

        /// <summary>
        /// Gets or sets a bool value indicating the setting files must be bound to the conversion template again.
        /// </summary>
        public bool Reload { get; set; } = true;

        /// <summary>
        /// Gets or sets a value indicating if logging must be performed.
        /// </summary>
        public bool EnableLogging { get; set; } = true;

        #endregion

        #region Public methods

        /// <summary>
        /// Creates a new IConverterSettings instance.
        /// </summary>
        public ConverterSettings()
        {
            language = "en-GB";
            // The version properties have getters only, so they are fixed here at construction.
            var executingAssembly = Assembly.GetExecutingAssembly();
            var fileVersionInfo = FileVersionInfo.GetVersionInfo(executingAssembly.Location);
            ApplicationProductVersion = executingAssembly.GetName().Version.ToString();
            ApplicationFileVersion = fileVersionInfo.FileVersion;
            ApplicationDataDir = Path.GetDirectoryName(executingAssembly.Location);
            // Registry.GetValue returns null when the key or value is missing, and that null marks
            // the tool as not installed.
            VelraBexDir = (string)Registry.GetValue("HKEY_LOCAL_MACHINE\\SOFTWARE\\Zallanex Electric\\eSetup VelraBex", "Path", null);
            if (VelraBexInstalled)
            {
                var filePath = Path.Combine(VelraBexDir, "eSetup VelraBex.exe");
                // The registry entry can point to a folder without the executable; in that case
                // the tool counts as installed but both version properties stay null.
                if (File.Exists(filePath))
                {
                    var fileVersion = FileVersionInfo.GetVersionInfo(filePath);
                    VelraBexProductVersion = fileVersion.ProductVersion;
                    VelraBexFileVersion = fileVersion.FileVersion;
                }
            }
            else
            {
                Loggers.Warn(Properties.Resources.VelraBexIsNotInstalled);
            }
        }
        #endregion
    }
}
