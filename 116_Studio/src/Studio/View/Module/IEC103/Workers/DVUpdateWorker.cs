/*
 * Runs as a background operation that asks a connected device, through an AIec103FileByDotNet, to
 * update its online design version information. The flow matches the log-file worker: test the
 * connection, subscribe to progress, call UpdateOnlineDVInformation and keep its status code for
 * the completion step. Cancelling detaches the progress handler and passes the cancel on to the
 * file object.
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
    internal class DVUpdateWorker : AbstractConnectionRelatedWorker
    {
        private AIec103FileByDotNet file;
        /// <summary>
        /// Status code from UpdateOnlineDVInformation, starting at -1 so that a run that never
        /// calls it is reported as OperationFail.
        /// </summary>
        private int updateStatus;

        public DVUpdateWorker(IDataFacade facade, IConnectionProxy connProxy, AIec103FileByDotNet file) : base(facade)
        {
            ConnectionProxy = connProxy;
            this.file = file;
            updateStatus = -1;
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
                ChangeMessage(LanguageResources.GetString("ReadoutComponentsFitted") + "...");

                file.ProgressChanged += OnFileProgressChanged;

                // Only a result of 0 counts as success. Any other code stops the work with the
                // OperationFail message.
                updateStatus = file.UpdateOnlineDVInformation();

                if (updateStatus == 0)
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
                // Only the status message ids are set here; Status itself is left to the base
                // class.
                switch (updateStatus)
                {
                    case 0:
                        StatusSuccessId = "OperationSuccess";
                        break;
                    case 400:
                        StatusErrorId = "OperationAborted";
                        break;
                    default:
                        StatusErrorId = "OperationFail";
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
                // Maps current over maximum to 0 to 100 with integer division, for example 1 of 3
                // gives 33.
                ReportProgress(arg.ProgressCurrent * 100 / arg.ProgressMax);
            }
        }
        #endregion
    }
}
