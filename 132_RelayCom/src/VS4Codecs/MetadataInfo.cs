using System.Collections.Generic;
using System.ComponentModel;

namespace RelayCom.VS4Codecs
{
    /// <summary>
    /// Metadata a configuration file carries about itself.
    /// </summary>
    public enum MetadataItems
    {
        [Description("ProjectFileVersion")]
        PROJECT_FILE_VERSION,
        [Description("DeviceSystem")]
        DEVICE_SYSTEM,
        [Description("DeviceMain")]
        DEVICE_MAIN,
        [Description("DeviceCubicleBus")]
        DEVICE_CUBICLE_BUS
    }

    /// <summary>
    /// The database items holding metadata, with the metadata each holds.
    /// </summary>
    public static class MetadataInfo
    {
        public static readonly Dictionary<string, string> MetainfoKeys = new Dictionary<string, string>
        {
            { "PrjFileVer", "ProjectFileVersion" },
            { "DevSystem", "DeviceSystem" },
            { "DevMain", "DeviceMain" },
            { "DevCubicleBus", "DeviceCubicleBus" }
        };
    }
}
