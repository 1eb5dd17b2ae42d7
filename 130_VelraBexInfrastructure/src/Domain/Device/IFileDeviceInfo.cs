namespace VelraBex.Infrastructure.Domain.Device
{
    /// <summary>
    /// Device identity read from the header of a configuration file.
    /// </summary>
    public interface IFileDeviceInfo
    {
        string DeviceType { get; }
        string FirmwareVersion { get; }
        string OrderCode { get; }
        string SerialNumber { get; }
    }
}
