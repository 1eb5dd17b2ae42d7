/*
 * Builds serial proxies for this driver: DriverManager keeps one of these factories in its proxy
 * list, and Create turns a serial connection element into a VelraBex serial proxy.
 */
using Studio.Data.Library;
using Studio.Data.Library.Connection;
using Studio.Data.Library.Device;
using Studio.Data.Library.Device.Connection;
using Studio.Data.Model;
using Studio.Data.Model.Configuration.Connection;

namespace Studio.Data.Driver.VelraBex
{
    /// <summary>
    /// VelraBex protocol driver proxies.
    /// </summary>
    internal class VelraBexSerialConnectionProxyFactory : SerialConnectionProxyFactory
    {
        public VelraBexSerialConnectionProxyFactory()
            : base()
        {
        }

        public override IElementProxy Create(IElement element)
        {
            DataSerialConnection dataSerial = element as DataSerialConnection;
            if (dataSerial != null)
            {
                return new VelraBexSerialConnectionProxy(dataSerial);
            }
            // Any other element type yields null, so callers must check the result.
            return null;
        }

        public override string SupportedType
        {
            get
            {
                // Appends a comma and the M_Socket number to the types the base factory already
                // lists.
                return base.SupportedType + "," + (int)ProtocolTypeEnum.M_Socket;
            }
        }
    }
}
