namespace DataModel
{
    /// <summary>
    /// All parameter that composes a unique configuration signature.
    /// When we detect configuration changes we must compare the series parameters (the set below)
    /// </summary>
    public class ConfigurationSignature : IUniqueConfiguration
    {
        /// <summary>
        /// Part of the signature set; two configurations differ when any of these properties
        /// differ, so a new property here widens what counts as a change.
        /// </summary>
        public VelraBex.Infrastructure.Enums.DeviceFamilyType DeviceFamilyType { get; set; }
        /// <summary>
        /// The product code that identifies the type of device.
        /// </summary>
        public string DeviceModelType { get; set; }
        /// <summary>
        /// The high level software version
        /// </summary>
        public string FirmwareVersion { get; set; }
        /// <summary>
        /// The index of the application loaded in the device
        /// </summary>
        public string Application { get; set; }
        /// <summary>
        /// The measurement VT configuration, if the device has voltage measurement.
        /// </summary>
        public string VoltageMeasurementMode { get; set; }
        /// <summary>
        /// The number of MET device detected.
        /// </summary>
        public string NumberOfMETInstalled { get; set; }
        /// <summary>
        /// the VT type: Einbaurein or standard. For devices of E2DS seies only.
        /// </summary>
        public string VTType { get; set; }

        /// <summary>
        /// Compared alongside the string properties; none of them is validated here, so null and
        /// empty are both possible values.
        /// </summary>
        public VelraBex.Common.DataTypes.OrderCodeUnified OrderCode { get; set; }
    }
}
