/*
 * Controls the opening of connections when serial, Ethernet and modem sessions restrict one
 * another. One shared instance wires a ConnectionsPolicy and the three per-kind helpers to the
 * same RestrictedConnections store. CanNewConnectionOpen asks the policy for the state of a
 * request. When that state requires it, TryEndWithPolicy ends the conflicting active sessions
 * through the helpers and reports which were ended. The outcome is packaged in
 * NewConnectionOpenDetails, and Unknown from the policy always means failure.
 */
using System.Windows.Forms;

using Melrovex.Globalization;
using Studio.Data.Driver;
using Studio.Data.Facade.Connection.Restricted;
using Studio.Data.Library;
using Studio.Data.Library.Device.Connection;
using Studio.Data.Model.Configuration;
using Studio.Common;
using Studio.Logger;

namespace Studio.Data.Facade.Connection
{
  public class RestrictedConnectionsManager
  {
    private ConnectionsPolicy mConnectionsPolicy;
    private RestrictedConnections mRestrictedConnections;

    private Restricted.SerialConnectionUtils mSerialConnectionUtils;
    public Restricted.SerialConnectionUtils SerialConn
    {
      get { return mSerialConnectionUtils; }
    }

    private Restricted.ModemConnectionUtils mModemConnectionUtils;
    public Restricted.ModemConnectionUtils ModemConn
    {
      get { return mModemConnectionUtils; }
    }

    private Restricted.EthernetConnectionUtils mEthernetConnectionUtils;
    public Restricted.EthernetConnectionUtils EthernetConn
    {
      get { return mEthernetConnectionUtils; }
    }

    /// <summary>
    /// The policy and all three helpers share the single RestrictedConnections instance, so each
    /// sees the same active sessions.
    /// </summary>
    public RestrictedConnectionsManager()
    {
      mRestrictedConnections = RestrictedConnections.Instance;
      mConnectionsPolicy = new ConnectionsPolicy(mRestrictedConnections);
      mSerialConnectionUtils = new Restricted.SerialConnectionUtils(mRestrictedConnections);
      mModemConnectionUtils = new Restricted.ModemConnectionUtils(mRestrictedConnections);
      mEthernetConnectionUtils = new Restricted.EthernetConnectionUtils(mRestrictedConnections);
    }

    /// <summary>
    /// Shared instance supplied by GenericSingleton; code that goes through Instance works with the
    /// same helpers and policy.
    /// </summary>
    public static RestrictedConnectionsManager Instance
    {
      get { return GenericSingleton<RestrictedConnectionsManager>.Instance; }
    }

    /// <summary>
    /// Builds a backslash path by prefixing the names of the enclosing device, voltage level,
    /// substation and storage, in that order, each only when present. For example, connection Conn
    /// under device Dev inside substation Sub gives Sub\Dev\Conn. A null proxy or null data gives
    /// an empty string.
    /// </summary>
    private string ConstructConnectionNameWithPath(IConnectionProxy nConnProxy)
    {
      if (nConnProxy == null || nConnProxy.Data == null)
      {
        return string.Empty;
      }
      string lName = nConnProxy.Name;
      DataDevice lDev = nConnProxy.Data.GetFirstParentByType<DataDevice>();
      if (lDev != null)
      {
        lName = string.Format("{0}\\{1}", lDev.Name, lName);
      }
      DataVoltageLevel lVolLevel = nConnProxy.Data.GetFirstParentByType<DataVoltageLevel>();
      if (lVolLevel != null)
      {
        lName = string.Format("{0}\\{1}", lVolLevel.Name, lName);
      }
      DataSubStation lSubS = nConnProxy.Data.GetFirstParentByType<DataSubStation>();
      if (lSubS != null)
      {
        lName = string.Format("{0}\\{1}", lSubS.Name, lName);
      }
      DataStorage lStor = nConnProxy.Data.GetFirstParentByType<DataStorage>();
      if (lStor != null)
      {
        lName = string.Format("{0}\\{1}", lStor.Name, lName);
      }
      return lName;
    }


    /// <summary>
    /// Unknown maps to Failed. NoRestricted and Equal succeed with nothing ended and null completed
    /// connections. Any other state succeeds only if TryEndWithPolicy manages to end the
    /// conflicting sessions. The details argument is always replaced, and the method returns true
    /// exactly when the status is Succeeded.
    /// </summary>
    public bool CanNewConnectionOpen(IConnectionProxy nConnProxyToBePerformed, ref NewConnectionOpenDetails nNewConnectionOpenDetails)
    {
      ConnectionState lState = mConnectionsPolicy.GetState(nConnProxyToBePerformed);
      OperDetails.Status lStatus;
      switch (lState)
      {
        case ConnectionState.Unknown:
          lStatus = OperDetails.Status.Failed;
          break;

        default:
          lStatus = OperDetails.Status.Succeeded;
          break;
      }
      CompletedConnections lCompletedConns = null;
      if (lStatus == OperDetails.Status.Succeeded &&
           lState != ConnectionState.NoRestricted &&
           lState != ConnectionState.Equal)
      {
        // TryEndWithPolicy asks the policy for the state again rather than reusing lState.
        lStatus = TryEndWithPolicy(nConnProxyToBePerformed, ref lCompletedConns)
                  ? OperDetails.Status.Succeeded
                  : OperDetails.Status.Failed;
      }
      nNewConnectionOpenDetails = new NewConnectionOpenDetails(lStatus, lCompletedConns);
      return (lStatus == OperDetails.Status.Succeeded) ? true : false;
    }

    /// <summary>
    /// Ends whichever sessions the policy state names and reports them. NoRestricted and Equal
    /// return true with all three proxies null, while Unknown or an unlisted state returns false.
    /// nCompletedConnections is left untouched whenever the result is false.
    /// </summary>
    public bool TryEndWithPolicy(IConnectionProxy nConnProxyToBePerformed, ref CompletedConnections nCompletedConnections)
    {
      ConnectionState lState = mConnectionsPolicy.GetState(nConnProxyToBePerformed);
      bool lValidState;
      switch (lState)
      {
        case ConnectionState.Unknown:
          lValidState = false;
          break;

        default:
          lValidState = true;
          break;
      }

      SerialConnectionProxy lCompletedSerialConn = null;
      EthernetConnectionProxy lCompletedEthConn = null;
      ModemConnectionProxy lCompletedModemConn = null;
      if (lValidState && lState != ConnectionState.NoRestricted && lState != ConnectionState.Equal)
      {
        switch (lState)
        {
          case ConnectionState.SerialConnIsInUse:
            // Each active proxy is read before its session is ended, so the ended session can be
            // reported afterwards.
            SerialConnectionProxy lActiveSerialConn = mRestrictedConnections.GetActiveSerialConnection();
            lValidState = mSerialConnectionUtils.TerminateActive();
            if (lValidState)
            {
              lCompletedSerialConn = lActiveSerialConn;
            }
            break;
          case ConnectionState.EthConnIsInUse:
            EthernetConnectionProxy lActiveEthConn = mRestrictedConnections.GetActiveEthernetConnection();
            lValidState = mEthernetConnectionUtils.TerminateActive();
            if (lValidState)
            {
              lCompletedEthConn = lActiveEthConn;
            }
            break;
          case ConnectionState.ModemConnIsInUse:
            ModemConnectionProxy lActiveModemConn = mRestrictedConnections.GetActiveModemConnection();
            lValidState = mModemConnectionUtils.HangupActive();
            if (lValidState)
            {
              lCompletedModemConn = lActiveModemConn;
            }
            break;
          case ConnectionState.EthAndModemConnAreInUse:
            EthernetConnectionProxy lActiveEthConn1 = mRestrictedConnections.GetActiveEthernetConnection();
            ModemConnectionProxy lActiveModemConn1 = mRestrictedConnections.GetActiveModemConnection();
            // Because of &&, the modem is not hung up when the Ethernet termination fails. If the
            // first step succeeds and the second fails, the first session stays ended, yet false
            // is returned and nothing is reported.
            lValidState = mEthernetConnectionUtils.TerminateActive() && mModemConnectionUtils.HangupActive();
            if (lValidState)
            {
              lCompletedEthConn = lActiveEthConn1;
              lCompletedModemConn = lActiveModemConn1;
            }
            break;
          case ConnectionState.EthAndSerialConnAreInUse:
            EthernetConnectionProxy lActiveEthConn2 = mRestrictedConnections.GetActiveEthernetConnection();
            SerialConnectionProxy lActiveSerialConn2 = mRestrictedConnections.GetActiveSerialConnection();
            // The same short-circuit rule applies: the serial session is ended only after the
            // Ethernet session has been.
            lValidState = mEthernetConnectionUtils.TerminateActive() && mSerialConnectionUtils.TerminateActive();
            if (lValidState)
            {
              lCompletedEthConn = lActiveEthConn2;
              lCompletedSerialConn = lActiveSerialConn2;
            }
            break;
          case ConnectionState.SerialAndModemConnAreInUse:
            SerialConnectionProxy lActiveSerialConn3 = mRestrictedConnections.GetActiveSerialConnection();
            ModemConnectionProxy lActiveModemConn3 = mRestrictedConnections.GetActiveModemConnection();
            lValidState = mSerialConnectionUtils.TerminateActive() && mModemConnectionUtils.HangupActive();
            if (lValidState)
            {
              lCompletedSerialConn = lActiveSerialConn3;
              lCompletedModemConn = lActiveModemConn3;
            }
            break;

          // Any other state reaching this switch is treated as failure.
          default:
            lValidState = false;
            break;
        }
      }
      if (lValidState)
      {
        nCompletedConnections = new CompletedConnections(lCompletedSerialConn,
                                                        lCompletedEthConn,
                                                        lCompletedModemConn);
      }
      return lValidState;
    }

    #region Private types

    private delegate bool CanEndConnectionDelegate(ConnectionState nRestrictedState);
    #endregion
  }
}
