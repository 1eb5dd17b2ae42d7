using Microsoft.Win32;

namespace IEC61850_IED_Configurator
{
    /// <summary>
    /// The folder of the device templates of an edition, from the configurator's registry key
    /// (HKLM\SOFTWARE\Zallanex Electric\IED Configurator, "Data Path" for edition 1, "Data Path Ed-2"
    /// for edition 2).
    /// </summary>
    public static class CTemplateFromRegistry
    {
        public const string RegistryKeyIEDConfigurator = @"SOFTWARE\Zallanex Electric\IED Configurator\";

        /// <summary>
        /// Returns the folder, or an empty string when the key or value is missing (with ShowError,
        /// after telling the user).
        /// </summary>
        public static string GetTemplateFromRegistry(string Edition, bool ShowError)
        {
            string valueName = Edition == "1" ? "Data Path" : "Data Path Ed-2";
            string path = string.Empty;
            using (RegistryKey key = RegistryKey.OpenBaseKey(RegistryHive.LocalMachine, RegistryView.Registry32))
            using (RegistryKey subKey = key.OpenSubKey(RegistryKeyIEDConfigurator, false))
            {
                if (subKey != null && subKey.GetValue(valueName) != null)
                    path = subKey.GetValue(valueName).ToString();
            }
            if (path.Length == 0 && ShowError)
                cApplicationMessageBox.Show("HKLM\\" + RegistryKeyIEDConfigurator + valueName, System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Error);
            return path;
        }
    }
}
