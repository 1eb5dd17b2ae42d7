using Studio.Data.Model;

namespace Studio.Data.Driver.File
{
    /// <summary>
    /// Protocol ids of the devices whose settings are exported, as int constants for switches over
    /// DataDevice.ProtocolType.
    /// </summary>
    public static class PROTOCOL
    {
        public const int PROTOCOL_C50 = (int)ProtocolTypeEnum.Courier;
        public const int PROTOCOL_MODBUS = (int)ProtocolTypeEnum.Modbus;
        public const int PROTOCOL_C103 = (int)ProtocolTypeEnum.IEC103;
    }
}
