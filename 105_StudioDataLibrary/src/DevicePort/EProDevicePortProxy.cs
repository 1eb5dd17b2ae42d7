using Studio.Data.Library.DevicePort;
using Studio.Data.Model.Configuration;
using Studio.Data.Model;

namespace Studio.Data.Library.DevicePort
{
    /// <summary>
    /// Device port proxy for EPro device.
    /// </summary>
    public class EProDevicePortProxy : AbstractDevicePortProxy
    {    
        #region Constructor
        /// <summary>
        /// constructor.
        /// </summary>
        /// <param name="element"></param>
        public EProDevicePortProxy(DataDevicePort element)
            : base(element)
        {
        }
        #endregion
    }
}
