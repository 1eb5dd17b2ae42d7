/*
 * Gives Courier device ports their display name: the proxy wraps a DataDevicePort element and
 * always reports the fixed, untranslated name "Courier".
 */
using System;

using Studio.Data.Library;
using Studio.Data.Model.Configuration;

namespace Studio.Data.Driver.Courier
{
    public class CourierDevicePortProxy : AbstractDevicePortProxy
    {
        public CourierDevicePortProxy(DataDevicePort element)
            : base(element)
        {
        }

        #region IElementProxy Members

        /// <summary>
        /// Gets the name
        /// </summary>
        public override System.String Name
        {
            get
            {
                return "Courier";
            }
        }

        #endregion
    }
}
