using System;
using System.ComponentModel;
using Melrovex.Common;
using Melrovex.Globalization;
using Studio.Data.Facade;
using Studio.View.Module.Systems.Managers.Utils;

namespace Studio.View.Module.Systems.Workers
{
    /// <summary>
    /// Runs a data-models operation of the TORVATRA service in the progress dialog: starts the
    /// service when it is stopped, asks for credentials while the file's location refuses access,
    /// and passes on the operation's progress and messages.
    /// </summary>
    public class DataModelsServiceWorker : BackgroundOperation
    {
        private readonly DmmsOperation mOperation;

        public DataModelsServiceWorker(DmmsOperation operation)
        {
            mOperation = operation;
        }

        /// <summary>
        /// Raised when the location of the file asks for a login; the handler sets Credentials,
        /// or leaves them null when the user declines.
        /// </summary>
        public event EventHandler<CredentialsEventArgs> WaitForCredentials;

        public Credentials Credentials { get; set; }

        public void UpdateProgress(int percentProgress)
        {
            ReportProgress(percentProgress);
        }

        public void AddMessage(string message)
        {
            ChangeMessage(message);
        }

        protected override void OnDoWork(DoWorkEventArgs e)
        {
            base.OnDoWork(e);
            Succeeded = false;

            mOperation.Init(this);

            if (!mOperation.IsTorvatraServiceRunning() && mOperation.StartTorvatraService() != ServiceStarterStatus.Success)
            {
                AddMessage(LanguageResources.GetString("WindowsServiceCannotBeStarted"));
                return;
            }

            if (!mOperation.IsTorvatraComServiceAvailable())
            {
                AddMessage(LanguageResources.GetString("WindowsServiceCannotBeStarted"));
                return;
            }

            OperationResult access = mOperation.CheckAccess();
            while (access == OperationResult.FailedByAccessPermission && !CancellationPending)
            {
                Credentials = null;
                if (WaitForCredentials != null)
                {
                    WaitForCredentials(this, new CredentialsEventArgs { Credentials = new Credentials { ServerName = mOperation.ServerName } });
                }

                if (Credentials == null)
                {
                    mOperation.Break();
                    Canceled = true;
                    return;
                }

                access = mOperation.SetCredentials(Credentials);
            }

            if (access != OperationResult.Success || CancellationPending)
            {
                return;
            }

            OperationResult result = mOperation.Run();
            if (result == OperationResult.Success || result == OperationResult.SuccessWithoutChanges)
            {
                mOperation.SetOperationStatusSuccess();
                Succeeded = true;
            }
        }

        protected override void OnRunWorkerCanceled()
        {
            mOperation.Break();
            base.OnRunWorkerCanceled();
        }
    }
}
