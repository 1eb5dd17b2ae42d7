namespace DataModel.Matrix
{
    /// <summary>
    /// Connection class joins two signals
    /// </summary>
    public class Connection
    {
        /// <summary>
        /// The input signal of the connection; in other words, the data source.
        /// </summary>
        public Signal InputSignal { get; set; }
        /// <summary>
        /// The output signal of the connection; in other words, the data destination.
        /// </summary>
        public Signal OutputSignal { get; set; }
        /// <summary>
        /// True if the connection is latched i.e. continues to be active even if source signal is not active
        /// </summary>
        public bool Latched { get; set; }

        /// <summary>
        /// Call this constructor to create a connection
        /// </summary>
        public Connection(Signal input, Signal output, bool latched)
        {
            // The signals are held by reference, and null is not rejected.
            InputSignal = input;
            OutputSignal = output;
            Latched = latched;
        }
    }
}
