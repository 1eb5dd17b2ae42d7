using Studio.Data.Library;
using Studio.Data.Library.Device;
using Studio.Data.Library.Device.Connection;
using Studio.Data.Model;
using Studio.Data.Library.Device.Command;
using Studio.Data.Model.Configuration;
using Studio.Data.Model.Configuration.Connection;
using Studio.Data.Library.Connection;

namespace Studio.Data.Driver.VelraBex
{
    /// <summary>
    /// VelraBex protocol driver proxies.
    /// If the IConnectioProxy is able to create device proxies for all drivers, then
    /// there is no need to explicitly say which IConnectionProxy it's going to work
    /// with. The IConnectionProxy must be signed to work with at least 1 driver, otherwise
    /// no Device Proxy will be generated and the connection is useless.
    /// </summary>
    internal class VelraBexEthernetConnectionProxyFactory : EthernetConnectionProxyFactory
    {
        /// <summary>
        /// All setup comes from the base Ethernet factory; this subclass only narrows creation and
        /// the supported type.
        /// </summary>
        public VelraBexEthernetConnectionProxyFactory()
            : base()
        {
        }

        public override IElementProxy Create(IElement element)
        {
            // Elements that are not Ethernet connections yield null so another factory can handle
            // them.
            DataEthernetConnection dataEthernet = element as DataEthernetConnection;
            if (dataEthernet != null)
            {
                return new VelraBexEthernetConnectionProxy(dataEthernet);
            }
            return null;
        }

        public override string SupportedType
        {
            get
            {
                // Appends this driver's protocol to the base list, e.g. a base value "X" becomes
                // "X," followed by the M_Socket number.
                return base.SupportedType + "," + (int)ProtocolTypeEnum.M_Socket;
            }
        }
    }
}
