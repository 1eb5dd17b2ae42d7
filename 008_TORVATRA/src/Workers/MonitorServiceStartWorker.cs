using System;
using System.ComponentModel;
using System.Threading;
using Framework.ServiceManagement;
using Melrovex.Common;

namespace TORVATRA.Workers
{
    /// <summary>
    /// Starts the data-model service (Windows service SEDMMWinService) and waits until it answers; a start that fails
    /// gives an error message (WindowsServiceCannotBeStarted) as its result.
    /// </summary>
    public class MonitorServiceStartWorker : BackgroundWorker
    {
        private const string ServiceName = "SEDMMWinService";
        private static readonly TimeSpan StartTimeout = TimeSpan.FromSeconds(60);

        private readonly TORVATRAServiceProxy mProxy;

        public MonitorServiceStartWorker(TORVATRAServiceProxy proxy)
        {
            mProxy = proxy;
            WorkerReportsProgress = true;
            WorkerSupportsCancellation = true;
        }

        protected override void OnDoWork(DoWorkEventArgs e)
        {
            ServiceStarterStatus status = ServiceManager.StartWinService(ServiceName, StartTimeout);
            DateTime end = DateTime.Now + StartTimeout;
            while (status == ServiceStarterStatus.Success && !mProxy.IsTorvatraServiceRunning() && DateTime.Now < end)
            {
                if (CancellationPending)
                {
                    e.Cancel = true;
                    return;
                }
                Thread.Sleep(500);
            }

            if (!mProxy.IsTorvatraServiceRunning())
            {
                e.Result = new ServiceMessage(status.ToString(), ServiceMessageImportance.Error) { ErrorType = ServiceMessageErrorType.WindowsServiceCannotBeStarted };
            }
        }
    }
}
