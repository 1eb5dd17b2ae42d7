namespace Studio.Data.Facade.SafeRepository
{
    /// <summary>
    /// Defines the different tags of the safe repository.
    /// </summary>
    public enum SafeRepositoryTags
    {
        /// <summary>
        /// Safe repository marker for a file that is a Settings file.
        /// </summary>
        ES_SET = 0,

        /// <summary>
        /// Safe repository marker for a file that is a Disturbance file.
        /// </summary>
        ES_DR = 1,

        /// <summary>
        /// Safe repository marker for a file that is a Events file.
        /// </summary>
        ES_EVE = 2,

        /// <summary>
        /// Safe repository marker for a file that is a Programmable scheme logic file.
        /// </summary>
        ES_PSL = 3,

        /// <summary>
        /// Safe repository marker for a file that is a Menu file.
        /// </summary>
        ES_MENU = 4,

        /// <summary>
        /// Safe repository marker for a file that is a DNP file.
        /// </summary>
        ES_DNP = 5,

        /// <summary>
        /// Safe repository marker for a file that is a BTC file.
        /// </summary>
        ES_BTC = 6,

        /// <summary>
        /// Safe repository marker for a file that is a Courier log file.
        /// </summary>
        ES_LOG = 7,

        /// <summary>
        /// Safe repository marker for a file that is a Logic block file.
        /// </summary>
        ES_READOUT = 8,

        /// <summary>
        /// Safe repository marker for a file that is a IEC61850 Edition 1 file.
        /// </summary>
        ES_IEC61850ED1 = 9,

        /// <summary>
        /// Safe repository marker for a file that is a IEC61850 Edition 2 file.
        /// </summary>
        ES_IEC61850ED2 = 10,

        /// <summary>
        /// Safe repository marker for a Courier User Defined Function.
        /// </summary>
        ES_UDF = 11,

        /// <summary> 
        /// Safe repository marker for a file that is a Release file. 
        /// </summary>
        ES_REL = 12,
    }
}
