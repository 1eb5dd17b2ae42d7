using Studio.Data.Model;

namespace Studio.View.Module.Connection
{
    /// <summary>
    /// Protocol kinds the new connection wizard treats apart (connection folder protocol types):
    /// the Modbus client is the data model's Modbus protocol; the newer Modbus client has no
    /// number in the data model (ProtocolTypeEnum), so no folder matches it.
    /// </summary>
    public enum ProtocolType
    {
        MODBUSClient = ProtocolTypeEnum.Modbus,
        MODBUSClientNew = -2
    }
}
