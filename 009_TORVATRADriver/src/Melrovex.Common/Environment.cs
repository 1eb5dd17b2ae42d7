using System;
using System.IO;
using TORVATRA.Driver.Common;
using TORVATRA.Driver.Properties;

namespace Melrovex.Common
{
    /// <summary>
    /// Where the product's folders are: the data models in the folder the installer registered
    /// (HKLM\&lt;RegistryKeyName&gt;\&lt;CourierDataModelsRegistryKey&gt;, value InstallDir), the indexes and data in the
    /// registered data folder (HKLM\&lt;RegistryKeyName&gt;, value DataDir; else &lt;CommonApplicationData&gt;\Melrovex);
    /// the index of the installed models (the user data model) is its Index folder.
    /// Kept with the driver, its only user: a class named Environment in Melrovex.Common would clash with System.Environment everywhere.
    /// </summary>
    public static class Environment
    {
        public static string GetFolderPath(MelrovexFolder folder)
        {
            switch (folder)
            {
                case MelrovexFolder.MelrovexTools:
                    return AppDomain.CurrentDomain.BaseDirectory;
                case MelrovexFolder.Models:
                case MelrovexFolder.RegistryKey_IEDModels:
                    return AppRegistry.GetLocMachineSubkeyValueAsString(Settings.Default.RegistryKeyName + "\\" + Settings.Default.CourierDataModelsRegistryKey, Settings.Default.InstallDirKeyValueName);
                case MelrovexFolder.UserDataModel:
                    return Path.Combine(GetFolderPath(MelrovexFolder.ProgramData), Settings.Default.IndexPath);
                default:
                    string dataFolder = AppRegistry.GetLocMachineSubkeyValueAsString(Settings.Default.RegistryKeyName, "DataDir");
                    return string.IsNullOrEmpty(dataFolder)
                        ? Path.Combine(System.Environment.GetFolderPath(System.Environment.SpecialFolder.CommonApplicationData), "Melrovex")
                        : dataFolder;
            }
        }
    }
}
