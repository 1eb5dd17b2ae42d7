/*
 * Holds settings for the whole application: the data model folder, the log folder, the preferred
 * language and the list of device configurations. UpdateUnsetParameters fills any empty setting
 * from the registry, the temp path or "ENGLISH".
 */
using Microsoft.Win32;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;
using System.Text;
using System.Xml.Serialization;

namespace ZenleZa.Data
{
    public class GlobalConfig
    {
        private const string REGISTRY_DATA_MODELS = @"Software\Zallanex Electric\FennoZa S1 Studio\Courier Data Models";
        private const string DEFAULT_DATA_MODEL_LANG = @"ENGLISH";

        public string DataModelsFolderPath { get; set; } = "";
        public string LogFolderPath { get; set; } = "";
        public string PreferredDataModelLanguage { get; set; } = "";

        /// <summary>
        /// The list reference is fixed after construction, but the items it holds can still be
        /// added or removed.
        /// </summary>
        [XmlArray("DeviceConfigs")]
        public readonly List<DeviceConfig> DeviceConfigs = new List<DeviceConfig>();

        internal static string GetDefaultDataModelsFolderPath()
        {
            // If the key is missing, ?. yields null and ?? turns it into "". If the value is
            // missing, GetValue returns the default "".
            return (string)Registry.LocalMachine.OpenSubKey(REGISTRY_DATA_MODELS)?.GetValue("InstallDir", "") ?? "";
        }

        internal static string GetDefaultLogFolderPath()
        {
            // GetTempPath ends with a separator, so appending gives Temp\Zallanex
            // Electric\<process name> with no trailing slash.
            StringBuilder sb = new StringBuilder(Path.GetTempPath());
            sb.Append(@"Zallanex Electric\");
            sb.Append(Process.GetCurrentProcess().ProcessName);

            return sb.ToString();
        }

        public GlobalConfig()
        {
            // nothing to do
        }

        public GlobalConfig(GlobalConfig toCopy)
        {
            this.DataModelsFolderPath = toCopy.DataModelsFolderPath;
            this.LogFolderPath = toCopy.LogFolderPath;
            this.PreferredDataModelLanguage = toCopy.PreferredDataModelLanguage;
            // Assigns the source's list itself, so both objects share one list, and a device added
            // through either appears in both.
            this.DeviceConfigs = toCopy.DeviceConfigs;
        }

        /// <summary>
        /// Each setting is filled only when it is null or empty, so values already set are kept.
        /// The registry lookup can return "", and in that case DataModelsFolderPath stays empty and
        /// is looked up again on the next call.
        /// </summary>
        public void UpdateUnsetParameters()
        {
            if (string.IsNullOrEmpty(this.DataModelsFolderPath))
            {
                this.DataModelsFolderPath = GetDefaultDataModelsFolderPath();
            }
            if (string.IsNullOrEmpty(this.LogFolderPath))
            {
                this.LogFolderPath = GetDefaultLogFolderPath();
            }
            if (string.IsNullOrEmpty(this.PreferredDataModelLanguage))
            {
                this.PreferredDataModelLanguage = DEFAULT_DATA_MODEL_LANG;
            }
        }
    }
}
