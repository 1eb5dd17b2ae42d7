namespace Studio.Data.Driver.Iec103
{
    /// <summary>
    /// Constants of the IEC 103 driver's callers.
    /// </summary>
    public static class Iec103Constants
    {
        /// <summary>
        /// The date format of the disturbance record file names (no ':' so that it is a valid file name).
        /// </summary>
        public const string DATE_TIME_TO_FILENAME_FORMAT = "dd.MM.yy HH.mm.ss.fff";

        /// <summary>
        /// The same format, read back from a record name.
        /// </summary>
        public const string DATE_TIME_FILENAME_INPUT_FORMAT = DATE_TIME_TO_FILENAME_FORMAT;
    }
}
