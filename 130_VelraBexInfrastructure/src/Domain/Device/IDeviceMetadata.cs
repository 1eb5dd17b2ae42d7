using System;

namespace VelraBex.Infrastructure.Domain.Device
{
    public interface IDeviceMetadata
    {
        string DeviceType { get; }
        string FirmwareVersion { get; }
        string FriendlyName { get; }
        bool HasMetadata { get; }
        string IpAddress { get; }
        string Manufacturer { get; }
        Uri ManufacturerUrl { get; }
        string ModelName { get; }
        string ModelNumber { get; }
        Uri ModelUrl { get; }
        string OrderCode { get; }
        Uri PresentationUrl { get; }
        string SerialNumber { get; }
    }
}
