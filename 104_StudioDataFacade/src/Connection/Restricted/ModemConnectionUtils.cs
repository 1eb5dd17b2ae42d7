/*
 * Manages the single active modem session in the shared RestrictedConnections. It can hang the
 * session up unconditionally, after asking the user, or when an element being acted on contains
 * it, and it can drop the session from the restricted set. Prompting is marshalled onto the active
 * form's thread and can be switched off with SkipQuestionToHangUpModemConnection.
 */
using Studio.Data.Driver;
using Studio.Data.Library;
using Studio.Infrastructure;
using Studio.MsgBox;
using System.Windows.Forms;

using Melrovex.Globalization;

using Studio.Data.Model.Configuration;
using Studio.Data.Model.Configuration.Connection;
using Studio.Data.Library.Device.Connection;

namespace Studio.Data.Facade.Connection.Restricted
{
  public class ModemConnectionUtils : RestrictedConnectionUtils
  {
    /// <summary>
    /// When true, HangUpButAsk returns without asking and without hanging up.
    /// </summary>
    private bool mSkipQuestionToHangUpModemConnection;
    public bool SkipQuestionToHangUpModemConnection
    {
      get { return mSkipQuestionToHangUpModemConnection; }
      set { mSkipQuestionToHangUpModemConnection = value; }
    }

    public ModemConnectionUtils(RestrictedConnections nRestrictedConnections)
      : base(nRestrictedConnections)
    {
      mSkipQuestionToHangUpModemConnection = false;
    }

    /// <summary>
    /// A HangUp return value of 0 counts as success; with no active session the result is false.
    /// </summary>
    public bool HangupActive()
    {
      var lActiveModemConn = RestrictedConnections.GetActiveModemConnection();
      return lActiveModemConn != null && lActiveModemConn.HangUp() == 0;
    }

    /// <summary>
    /// Re-enters itself on the UI thread through Invoke when needed. The question is asked only for
    /// a modem proxy that is newly established and still connected. IsNewlyEstablished is cleared
    /// whatever the answer, so a repeat call does not ask again while that flag stays false.
    /// </summary>
    public void HangUpButAsk(IConnectionProxy nConnProxy)
    {
      Form lMainfom = ServicesManager.Get<IApplicationController>().GetActiveForm();
      if (lMainfom.InvokeRequired)
      {
        object[] lParams = new object[] { nConnProxy };
        lMainfom.Invoke(new System.Action<IConnectionProxy>(HangUpButAsk), lParams);
      }
      else
      {
        if (nConnProxy == null ||
            !nConnProxy.IsModemConnection ||
            mSkipQuestionToHangUpModemConnection) return;

        var lModemConn = (ModemConnectionProxy)nConnProxy;
        if (lModemConn.IsNewlyEstablished &&
            lModemConn.IsModemConnectionEstablished())
        {
          if (StudioMessageBox.Show(lMainfom,
                                LanguageResources.GetString("DoYouWishToHangUpModemCommLink"),
                                LanguageResources.GetString("Question"),
                                MessageBoxButtons.YesNo,
                                MessageBoxIcon.Question) == DialogResult.Yes)
          {
            lModemConn.HangUp();
          }
          lModemConn.IsNewlyEstablished = false;
        }
      }
    }


    /// <summary>
    /// Hangs up the active modem session when the element is its device, is the modem connection
    /// itself, or contains its device. It returns at once for a connection element with any
    /// non-modem port type, and when no modem session is active.
    /// </summary>
    public void HangupDependentBy(IElementProxy nElementProxy)
    {
      DataConnection lConn = nElementProxy.Data as DataConnection;
      if (lConn != null && lConn.PortType != PortTypeEnum.ModemConnection) return;

      var lModemConn = RestrictedConnections.GetActiveModemConnection();

      if (lModemConn == null || nElementProxy == null) return;

      // This is the device that owns the active modem connection; each of the three cases below
      // compares against it.
      DataDevice lDev = lModemConn.Data.GetFirstParentByType<DataDevice>();
      DataDevice lConnParentDev = nElementProxy.Data as DataDevice;
      // For a device element, hang up on a match, and stop either way so the later checks never
      // run for a device.
      if (lConnParentDev != null)
      {
        if (lDev.Equals(lConnParentDev))
        {
          lModemConn.HangUp();
        }
        return;
      }

      lConn = nElementProxy.Data as DataConnection;
      if (lConn != null)
      {
        lConnParentDev = lConn.GetFirstParentByType<DataDevice>();
        var llConns = lConnParentDev.GetAllChildrenByType<DataConnection>();
        // The loop hangs up only when the element's parent device owns the modem session and the
        // element is the active modem connection itself.
        foreach (DataConnection lConnI in llConns)
        {
          if ((lDev.Equals(lConnParentDev)) &&
            lConn.Equals(lConnI) && lModemConn.Data.Equals(lConnI))
          {
            lModemConn.HangUp();
            return;
          }
        }
      }

      // Any other element is searched for descendant devices; finding one equal to the modem's
      // device triggers the hang-up.
      var lLdevData = nElementProxy.Data.GetAllChildrenByType<DataDevice>();
      if (lLdevData != null && lLdevData.Length > 0)
      {
        foreach (DataDevice dev in lLdevData)
        {
          if (lDev.Equals(dev))
          {
            lModemConn.HangUp();
            return;
          }
        }
      }
    }

    /// <summary>
    /// Passes the current active modem proxy, which may be null, to RestrictedConnections for
    /// removal.
    /// </summary>
    public void RemoveFromRestricted()
    {
      var lModemConn = RestrictedConnections.GetActiveModemConnection();
      RestrictedConnections.RemoveActiveModemConnection(lModemConn);
    }

    public override bool Exists()
    {
      return RestrictedConnections.GetActiveModemConnection() != null;
    }

    public override bool IsSession(IConnectionProxy nConnProxyToBePerformed)
    {
      var lModComm = RestrictedConnections.GetActiveModemConnection();
      return (lModComm != null) && lModComm.Equals(nConnProxyToBePerformed);
    }
  }
}
