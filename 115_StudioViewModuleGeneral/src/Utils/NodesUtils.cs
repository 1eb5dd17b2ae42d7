namespace Studio.View.Module.General.Utils
{
    using System.Windows.Forms;
    using Melrovex.Globalization;
    using Studio.Data;
    using Studio.Data.Facade.FilesManagement;
    using Studio.Data.Facade;
    using Studio.Data.Library;
    using Studio.Data.Library.Device;
    using Studio.Data.Model;
    using Studio.Data.Model.Configuration;
    using Studio.Logger;
    using Studio.MsgBox;
    using Studio.Security;
    using Studio.View.Library;
    using Studio.View.Module.General.Properties;
    using Studio.Infrastructure;
    using Studio.Settings.Properties;

    public class NodesUtils
    {
        /// <summary>
        /// Determines whether at least one device not in file transfer mode is in the specified proxy.
        /// </summary>
        /// <param name="proxy">The proxy to map element.</param>
        /// <returns><c>true</c> if at least one device not in file transfer mode is in the specified proxy; otherwise, <c>false</c>.</returns>
        public bool ContainsAtLeastOneDeviceNotInFileTransferMode(IElementProxy proxy)
        {
            if (proxy == null)
            {
                return false;
            }

            // Children are read before the device check, so Data must not be null even for a
            // device proxy.
            var allDataDevices = proxy.Data.GetAllChildrenByType<DataDevice>();

            if (proxy is IDeviceProxy)
            {
                if (((IDeviceProxy)proxy).Data != null)
                {
                    var deviceData = ((IDeviceProxy)proxy).Data as DataDevice;
                    return deviceData != null && deviceData.AllowFileTransferModeOperations == false;
                }
                return false;
            }

            if (allDataDevices != null && allDataDevices.GetLength(0) > 0)
            {
                foreach (var dataDevice in allDataDevices)
                {
                    if (dataDevice.AllowFileTransferModeOperations == false)
                    {
                        return true;
                    }
                }
            }

            return false;
        }

        /// <summary>
        /// Determines whether at least one file transfer mode device is in the specified proxy.
        /// </summary>
        /// <param name="proxy">The proxy to map element.</param>
        /// <returns><c>true</c> if at least one file transfer mode device is in the specified proxy; otherwise, <c>false</c>.</returns>
        public bool ContainsAtLeastOneFTMDevice(IElementProxy proxy)
        {
            if (proxy == null)
            {
                return false;
            }

            var deviceProxy = proxy as IDeviceProxy;
            if (null != deviceProxy)
            {
                if (deviceProxy.Data != null)
                {
                    var deviceData = deviceProxy.Data as DataDevice;
                    if (null != deviceData)
                        return deviceData.IsS30Device == false;
                }
                return false;
            }

            var allDataDevices = proxy.Data.GetAllChildrenByType<DataDevice>();
            if (allDataDevices != null && allDataDevices.GetLength(0) > 0)
            {
                foreach (var dataDevice in allDataDevices)
                {
                    if (dataDevice.IsS30Device == false)
                    {
                        return true;
                    }
                }

            }

            return false;
        }

        /// <summary>
        /// Determines whether at least one FennoZa S30 S&R-500 device is in the specified proxy.
        /// </summary>
        /// <param name="proxy">The proxy to map element.</param>
        /// <returns><c>true</c> if at least one FennoZa S30 S&R-500 device is in the specified proxy; otherwise, <c>false</c>.</returns>
        public bool ContainsAtLeastOneMiCOMS30Device(IElementProxy proxy)
        {
            if (proxy == null)
            {
                return false;
            }

            var deviceProxy = proxy as IDeviceProxy;
            if (null != deviceProxy)
            {
                if (deviceProxy.Data != null)
                {
                    var deviceData = deviceProxy.Data as DataDevice;
                    if (null != deviceData)
                        return deviceData.IsS30Device;
                }
                return false;
            }

            var allDataDevices = proxy.Data.GetAllChildrenByType<DataDevice>();
            if (allDataDevices != null && allDataDevices.GetLength(0) > 0)
            {
                foreach (var dataDevice in allDataDevices)
                {
                    if (dataDevice.IsS30Device)
                    {
                        return true;
                    }
                }
            }

            return false;
        }

        /// <summary>
        /// Determines whether [is s30 device as parent] [the specified data].
        /// </summary>
        /// <param name="data">The data.</param>
        /// <returns><c>true</c> if [is s30 device as parent] [the specified data]; otherwise, <c>false</c>.</returns>
        public bool HasS30DeviceAsParent(IElement data)
        {
            var deviceData = data as DataDevice;
            // A null data throws here, as its Parent is read.
            if (deviceData == null)
            {
                if (data.Parent != null)
                {
                    return HasS30DeviceAsParent(data.Parent);
                }

                return false;
            }

            return deviceData.IsS30Device;
        }

        /// <summary>
        /// Determines whether any device is in the specified proxy.
        /// </summary>
        /// <param name="proxy">The proxy to map element.</param>
        /// <returns><c>true</c> if at least one device present in the target selection; otherwise, <c>false</c>.</returns>
        public bool ContainsDevices(IElementProxy proxy)
        {
            if (proxy == null)
            {
                return false;
            }

            var allDataDevices = proxy.Data.GetAllChildrenByType<DataDevice>();
            if (proxy is IDeviceProxy)
            {
                if (((IDeviceProxy)proxy).Data != null)
                {
                    var deviceData = ((IDeviceProxy)proxy).Data as DataDevice;
                    if (deviceData != null)
                        return true;
                }
                return false;
            }

            if (allDataDevices != null && allDataDevices.GetLength(0) > 0)
            {
                return true;
            }

            return false;
        }

        /// <summary>
        /// Determines whether one ore more elements are in the specified proxy.
        /// </summary>
        /// <param name="proxy">The proxy to map element.</param>
        /// <returns><c>true</c> if one ore more elements are in the specified proxy; otherwise, <c>false</c>.</returns>
        public bool ContainsElements(IElementProxy proxy)
        {
            var result = false;
            if (proxy != null && proxy.Data != null)
            {
                result = proxy.Data.GetAllChildrenByType<IElement>().Length != 0;
            }

            return result;
        }
    }
}
