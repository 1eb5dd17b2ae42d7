/*
 * Connection key whose FileTransferModeEnabled flag is true; ConnectionsPolicy builds it for the
 * two _103_1_1 port types.
 */
using Studio.Data.Model;
using Studio.Data.Model.Configuration;

namespace Studio.Data.Facade.Connection.Restricted
{
  internal class ConnectionKeyWithFTM : ConnectionKey
  {
    public ConnectionKeyWithFTM(ProtocolTypeEnum nProtocolType, PortTypeEnum nPortType)
      : base(nProtocolType, nPortType)
    {
      FileTransferModeEnabled = true;
    }
  }
}
