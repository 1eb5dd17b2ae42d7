/*
 * Declares the contract for tracking logged-on device proxies, logging one off, checking a proxy's
 * logon state and re-mapping listed devices after a system rename.
 */
using System.Collections.Generic;
using Studio.Data.Library.Device;

namespace Studio.Security
{
    public interface IDeviceConnectionManager
    {
        #region Properties
        List<IDeviceProxy> LogOnDeviceList { get; }
        #endregion

        #region Functions
        bool LogOffDevice(IDeviceProxy deviceProxy);
        bool IsDeviceLogOn(IDeviceProxy deviceProxy);
        bool MapListedDevicesAfterSystemRename();
        #endregion
    }
}
