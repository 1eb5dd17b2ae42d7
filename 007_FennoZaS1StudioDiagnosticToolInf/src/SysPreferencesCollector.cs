using System;
using System.Globalization;

namespace FennoZa.S1.Studio.DiagnosticTool.Information
{
    /// <summary>
    /// Reports the operating system, runtime and regional settings of the machine.
    /// </summary>
    public class SysPreferencesCollector : AbstractCollector
    {
        public SysPreferencesCollector() : base("System Preferences")
        {
        }

        protected override void OnCollect()
        {
            Report("Operating system", Environment.OSVersion.VersionString);
            Report("64-bit operating system", Environment.Is64BitOperatingSystem.ToString());
            Report("64-bit process", Environment.Is64BitProcess.ToString());
            Report("Runtime version", Environment.Version.ToString());
            Report("Machine name", Environment.MachineName);
            Report("User name", Environment.UserName);
            Report("Processor count", Environment.ProcessorCount.ToString());
            Report("System directory", Environment.SystemDirectory);
            Report("Culture", CultureInfo.CurrentCulture.Name);
            Report("UI culture", CultureInfo.CurrentUICulture.Name);
        }
    }
}
