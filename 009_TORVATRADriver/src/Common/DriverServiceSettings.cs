namespace TORVATRA.Driver.Common
{
    /// <summary>
    /// The options a client hands the service with each operation; the workers read them while it runs.
    /// </summary>
    public static class DriverServiceSettings
    {
        public static bool CheckIndexVersion { get; set; }

        public static int TryNumber { get; set; }

        public static string DownloadTempPath { get; set; }

        public static int MaxParallelDownloadConnections { get; set; }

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
