/*
 * Protocol name strings that the comparators pass to GetModelsByProtocolName for filtering.
 */
namespace TORVATRA.Driver.Common
{
    public static class ProtocolName
    {
        public const string COURIER = "Courier";
        public const string IEC103 = "IEC870-5-103";
        public const string MODBUS = "Modbus";
    }
}
