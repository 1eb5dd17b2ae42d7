using Studio.Data.Library;
using Studio.Data.Model;
using Studio.Data.Model.Configuration;

namespace Studio.Data.Driver.Iec103
{
    /// <summary>
    /// Port proxy Factory class for IEC103 device ports
    /// </summary>
    public class Iec103DevicePortProxyFactory : IElementProxyFactory
    {
        #region Public methods

        /// <summary>
        /// Creates an instance of the ElementProxy.
        /// </summary>
        /// <param name="element"></param>
        /// <returns></returns>
        virtual public IElementProxy Create(IElement element)
        {
            // Any element that is not a DataDevicePort yields null.
            DataDevicePort port = element as DataDevicePort;

            return port != null ? new Iec103DevicePortProxy(port) : null;
        }

        #endregion

        #region Public properties

        virtual public string SupportedType
        {
            get
            {
                // The key is the port type name followed by ",3", for example
                // "Studio.Data.Model.Configuration.DataDevicePort,3", and it must match how the
                // registry looks up factories.
                return string.Format("{0},3", typeof(DataDevicePort).ToString());
            }
        }

        #endregion
    }
}
