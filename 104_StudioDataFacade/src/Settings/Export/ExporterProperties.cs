/*
 * Holds the inputs of one export run: the settings file to walk, device identity strings that some
 * exporters write into headers, the protocol that selects address formats and filters, the target
 * path, and the read-only, hidden and hexadecimal flags.
 */
using Studio.Data.Driver.File;
using Studio.Data.Model;

namespace Studio.Data.Facade.Settings.Export
{
    internal class ExporterProperties{
        internal AFileSetting SettingsFile { get; set; }
        internal string DeviceModel { get; set; }
        internal string DeviceFullModel { get; set; }
        internal string DeviceSerialNumber { get; set; }
        internal string DeviceSoftwareVersion { get; set; }
        internal string DeviceRelayType { get; set; }
        internal string DeviceType { get; set; }
        internal string DeviceDataModel { get; set; }
        internal ProtocolTypeEnum ProtocolType { get; set; }
        internal string OutputFilePath { get; set; }
        internal bool ExportReadonly { get; set; }
        internal bool ExportHidden { get; set; }
        internal bool HexadecimalAddressFormat { get; set; }
    }
}
