using Microsoft.Win32;

namespace FennoZa.S1.Studio.DiagnosticTool.Information
{
    /// <summary>
    /// Reports every value of the user's Studio registry key and its subkeys, titled by key path
    /// and value name.
    /// </summary>
    public class RegistryCollector : AbstractCollector
    {
        const string REG_KEY = @"Software\Zallanex Electric\FennoZa S1 Studio";

        public RegistryCollector() : base("Registry Information")
        {
        }

        protected override void OnCollect()
        {
            using (RegistryKey key = Registry.CurrentUser.OpenSubKey(REG_KEY))
            {
                if (Verify(key == null, Registry.CurrentUser.Name + "\\" + REG_KEY, "Key cannot be found."))
                    return;

                ReportKey(key);
            }
        }

        private void ReportKey(RegistryKey key)
        {
            foreach (string name in key.GetValueNames())
                Report(key.Name + "\\" + name, string.Format("{0}", key.GetValue(name)));

            foreach (string subKeyName in key.GetSubKeyNames())
            {
                using (RegistryKey subKey = key.OpenSubKey(subKeyName))
                {
                    if (subKey != null)
                        ReportKey(subKey);
                }
            }
        }
    }
}
