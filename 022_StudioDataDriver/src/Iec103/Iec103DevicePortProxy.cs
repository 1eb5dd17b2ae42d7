/*
 * Wraps an IEC103 device port element and reports a fixed display name instead of a localized one.
 */
using Melrovex.Globalization;
using Studio.Data.Library;
using Studio.Data.Model;
using Studio.Data.Model.Configuration;
using Studio.Data.Library.Device.Connection;

namespace Studio.Data.Driver.Iec103
{
    public class Iec103DevicePortProxy : AbstractDevicePortProxy
    {
        #region Constructors

        public Iec103DevicePortProxy(DataDevicePort element)
            : base(element)
        {
        }
        #endregion

        #region Properties

        public override string Name
        {
            get
            {
                // Constant text, not looked up in language resources as the folder proxies' names
                // are.
                return "IEC103";
            }
        }

        #endregion
    }
}
