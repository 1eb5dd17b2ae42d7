using Studio.Data.Driver;
using Studio.Data.Driver.VelraBex;
using Studio.Data.Facade.Connection;
using Studio.Data.Facade.Connection.Restricted;
using Studio.Data.Model;
using Studio.Data.Model.Configuration;
using Studio.Data.Model.Configuration.Connection;
using Xunit;

namespace Facade.Tests
{
    public class ConnectionPolicyTests
    {
        private static DataConnection Link(DataConnection data, ProtocolTypeEnum protocol)
        {
            data.ContructProtocolType = (int)protocol;
            return data;
        }

        [Fact]
        public void CourierSerialLinkFollowsItsMatrixRowWhileAnEthernetLinkIsOpen()
        {
            var serial = new VelraBexSerialConnectionProxy((DataSerialConnection)Link(new DataSerialConnection(null), ProtocolTypeEnum.Courier));
            var iec103Eth = new VelraBexEthernetConnectionProxy((DataEthernetConnection)Link(new DataEthernetConnection(null), ProtocolTypeEnum.IEC103));
            var courierEth = new VelraBexEthernetConnectionProxy((DataEthernetConnection)Link(new DataEthernetConnection(null), ProtocolTypeEnum.Courier));
            NewConnectionOpenDetails details = null;

            // Row Courier/Serial, column IEC103 Ethernet: NoRestricted, nothing is closed.
            RestrictedConnections.Instance.AddNewActiveEthernetConnection(iec103Eth);
            Assert.True(RestrictedConnectionsManager.Instance.CanNewConnectionOpen(serial, ref details));
            Assert.Null(details.CompletedConnections);
            RestrictedConnections.Instance.RemoveActiveEthernetConnection(iec103Eth);

            // Column Courier Ethernet: EthConnIsInUse, the Ethernet link is closed first.
            RestrictedConnections.Instance.AddNewActiveEthernetConnection(courierEth);
            Assert.True(RestrictedConnectionsManager.Instance.CanNewConnectionOpen(serial, ref details));
            Assert.Same(courierEth, details.CompletedConnections.EthernetConnection);
            RestrictedConnections.Instance.RemoveActiveEthernetConnection(courierEth);
        }
    }
}
