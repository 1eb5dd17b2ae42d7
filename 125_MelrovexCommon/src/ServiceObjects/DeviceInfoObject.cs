using System;

namespace Melrovex.Common.ServiceObjects
{
    /// <summary>
    /// A device (model number) whose data models the data-model service exports or updates.
    /// </summary>
    [Serializable]
    public class DeviceInfoObject
    {
        /// <summary>
        /// The device's protocol type id.
        /// </summary>
        public int DeviceTypeId { get; set; }

        public string ModelNumber { get; set; }
    }
}
