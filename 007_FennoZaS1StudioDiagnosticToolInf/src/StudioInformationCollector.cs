using Microsoft.Win32;

namespace FennoZa.S1.Studio.DiagnosticTool.Information
{
    /// <summary>
    /// Reports the installation of Studio as recorded in the machine's registry key.
    /// </summary>
    public class StudioInformationCollector : AbstractCollector
    {
        const string REG_KEY = @"SOFTWARE\Zallanex Electric\FennoZa S1 Studio";

        public StudioInformationCollector() : base("Studio Information")
        {
        }

        protected override void OnCollect()
        {
            using (RegistryKey key = Registry.LocalMachine.OpenSubKey(REG_KEY))
            {
                if (Verify(key == null, "Studio not installed.", "Studio installation cannot be found in registry."))
                    return;

                foreach (string name in key.GetValueNames())
                    Report(name, string.Format("{0}", key.GetValue(name)));
            }
        }
    }
}
