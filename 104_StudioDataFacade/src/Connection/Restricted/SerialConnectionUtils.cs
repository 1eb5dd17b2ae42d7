/*
 * Ends or queries the single active serial session in the shared RestrictedConnections, without
 * prompting the user. TerminateDependentBy ends it only when it belongs to a given element and
 * relies on TerminateActive. Exists and IsSession report whether a session is active and whether
 * it is the given one.
 */
using Studio.Data.Driver;
using Studio.Data.Library;
using Studio.Data.Model.Configuration.Connection;
using Studio.Data.Library.Device.Connection;

namespace Studio.Data.Facade.Connection.Restricted
{
  public class SerialConnectionUtils : RestrictedConnectionUtils
  {
    private delegate bool TerminateButAskDelegate(IConnectionProxy connProxy);

    public SerialConnectionUtils(RestrictedConnections nRestrictedConnections)
      : base(nRestrictedConnections)
    {
    }

    /// <summary>
    /// Returns false with no active session; otherwise returns the result of Terminate.
    /// </summary>
    public bool TerminateActive()
    {
      var lActiveSerConn = RestrictedConnections.GetActiveSerialConnection();
      return lActiveSerConn != null && lActiveSerConn.Terminate();
    }

    /// <summary>
    /// An element that is itself a serial proxy is compared directly. Otherwise its data is
    /// searched for a DataSerialConnection equal to the active session's data, stopping at the
    /// first match; only a match ends the session.
    /// </summary>
    public bool TerminateDependentBy(IElementProxy nElementProxy)
    {
      var lActiveConn = RestrictedConnections.GetActiveSerialConnection();

      bool lSucceed = false;
      if (lActiveConn != null)
      {
        bool lCoincide = false;

        var lActiveConvProxy = nElementProxy as SerialConnectionProxy;

        if (lActiveConvProxy != null)
        {
          lCoincide = lActiveConvProxy.Equals(lActiveConn);
        }
        else
        {
          foreach (DataSerialConnection lSConnData in nElementProxy.Data.GetAllChildrenByType<DataSerialConnection>())
          {
            lCoincide = lSConnData.Equals(lActiveConn.Data);
            if (lCoincide) break;
          }
        }

        lSucceed = lCoincide && TerminateActive();
      }
      return lSucceed;
    }

    public override bool Exists()
    {
      return RestrictedConnections.GetActiveSerialConnection() != null;
    }

    public override bool IsSession(IConnectionProxy nConnProxyToBePerformed)
    {
      var lSerConn = RestrictedConnections.GetActiveSerialConnection();
      return (lSerConn != null) && lSerConn.Equals(nConnProxyToBePerformed);
    }

  }
}
