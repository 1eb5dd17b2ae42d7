#region using


#endregion

namespace FPNLib
{
    /// <summary>
    /// This class contains all the GOOSE configuration references as a combined grouping of Network, Source and Destination references.
    /// </summary>
    /// <seealso cref="GooseNetworkConfig"/>
    /// <seealso cref="GooseSourceConfig"/>
    /// <seealso cref="GooseDestinationConfig"/>
    public class GooseConfig
    {
        /// <summary>
        /// Groups the network, source and destination settings so one object carries the whole
        /// GOOSE setup for a device.
        /// </summary>
        public GooseNetworkConfig NetworkCfg;

        public GooseSourceConfig SourceCfg;

        public GooseDestinationConfig DestinationCfg;

        public bool ApplyGooseDefaults;
    }

    /// <summary>
    /// This class contains GOOSE Network Configuration references.
    /// </summary>
    public class GooseNetworkConfig
    {
        public string macExtRefMACAddress = "";
        /// <summary>
        /// Numeric settings are kept as strings, so "0" here is text and callers must parse it
        /// before use.
        /// </summary>
        public string numExtRefAppID = "0";
    }

    /// <summary>
    /// Contains all the source configuration references required to use dataset modification capabilites of GOOSE.
    /// </summary>
    public class GooseSourceConfig
    {
        public bool isComplexDataType = false;

        public string txtExtRefSrcPath = "";
        public string txtExtRefSrcCbName = "";
        public string txtExtRefGoID = "";
        public string txtExtRefDataset = "";
        /// <summary>
        /// Configuration revision and both indices start at "1", so the defaults read as one-based.
        /// </summary>
        public string numExtRefConfigRev = "1";
        public string numExtRefDataIndex = "1";

        public string numExtRefElmIndex = "1";
        public string cmbExtRefDataType = "0";

        public string chkExtRef_AssignQuality = "0";

        public string numExtRefQualObjIdx = "1";
        public string numExtRefQualElmIdx = "1";
    }

    /// <summary>
    /// Contains all the destination configuration refences required to use dataset modification capabilites of GOOSE.
    /// </summary>
    public class GooseDestinationConfig
    {
        public string cmbExtRefExpression = "0";

        public string numExtRefTargetValue = "1";

        public string cmbExtRefDefault = "0";

        /// <summary>
        /// The default bit string holds thirteen characters, all zero, one per quality bit.
        /// </summary>
        public string txtExtRefQual_BitString = "0000000000000";
    }
}
