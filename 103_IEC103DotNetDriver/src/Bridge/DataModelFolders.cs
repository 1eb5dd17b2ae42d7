namespace IEC103DotNetDriver.Bridge
{
    /// <summary>
    /// Names of the data-model folders for each standard protocol and for the defaults.
    /// </summary>
    class DataModelFolders 
    {
        // Data Model Folders for Standard Protocol.
        public static string COURIER = "Courier";
        public static string SR103 = "S&R-103";
        public static string MODBUS = "S&R-Modbus";

        // Default Folders.
        public static string DEFAULTS = "Defaults";
    }
}
