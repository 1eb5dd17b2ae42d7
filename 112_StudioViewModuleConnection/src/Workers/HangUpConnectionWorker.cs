using System.ComponentModel;
using Melrovex.Globalization;
using Studio.Data.Facade;
using Studio.Data.Library;

namespace Studio.View.Module.Connection.Workers
{
    /// <summary>
    /// Hangs up the modem connection; the proxy's HangUp returns 0 on success.
    /// </summary>
    public class HangUpConnectionWorker : BackgroundOperation
    {
        private ModemConnectionProxy mConnection;

        public HangUpConnectionWorker(ModemConnectionProxy connection)
        {
            mConnection = connection;
        }

        protected override void OnDoWork(DoWorkEventArgs e)
        {
            base.OnDoWork(e);

            ChangeMessage(string.Format("{0} '{1}'...", LanguageResources.GetString("HangUp"), mConnection.Name), true);
            Succeeded = mConnection.HangUp() == 0;
        }
    }
}
