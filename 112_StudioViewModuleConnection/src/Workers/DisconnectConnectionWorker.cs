using System.ComponentModel;
using Melrovex.Globalization;
using Studio.Data.Facade;
using Studio.Data.Library;

namespace Studio.View.Module.Connection.Workers
{
    /// <summary>
    /// Ends the link of a TCP/IP or COM connection through the proxy's Terminate.
    /// </summary>
    public class DisconnectConnectionWorker : BackgroundOperation
    {
        private EthernetConnectionProxy mEthernetConnection;
        private SerialConnectionProxy mSerialConnection;

        public DisconnectConnectionWorker(EthernetConnectionProxy connection)
        {
            mEthernetConnection = connection;
        }

        public DisconnectConnectionWorker(SerialConnectionProxy connection)
        {
            mSerialConnection = connection;
        }

        protected override void OnDoWork(DoWorkEventArgs e)
        {
            base.OnDoWork(e);

            if (mEthernetConnection != null)
            {
                ChangeMessage(string.Format("{0} '{1}'...", LanguageResources.GetString("Disconnect"), mEthernetConnection.Name), true);
                Succeeded = mEthernetConnection.Terminate();
            }
            else
            {
                ChangeMessage(string.Format("{0} '{1}'...", LanguageResources.GetString("Disconnect"), mSerialConnection.Name), true);
                Succeeded = mSerialConnection.Terminate();
            }
        }
    }
}
