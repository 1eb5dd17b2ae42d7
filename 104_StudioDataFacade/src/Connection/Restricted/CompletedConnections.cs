/*
 * Read-only record of the serial, Ethernet and modem sessions that were ended to make room for a
 * new connection. Each property holds the ended proxy.
 */
using Studio.Data.Library;

namespace Studio.Data.Facade.Connection.Restricted
{
  public class CompletedConnections
  {
    public SerialConnectionProxy SerialConnection
    {
      get;
      private set;
    }

    public EthernetConnectionProxy EthernetConnection
    {
      get;
      private set;
    }

    public ModemConnectionProxy ModemConnection
    {
      get;
      private set;
    }

    /// <summary>
    /// Any argument may be null; RestrictedConnectionsManager passes null for each kind of session
    /// it did not end.
    /// </summary>
    public CompletedConnections(SerialConnectionProxy mSerialCommectionProxy,
                                EthernetConnectionProxy nEthernetConnectionProxy,
                                ModemConnectionProxy nModemConnectionProxy)
    {
      SerialConnection = mSerialCommectionProxy;
      EthernetConnection = nEthernetConnectionProxy;
      ModemConnection = nModemConnectionProxy;
    }
  }
}
