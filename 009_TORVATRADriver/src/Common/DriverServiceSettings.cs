namespace TORVATRA.Driver.Common
{
    /// <summary>
    /// The options a client hands the service with each operation; the workers read them while it runs.
    /// </summary>
    public static class DriverServiceSettings
    {
        public static bool CheckIndexVersion { get; set; }

        // A client that hands none (Studio's update) has the driver's settings, and downloads into the folder of the
        // remote index cache as Studio's import does.
        public static int TryNumber { get; set; } = DriverSettings.TryNumber;

        public static string DownloadTempPath { get; set; } = DriverSettings.DefaultRemoteIndexCachePath;

        public static int MaxParallelDownloadConnections { get; set; } = DriverSettings.MaxParallelDownloadConnections;

        /// <summary>
        /// Where the remote index is cached: the path the listing reads from Commons.
        /// </summary>
        public static string RemoteIndexCachePath
        {
            get { return Commons.RemoteIndexCachePath; }
            set { Commons.RemoteIndexCachePath = value; }
        }

        public static string TempReportsDataPath { get; set; }
    }
}
