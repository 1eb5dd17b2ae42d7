/*
 * Read-only description of a device configuration: family, model, firmware version, application,
 * measurement details and a unified order code.
 */
using VelraBex.Infrastructure.Enums;
using VelraBex.Common.DataTypes;

namespace DataModel
{
    public interface IUniqueConfiguration
    {
        DeviceFamilyType DeviceFamilyType { get; }
        string DeviceModelType { get; }
        string FirmwareVersion { get; }
        string Application { get; }
        string VoltageMeasurementMode { get; }
        string NumberOfMETInstalled { get; }
        string VTType { get; }
        OrderCodeUnified OrderCode { get; }
    }
}
