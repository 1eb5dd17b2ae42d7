/*
 * Decides how a requested connection relates to the sessions currently held in
 * RestrictedConnections. GetState reduces the request to a ConnectionKey and picks that key's row
 * of the PolicyMatrix. It then builds a RestrictedConnectionKey from reduced keys of the active
 * serial, Ethernet and modem sessions and reads the ConnectionState stored for that combination in
 * the row. A request equal to any active session short-circuits to Equal. A missing row or
 * combination is logged as an error.
 */
using System;

using Studio.Data.Driver;
using Studio.Data.Library;
using Studio.Data.Library.Device.Connection;
using Studio.Data.Model.Configuration;
using Studio.Data.Model;
using Studio.Logger;

namespace Studio.Data.Facade.Connection.Restricted
{
  internal class ConnectionsPolicy
  {
    private PolicyMatrix mPolicyMatrix;
    private RestrictedConnections mRestrictedConnections;

    public ConnectionsPolicy(RestrictedConnections nRestrictedConnections)
    {
      mRestrictedConnections = nRestrictedConnections;
      mPolicyMatrix = new PolicyMatrix();
    }

    /// <summary>
    /// Checks serial, then Ethernet, then modem, and returns true with Equal as soon as an active
    /// session equals the request. Otherwise the combined key holds null for each kind with no
    /// active session, and the result is whether the row contains that combination.
    /// </summary>
    private bool GetStatesFromRow(IConnectionProxy nConnProxyToBePerformed,
                                 ConsideredConnectionStates nConsideredConnectionStates,
                                 ref ConnectionState connectionState)
    {
      bool lHasValue = false;
      ConnectionKey lActiveSerialConnKey = null;

      SerialConnectionProxy lActiveSerialConn = mRestrictedConnections.GetActiveSerialConnection();
      if (lActiveSerialConn != null)
      {
        if (lActiveSerialConn.Equals(nConnProxyToBePerformed))
        {
          connectionState = ConnectionState.Equal;
          return true;
        }

        lActiveSerialConnKey = SimplifyKey(lActiveSerialConn);
      }

      // for comparation with state of the connection (requested X actived)
      ConnectionKey lActiveEthConnKey = null;

      EthernetConnectionProxy lActiveEthConn = mRestrictedConnections.GetActiveEthernetConnection();
      if (lActiveEthConn != null)
      {
        if (lActiveEthConn.Equals(nConnProxyToBePerformed))
        {
          connectionState = ConnectionState.Equal;
          return true;
        }

        lActiveEthConnKey = SimplifyKey(lActiveEthConn);
      }

      // for comparation with state of the connection (requested X actived)
      ConnectionKey lActiveModemConnKey = null;

      ModemConnectionProxy lActiveModemConn = mRestrictedConnections.GetActiveModemConnection();
      if (lActiveModemConn != null)
      {
        if (lActiveModemConn.Equals(nConnProxyToBePerformed))
        {
          connectionState = ConnectionState.Equal;
          return true;
        }

        lActiveModemConnKey = SimplifyKey(lActiveModemConn);
      }


      var lKey = new RestrictedConnectionKey(lActiveSerialConnKey, lActiveEthConnKey, lActiveModemConnKey);

      lHasValue = nConsideredConnectionStates.TryGetValue(lKey, out connectionState);

      return lHasValue;
    }

    internal ConnectionState GetState(IConnectionProxy nConnProxyToBePerformed)
    {
      ConnectionKey lKey = this.SimplifyKey(nConnProxyToBePerformed);
      ConsideredConnectionStates lConsConnStates;
      ConnectionState lState = ConnectionState.Unknown;
      // Because of the short-circuit &&, the row is searched only when the matrix has a row for
      // the request's key. lState starts as Unknown, so a missing row returns Unknown.
      bool lHasValue = mPolicyMatrix.TryGetValue(lKey, out lConsConnStates) &&
                       GetStatesFromRow(nConnProxyToBePerformed, lConsConnStates, ref lState);
      if (!lHasValue)
      {
        // The problem is logged, not thrown; callers receive the state, and CanNewConnectionOpen
        // treats Unknown as failure.
        EventLogger.Instance.WriteError("Restricted connections manager corrupted. Wrong flags of expected connections.");
      }
      return lState;
    }

    /// <summary>
    /// Reduces a connection to the key shape the matrix uses. Only B_103, B_103_1_1 and Courier are
    /// mapped; any other protocol, or data that is not a DataConnection, yields protocol 0 with
    /// port Unknown. USB, RS232 and ModemConnection ports are kept as they are, and other ports are
    /// folded. For example, Courier over RS485 becomes (Courier, RS232), and B_103 over USB_103_1_1
    /// becomes a ConnectionKeyWithFTM of (B_103, USB).
    /// </summary>
    private ConnectionKey SimplifyKey(IConnectionProxy nConnProxyToBePerformed)
    {
      ProtocolTypeEnum lProtocolType = 0;
      PortTypeEnum lPortType = PortTypeEnum.Unknown;
      bool lIs61850 = false;
      DataConnection lConn = nConnProxyToBePerformed.Data as DataConnection;
      if (lConn != null)
      {
        switch ((ProtocolTypeEnum)lConn.ProtocolType)
        {
          case ProtocolTypeEnum.B_103:
          case ProtocolTypeEnum.B_103_1_1:
          case ProtocolTypeEnum.Courier:
            {
              if (lConn.PortType != PortTypeEnum.USB &&
                  lConn.PortType != PortTypeEnum.RS232 &&
                  lConn.PortType != PortTypeEnum.ModemConnection)
              {
                switch (lConn.PortType)
                {
                  case PortTypeEnum.COM:
                  case PortTypeEnum.MODBUS_RS485:
                    lPortType = PortTypeEnum.USB;
                    break;
                  case PortTypeEnum.USB_103_1_1:
                    lPortType = PortTypeEnum.USB;
                    lIs61850 = true;
                    break;
                  case PortTypeEnum.RS485:
                  case PortTypeEnum.RS463:
                  case PortTypeEnum.ShortPinDirectConnection:
                    lPortType = PortTypeEnum.RS232;
                    break;
                  case PortTypeEnum.RS485_103_1_1:
                    lPortType = PortTypeEnum.RS232;
                    lIs61850 = true;
                    break;
                  // Not reached: Ethernet is the RS232 key and is kept above.
                  case PortTypeEnum.Ethernet:
                    lPortType = PortTypeEnum.ModemConnection;
                    break;
                  default:
                    lPortType = PortTypeEnum.Unknown;
                    break;
                }
                // An unmapped port leaves the protocol at 0, so the key becomes (0, Unknown), the
                // same as for an unsupported protocol.
                if (lPortType != PortTypeEnum.Unknown)
                  lProtocolType = (ProtocolTypeEnum)lConn.ProtocolType;
              }
              else
              {
                lProtocolType = (ProtocolTypeEnum)lConn.ProtocolType;
                lPortType = lConn.PortType;
              }
              break;
            }
        }
      }
      // Only USB_103_1_1 and RS485_103_1_1 set lIs61850, which gives a key with the flag turned
      // on.
      if (lIs61850)
      {
        return new ConnectionKeyWithFTM(lProtocolType, lPortType);
      }
      return new ConnectionKey(lProtocolType, lPortType);
    }
  }
}
