using System.ComponentModel;
using Melrovex.Globalization;
using Studio.Data.Facade;
using Studio.Data.Library;

namespace Studio.View.Module.Connection.Workers
{
    /// <summary>
    /// Dials the modem connection; the proxy's Dial returns 0 on success.
    /// </summary>
    public class DialConnectionWorker : BackgroundOperation
    {
        private ModemConnectionProxy mConnection;

        public DialConnectionWorker(ModemConnectionProxy connection)
        {
            mConnection = connection;
        }

        protected override void OnDoWork(DoWorkEventArgs e)
        {
            base.OnDoWork(e);

            ChangeMessage(string.Format("{0} '{1}'...", LanguageResources.GetString("Dial"), mConnection.Name), true);
            Succeeded = mConnection.Dial() == 0;
        }
    }
}
