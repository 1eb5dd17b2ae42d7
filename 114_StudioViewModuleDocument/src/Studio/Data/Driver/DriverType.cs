using Studio.Data.Model;

namespace Studio.Data.Driver
{
    /// <summary>
    /// The protocol types of the drivers, as the document module compares them with the protocol
    /// type of a device, folder or file. Tsi and Tmu have no protocol type in the data model, so
    /// they take values that no protocol type uses.
    /// </summary>
    public enum DriverType
    {
        Courier = ProtocolTypeEnum.Courier,
        Iec103 = ProtocolTypeEnum.IEC103,
        Eprov2 = ProtocolTypeEnum.VelraBex,
        Tsi = 100,
        Tmu = 101
    }
}
