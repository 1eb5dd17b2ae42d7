namespace DataModel.Connection
{
    /// <summary>
    /// All timeouts are in milliseconds, and nothing here gives them a default above zero.
    /// </summary>
    public class TimeoutSettings
    {
        /// <summary>
        /// Open connection timeout [ms]
        /// </summary>
        public int OpenTimeout { get; set; }

        /// <summary>
        /// Timeout [ms] when no packet has been read by DataLink
        /// </summary>
        public int SilentTimeout { get; set; }

        /// <summary>
        /// Default read/write transaction timeout [ms]
        /// </summary>
        public int QueryTimeout { get; set; }

        /// <summary>
        /// Response Query timeout [ms]
        /// </summary>
        public int ResponseTimeout { get; set; }

        public bool DisconnectWhenInactive { get; set; }
        /// <summary>
        /// Only meaningful when DisconnectWhenInactive is true.
        /// </summary>
        public int InactiveTimeout { get; set; }
    }
}
