using Studio.Data.Model;

namespace Studio.View.Module.General.NodeHelper
{
    /// <summary>
    /// Protocol ids of the Modbus devices over TCP/IP that the IEC 61850 folders compare with
    /// DataDevice.ProtocolType. ProtocolTypeEnum holds no such protocols, so they are numbered after it.
    /// </summary>
    public enum ConnexionTypeEnum
    {
        TCP_IP_MODBUS = ProtocolTypeEnum.P + 1,
        MODBUS_OVER_TCP_IP
    }
}
