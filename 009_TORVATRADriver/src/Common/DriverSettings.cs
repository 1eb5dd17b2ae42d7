using System.IO;
using TORVATRA.Driver.Properties;

namespace TORVATRA.Driver.Common
{
    /// <summary>
    /// The user's download and proxy options, kept in the driver settings.
    /// </summary>
    public static class DriverSettings
    {
        public static string DownloadTempPath
        {
            get { return Settings.Default.DownloadTempPath; }
            set { Settings.Default.DownloadTempPath = value; }
        }

        public static int TryNumber
        {
            get { return Settings.Default.TryNumber; }
            set { Settings.Default.TryNumber = value; }
        }

        public static int MaxParallelDownloadConnections
        {
            get { return Settings.Default.MaxParallelDownloadConnections; }
            set { Settings.Default.MaxParallelDownloadConnections = value; }
        }

        public static bool CheckIndexVersion
        {
            get { return Settings.Default.CheckIndexVersion; }
            set { Settings.Default.CheckIndexVersion = value; }
        }

        public static bool PromoteOnClosing
        {
            get { return Settings.Default.PromoteOnClosing; }
            set { Settings.Default.PromoteOnClosing = value; }
        }

        public static bool UseProxyAuthentication
        {
            get { return Settings.Default.UseProxyAuthentication; }
            set { Settings.Default.UseProxyAuthentication = value; }
        }

        public static string ProxyLogin
        {
            get { return Settings.Default.ProxyLogin; }
            set { Settings.Default.ProxyLogin = value; }
        }

        public static string ProxyPassword
        {
            get { return Settings.Default.ProxyPassword; }
            set { Settings.Default.ProxyPassword = value; }
        }

        /// <summary>
        /// Where index checks write their reports; a folder under the temp folder unless set.
        /// </summary>
        public static string TempReportsDataPath
        {
            get
            {
                return string.IsNullOrEmpty(Settings.Default.TempReportsDataPath)
                    ? Path.Combine(Path.GetTempPath(), "TORVATRAReports")
                    : Settings.Default.TempReportsDataPath;
            }
            set { Settings.Default.TempReportsDataPath = value; }
        }

        public static bool TempDataExists
        {
            get { return Settings.Default.TempDataExists; }
            set { Settings.Default.TempDataExists = value; }
        }

        /// <summary>
        /// The folder the remote index and downloads are cached in unless the user picks another.
        /// </summary>
        public static string DefaultRemoteIndexCachePath
        {
            get { return Path.Combine(Path.GetTempPath(), "TORVATRA"); }
        }

        public static void Save()
        {
            Settings.Default.Save();
        }
    }
}
