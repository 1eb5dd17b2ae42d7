using System;
using System.IO;
using System.Reflection;
using log4net;

namespace JaldeMex.SoftwareUpdate
{
    /// <summary>
    /// Process-wide services of the update agent: its log, version and folders.
    /// </summary>
    public static class Global
    {
        public static readonly ILog Log = LogManager.GetLogger("JaldeMex.SoftwareUpdate");

        /// <summary>
        /// The agent's version as reported in usage profiles: the version of the started program.
        /// </summary>
        public static string GetSesuVersionForProfileUpload()
        {
            Assembly assembly = Assembly.GetEntryAssembly() ?? Assembly.GetExecutingAssembly();
            return assembly.GetName().Version.ToString();
        }

        /// <summary>
        /// True when the registry setting shortens the agent's daily cycles to minutes (for trials).
        /// </summary>
        public static bool AreSesuCyclesInSpeedupMode()
        {
            return RegistryUtilities.ReadSettingFromRegistry(SettingNames.SpeedupMode, false);
        }

        public static string GetExecutingAssemblyDirectory()
        {
            return Path.GetDirectoryName(Assembly.GetExecutingAssembly().Location);
        }
    }
}
