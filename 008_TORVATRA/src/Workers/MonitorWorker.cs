using System.Collections.Generic;
using System.ComponentModel;
using System.Threading;
using Melrovex.Common;

namespace TORVATRA.Workers
{
    /// <summary>
    /// Follows an operation of the service until it ends: reports its progress and messages, passes a cancel on to
    /// the service, and gives the operation's first error (a ServiceMessage) as its result.
    /// </summary>
    public class MonitorWorker : BackgroundWorker
    {
        private const int PollInterval = 200;

        private readonly TORVATRAServiceProxy mProxy;
        private readonly string mOperationId;
        private readonly bool mReadMessages;

        public MonitorWorker(TORVATRAServiceProxy proxy, string operationId)
            : this(proxy, operationId, true)
        {
        }

        /// <summary>
        /// With readMessages false the operation's messages are left in the service for the caller to read.
        /// </summary>
        public MonitorWorker(TORVATRAServiceProxy proxy, string operationId, bool readMessages)
        {
            mProxy = proxy;
            mOperationId = operationId;
            mReadMessages = readMessages;
            WorkerReportsProgress = true;
            WorkerSupportsCancellation = true;
        }

        protected override void OnDoWork(DoWorkEventArgs e)
        {
            ServiceMessage error = null;
            bool running = true;
            bool cancelSent = false;
            while (running)
            {
                running = mProxy.IsOperationRunning(mOperationId);
                if (CancellationPending && !cancelSent)
                {
                    mProxy.CancelOperation(mOperationId);
                    cancelSent = true;
                }

                if (mReadMessages)
                {
                    error = Report(mProxy.GetOperationProgress(mOperationId), mProxy.GetOperationMessages(mOperationId)) ?? error;
                }

                if (running)
                {
                    Thread.Sleep(PollInterval);
                }
            }

            if (cancelSent)
            {
                e.Cancel = true;
                return;
            }

            if (error == null && mProxy.GetOperationState(mOperationId) == OperationState.FinishedWithError)
            {
                error = new ServiceMessage(string.Empty, ServiceMessageImportance.Error);
            }
            e.Result = error;
        }

        /// <summary>
        /// Reports the messages (the driver's progress texts, which it posts as Info, as status lines and log lines); gives the first error.
        /// </summary>
        private ServiceMessage Report(int progress, List<ServiceMessage> messages)
        {
            ServiceMessage error = null;
            if (messages == null || messages.Count == 0)
            {
                ReportProgress(progress);
                return null;
            }

            foreach (ServiceMessage message in messages)
            {
                switch (message.MessageType)
                {
                    case ServiceMessageImportance.None:
                    case ServiceMessageImportance.Normal:
                    case ServiceMessageImportance.Important:
                    case ServiceMessageImportance.Info:
                        if (!string.IsNullOrEmpty(message.Message))
                        {
                            // Logged by the presenter on the wizard's thread: the progress page's log appender waits for
                            // that thread, so a log call from here could deadlock with one from there.
                            ReportProgress(progress, new ServiceMessage(message.Message, ServiceMessageImportance.Debug));
                        }
                        ReportProgress(progress, new ServiceMessage(message.Message, ServiceMessageImportance.Message));
                        break;
                    case ServiceMessageImportance.Error:
                        error = error ?? message;
                        ReportProgress(progress, message);
                        break;
                    default:
                        ReportProgress(progress, message);
                        break;
                }
            }
            return error;
        }
    }
}
