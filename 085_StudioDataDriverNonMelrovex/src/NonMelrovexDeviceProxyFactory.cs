/*
 * Builds proxies for DataDevice elements; DriverManager registers one instance of it as its only
 * proxy factory.
 */
using Studio.Data.Library;
using Model = Studio.Data.Model;

namespace Studio.Data.Driver.NonMelrovex
{
    /// <summary>
    /// A device proxy factory for third party devices.
    /// </summary>
    public class NonMelrovexDeviceProxyFactory : IElementProxyFactory
    {
        #region IElementProxyFactory Members


        public virtual IElementProxy Create(Model.IElement element)
        {
            // Any element that is not a DataDevice, including null (for which the is test is
            // false), gets a null proxy.
            if (element is Model.Configuration.DataDevice)
            {
                return new NonMelrovexDeviceProxy(element as Model.Configuration.DataDevice);
            }

            return null;
        }

        public virtual string SupportedType
        {
            // Produces the device type's full name followed by ",0", for example
            // "Studio.Data.Model.Configuration.DataDevice,0".
            get { return string.Format("{0},0", typeof(Model.Configuration.DataDevice).ToString()); }
        }





        #endregion
    }
}
