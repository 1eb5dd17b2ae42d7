/*
 * Ends or queries the single active Ethernet session held by the shared RestrictedConnections.
 * TerminateButAsk asks the user on the UI thread before ending it, and TerminateDependentBy ends
 * it only when it belongs to a given element. Both rely on TerminateActive. Exists and IsSession
 * report whether a session is active and whether it is the given one.
 */
using Studio.Data.Driver;
using Studio.Data.Library;
using Studio.Infrastructure;
using Studio.MsgBox;
using System.Windows.Forms;

using Melrovex.Globalization;

using Studio.Data.Model.Configuration.Connection;
using Studio.Data.Library.Device.Connection;

namespace Studio.Data.Facade.Connection.Restricted
{
  public class EthernetConnectionUtils : RestrictedConnectionUtils
  {
    private delegate bool TerminateButAskDelegate(IConnectionProxy connProxy);

    public EthernetConnectionUtils(RestrictedConnections nRestrictedConnections)
      : base(nRestrictedConnections)
    {
    }

    /// <summary>
    /// Can be called from any thread: when the active form needs marshalling, the method re-enters
    /// itself through Invoke and returns that result. The &amp;&amp; chain stops at the first
    /// false, so the dialog appears only for an Ethernet request while a session exists. An answer
    /// other than Yes leaves the session open and returns false.
    /// </summary>
    public bool TerminateButAsk(IConnectionProxy nConnProxyToBePerformed)
    {
      var lMainfom = ServicesManager.Get<IApplicationController>().GetActiveForm();
      if (lMainfom.InvokeRequired)
      {
        return (bool)lMainfom.Invoke(new TerminateButAskDelegate(TerminateButAsk), new object[] { nConnProxyToBePerformed });
      }

      bool lSucceed = false;
      if (nConnProxyToBePerformed is EthernetConnectionProxy &&
          Exists() &&
          StudioMessageBox.Show(lMainfom,
                        LanguageResources.GetString("DoYouWishToCloseEthCommLink"), LanguageResources.GetString("Question"),
                        MessageBoxButtons.YesNo, MessageBoxIcon.Question) == System.Windows.Forms.DialogResult.Yes)
      {
        lSucceed = TerminateActive();
      }
      return lSucceed;
    }

    /// <summary>
    /// Returns false when no session is active; otherwise returns whatever Terminate reports.
    /// </summary>
    public bool TerminateActive()
    {
      var lActiveEthConn = RestrictedConnections.GetActiveEthernetConnection();
      return lActiveEthConn != null && lActiveEthConn.Terminate();
    }

    /// <summary>
    /// An element that is itself an Ethernet proxy is compared directly. Otherwise the element's
    /// data is searched for a DataEthernetConnection child equal to the active session's data,
    /// stopping at the first match. With no match, nothing is ended and the result is false.
    /// </summary>
    public bool TerminateDependentBy(IElementProxy nElementProxy)
    {
      var lActiveConn = RestrictedConnections.GetActiveEthernetConnection();

      bool lSucceed = false;
      if (lActiveConn != null)
      {
        bool lCoincide = false;

        var lActiveConvProxy = nElementProxy as EthernetConnectionProxy;

        if (lActiveConvProxy != null)
        {
          lCoincide = lActiveConvProxy.Equals(lActiveConn);
        }
        else
        {
          foreach (DataEthernetConnection lEConnData in nElementProxy.Data.GetAllChildrenByType<DataEthernetConnection>())
          {
            lCoincide = lEConnData.Equals(lActiveConn.Data);
            if (lCoincide) break;
          }
        }

        lSucceed = lCoincide && TerminateActive();
      }
      return lSucceed;
    }

    public override bool Exists()
    {
      return RestrictedConnections.GetActiveEthernetConnection() != null;
    }

    public override bool IsSession(IConnectionProxy nConnProxyToBePerformed)
    {
      var lEthConn = RestrictedConnections.GetActiveEthernetConnection();
      return (lEthConn != null) && lEthConn.Equals(nConnProxyToBePerformed);
    }
  }
}
