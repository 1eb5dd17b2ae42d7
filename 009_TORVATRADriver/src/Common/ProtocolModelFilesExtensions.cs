/*
 * Holds file extension strings, without a leading dot, for each protocol's model files. Courier
 * and Modbus both use SET for settings, and Courier and IEC103 share ICD.
 */
namespace TORVATRA.Driver.Common
{
    public static class ProtocolModelFilesExtensions
    {
        public const string COURIER_SETTINGS = "SET";
        public const string COURIER_GOOSE = "GSL";
        public const string COURIER_MONITOR = "CEL";
        public const string COURIER_MENU = "LNG";
        public const string COURIER_PSL = "PSL";
        public const string COURIER_DNP = "DNP";
        public const string COURIER_ICD = "ICD";
        public const string COURIER_SETTINGS_DBF = "DBF";
        public const string COURIER_RDF = "RDF";

        public const string MODBUS_SETTING = "SET";
        public const string MODBUS_MDB = "MDB";
        public const string MODBUS_SERVICE = "DLL";

        /// <summary>
        /// A character-class pattern for three digits, such as "042", rather than a fixed
        /// extension.
        /// </summary>
        public const string IEC103_PATTERN = "[0-9][0-9][0-9]";
        public const string IEC103_BIN = "BIN";
        public const string IEC103_ICD = "ICD";
    }
}
