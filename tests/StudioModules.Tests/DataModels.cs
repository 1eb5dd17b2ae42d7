using System;
using System.IO;
using Microsoft.Win32;

namespace StudioModules.Tests
{
    /// <summary>
    /// A small IEC 103 data-model folder, registered where the IEC 103 driver's .NET bridge looks
    /// (HKLM ...\IEC103 Data Models InstallDir, and the PSL editor's log folder): one data model,
    /// series P132, model 601, language code 1, as the bridge reads it from its file name.
    /// </summary>
    internal static class DataModels
    {
        public static readonly string Folder = Path.Combine(Path.GetTempPath(), "StudioModulesTests-datamodels");

        private const string StudioKey = @"SOFTWARE\Zallanex Electric\FennoZa S1 Studio\";

        public static void Register()
        {
            string dmod = Path.Combine(Folder, "S&R-103", "DMOD");
            Directory.CreateDirectory(dmod);
            Directory.CreateDirectory(Path.Combine(Folder, "Log"));
            File.WriteAllText(Path.Combine(dmod, "gpx13212.601"), string.Empty);
            using (RegistryKey key = Registry.LocalMachine.CreateSubKey(StudioKey + "IEC103 Data Models"))
            {
                key.SetValue("InstallDir", Folder);
            }
            using (RegistryKey key = Registry.LocalMachine.CreateSubKey(StudioKey + @"PSL Editor (Px30)\Directories"))
            {
                key.SetValue("LogDir", Path.Combine(Folder, "Log"));
            }
        }
    }
}
