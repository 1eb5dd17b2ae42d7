/*
 * Runs as a background operation that reads design version information from a connected device
 * through an AIec103FileByDotNet and writes it to a log file. The constructor clears the file
 * object's cancel state and sets up error reporting for the connection. OnDoWork tests the
 * connection, subscribes to the file's progress events and calls LogOnlineDVInformation with the
 * log path and the application version. The resulting status code is kept in createLogStatus,
 * which OnRunWorkerCompleted later turns into the operation's final status and message. Cancelling
 * detaches the progress handler and passes the cancel on to the file object.
 */
using System;
using System.ComponentModel;
using Melrovex.Globalization;
using Studio.Data.Driver;
using Studio.Data.Driver.File.Iec103;
using Studio.Data.Facade;
using Studio.Data.Facade.Workers;
using Studio.Data.Library.Device.Connection;
using Melrovex.Common;
using Studio.Data.Driver.File;


namespace Studio.View.Module.IEC103.Workers
{
    internal class DVReportToLogFileWorker : AbstractConnectionRelatedWorker
    {
        private AIec103FileByDotNet file;
        public string logFilePath;
        /// <summary>
        /// Status code returned by LogOnlineDVInformation: 0 means success, 400 means aborted, and
        /// anything else means failure.
        /// </summary>
        private int createLogStatus;

        public DVReportToLogFileWorker(IDataFacade facade, IConnectionProxy connProxy, AIec103FileByDotNet file, string logFilePath) : base(facade)
        {
            ConnectionProxy = connProxy;
            this.file = file;
            this.logFilePath = logFilePath;
            // Starts at -1 so that a run which never reaches the log call, for example because the
            // connection test fails, ends as OperationFail.
            createLogStatus = -1;
            file.ResetCancel();
            InitErrorListWrapper(connProxy, AErrorListWrapper.ErrorListSource.InterfaceDriver);
        }

        protected override void OnDoWork(DoWorkEventArgs e)
        {
            base.OnDoWork(e);
            Succeeded = false;

            bool success = TestConnection();

            if (success == true)
            {
                ChangeMessage(LanguageResources.GetString("ReadoutDesignVersionInformation") + "...");

                file.ProgressChanged += OnFileProgressChanged;

                // Blocks until the file object has written the log, and reports progress through
                // OnFileProgressChanged while it runs.
                createLogStatus = file.LogOnlineDVInformation(logFilePath, VersionInfo.AssemblyVersionShortWithStage);

                if (createLogStatus == 0)
                {
                    Succeeded = true;
                }
                else
                {
                    ChangeMessage("OperationFail");
                    return;
                }

            }
            else
            {
                LogTestConnection(ConnectionProxy, false);
            }
        }

        protected override void OnRunWorkerCanceled()
        {
            try
            {
                // Locking the worker keeps the unsubscribe and the cancel forwarding together as
                // one step.
                lock (this)
                {
                    if (file != null)
                    {
                        file.ProgressChanged -= OnFileProgressChanged;
                        file.ActionCanceled(this, EventArgs.Empty);
                    }
                }
            }
            finally
            {
                base.OnRunWorkerCanceled();
            }
        }

        protected override void OnRunWorkerCompleted(RunWorkerCompletedEventArgs e)
        {
            try
            {
                // Unlike OnDoWork, this also sets Status, so the success or error outcome comes
                // from the stored code rather than from Succeeded.
                switch (createLogStatus)
                {
                    case 0:
                        StatusSuccessId = "OperationSuccess";
                        Status = BackgroundOperationStatus.Success;
                        break;
                    case 400:
                        StatusErrorId = "OperationAborted";
                        Status = BackgroundOperationStatus.Error;
                        break;
                    default:
                        StatusErrorId = "OperationFail";
                        Status = BackgroundOperationStatus.Error;
                        break;

                }
            }
            finally
            {
                base.OnRunWorkerCompleted(e);
            }
        }

        #region FileProgresssChanged Event Handling
        private void OnFileProgressChanged(object sender, AProgressMonitorEventArgs arg)
        {
            if (IsBusy)
            {
                // Converts progress to a percentage with integer division, for example 30 of 120
                // gives 3000 / 120 = 25.
                ReportProgress(arg.ProgressCurrent * 100 / arg.ProgressMax);
            }
        }
        #endregion

    }
}
