using Lorvenia.SettingConverter.Consts;
using Lorvenia.SettingConverter.Errors;
using Lorvenia.SettingConverter.Interface;
using Lorvenia.SettingConverter.Interface.Errors;
using System.Collections.Generic;
using System.Linq;

namespace Lorvenia.SettingConverter
{
    /// <summary>
    /// Represents a device (input/output) set of a conversion template info.
    /// </summary>
    public class DeviceSet
    {
        /// <summary>
        /// Gets and sets the list of devices.
        /// </summary>
        public List<IDevice> Devices { get; set; }

        /// <summary>
        /// Initializes an instance of DeviceSet.
        /// </summary>
        public DeviceSet()
        {
            // The list starts empty; DeviceSet.Clear empties this same list rather than creating a
            // new one.
            Devices = new List<IDevice>();
        }

        /// <summary>
        /// Clears the device list.
        /// </summary>
        public void Clear()
        {
            Devices.Clear();
        }

        /// <summary>
        /// Indicates if a device is compatible with this instance.
        /// </summary>
        /// <param name="device">A device.</param>
        /// <returns>True if the device is compatible with an item in the device list.</returns>
        public bool IsCompatible(IDevice device)
        {
            // A device matches when any listed device accepts it. An empty set therefore matches
            // nothing.
            return Devices.Any(x => x.IsCompatible(device));
        }
    }
}
