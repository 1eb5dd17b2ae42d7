using System;
using Studio.Data.Library.Device.Command;
using Studio.Data.Library.Device.Connection;
using Studio.Data.Driver.Iec103.ExtendedPlatform;

namespace Studio.Data.Driver.Command.Iec103
{
    /// <summary>
    /// Command control for the device properties of extended-platform IEC 103 devices: type,
    /// versions, F number and manufacturer, as the device ID file read by the dispatcher gives
    /// them. The device offers no online commands.
    /// </summary>
    public class Iec103ExtPlatformDeviceProperties : DataDeviceCommandControlBase
    {
        public Iec103ExtPlatformDeviceProperties(IConnectionProxy pConnection)
            : base(pConnection, new AIec103BreakerList())
        {
        }

        /// <summary>
        /// Fills the properties from the device ID file; the device counts as read when it names
        /// its type.
        /// </summary>
        protected override bool LoadProperties()
        {
            string deviceType = Iec103ExtPlatform.GetDeviceType();
            if (string.IsNullOrEmpty(deviceType))
            {
                return false;
            }
            this.Properties["DeviceType"] = deviceType;
            this.Properties["SoftwareVersion"] = Iec103ExtPlatform.GetDeviceVersion();
            this.Properties["NameOfManufacturer"] = Iec103ExtPlatform.GetDeviceManufacturer() ?? string.Empty;
            this.Properties["FNumber"] = Iec103ExtPlatform.GetDeviceFNumber();
            this.Properties["IEDSWVersion"] = Iec103ExtPlatform.GetDeviceMinorVersion();
            return true;
        }

        public override OnlineOperations OnlineActiveFeatures
        {
            get { return OnlineOperations.Nothing; }
        }

        public override bool Close()
        {
            return true;
        }

        public override bool SetDateTime(ValueType pDateTime)
        {
            return false;
        }

        public override bool SetRelayAddress(int iAddress)
        {
            return false;
        }

        public override bool FetchRelayPasswordLevels()
        {
            base.CurrentControlLevel = 0;
            base.NumberOfControlLevels = 0;
            return true;
        }

        public override bool SetRelayPasswordControl(int iLevel)
        {
            return false;
        }

        public override ChangePasswordEnum SetRelayPassword(int iLevel, string strNewPassword, bool defaultPasswordAllowed)
        {
            return ChangePasswordEnum.NotSupported;
        }

        public override ChangePasswordEnum SetRelayPasswordForCSEd3(string username, string strNewPassword, bool passwordDisabled)
        {
            return ChangePasswordEnum.NotSupported;
        }
    }
}
