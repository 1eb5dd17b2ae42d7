namespace MelbeZo.Globals
{
    public static class TRANSACTION_VALUES
    {
        /// <summary>
        /// These defaults fit in a ushort, so any timing above 65535 cannot be stored here.
        /// </summary>
        public const ushort DFLT_BUSY_HOLD_OFF_TIME = 50;
        public const ushort DFLT_BUSY_COUNT = 100;
        public const ushort DFLT_RESET_RESPONSE_TIME = 100;
        public const ushort DFLT_RESPONSE_TIME = 5000;
        public const ushort DFLT_RETRY_COUNT = 3;
        /// <summary>
        /// Milliseconds, like the other timing defaults, assuming the same unit throughout.
        /// </summary>
        public const ushort DFLT_TRANSMIT_DELAY_TIME = 5;

        // It is optional to specify Global Transmit time but 
        // it can be used by opto 11 command and thus default 
        // should be kept but any modifications should align 
        // with the corresponding P746_Enums.C
        public const ushort DFLT_GLOBAL_TRANSMIT_TIME = 15;
    }
}
