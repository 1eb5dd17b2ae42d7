using Studio.Data.Model;

namespace Studio.View.Module.Connection
{
    /// <summary>
    /// Device kinds the new connection wizard treats apart (DataDevice.DeviceType values). LCD is
    /// device type 1, the one the connection dialog also limits to a 4-digit password; the other
    /// kinds have no number in the data model (DeviceTypeEnum), so no device of it matches them.
    /// </summary>
    public enum DeviceType
    {
        LCD = DeviceTypeEnum.PX10,
        AREVABC = -2,
        MODBUS = -3,
        OPCS = -4
    }
}
