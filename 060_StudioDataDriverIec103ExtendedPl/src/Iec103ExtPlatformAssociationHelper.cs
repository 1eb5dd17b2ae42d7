using System;
using System.Runtime.InteropServices;
using Studio.Data.Library.Device.Connection;

namespace Studio.Data.Driver.Iec103.ExtendedPlatform
{
    /// <summary>
    /// Reads the connected device's identity from its device ID file (through the dispatcher) and
    /// compares it with the configured device.
    /// </summary>
    public class Iec103ExtPlatformAssociationHelper : AbstractAssociationHelper
    {
        public Iec103ExtPlatformAssociationHelper(IConnectionProxy parent) : base(parent)
        {
        }

        [return: MarshalAs(UnmanagedType.U1)]
        protected override bool InitModelAndSerial()
        {
            if (Iec103ExtPlatform.Iec103CheckConnection() < 0)
            {
                return false;
            }

            mOnlineRelayType = Iec103ExtPlatform.GetDeviceType();
            mOnlineRelayModel = Iec103ExtPlatform.GetDeviceFNumber();
            mOnlineMinorSoftwareVersion = Iec103ExtPlatform.GetDeviceMinorVersion();
            mOnlineFullSoftwareVersion = Iec103ExtPlatform.GetDeviceVersion();
            return !String.IsNullOrEmpty(mOnlineRelayType);
        }

        /// <summary>
        /// An empty configured model accepts any device; otherwise it must equal the online one.
        /// </summary>
        [return: MarshalAs(UnmanagedType.U1)]
        protected override bool CompareModels(String offlineModel, String offlineModelId)
        {
            return String.IsNullOrEmpty(offlineModel) || offlineModel == mOnlineRelayModel;
        }

        [return: MarshalAs(UnmanagedType.U1)]
        public override bool IgnoreSerial()
        {
            return true;
        }
    }
}
