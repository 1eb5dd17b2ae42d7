/*
 * Lets the user close online device connections from a modal dialog and shows the progress and
 * results of each close. The constructor subscribes to the view's close request, and Start fills
 * the view with the logged-on devices and blocks until the dialog closes. Each close request
 * starts a new LogOffDeviceWorker for that one device. The worker's message, progress and
 * completion events are relayed back to the view.
 */
#region

using System;
using System.Collections.Generic;
using System.ComponentModel;
using Studio.Data.Facade;
using Studio.Data.Library.Device;
using Studio.View.Module.Security.Workers;
using DialogResult = System.Windows.Forms.DialogResult;

#endregion

namespace Studio.View.Module.Security.Dialogs
{
    /// <summary>
    ///     Class represents the Dialog, which closes all Online Connections.
    /// </summary>
    public class CloseConnectionDialogPresenter
    {
        #region Fields

        private ICloseConnectionDialog mViewInstance;

        private Studio.Security.IDeviceConnectionManager mDeviceConnectionManager;

        private IDataFacade mDataFacade;

        #endregion

        #region Ctor

        /// <summary>
        ///     Initializes an instance of a presenter
        /// </summary>
        public CloseConnectionDialogPresenter(ICloseConnectionDialog viewInstance, Studio.Security.IDeviceConnectionManager deviceConnectionManager, IDataFacade dataFacade)
        {          
            this.mDeviceConnectionManager = deviceConnectionManager;
            this.mDataFacade = dataFacade;
            this.mViewInstance = viewInstance;
            // Subscribed here rather than in Start, so close requests are handled as soon as the
            // presenter exists.
            this.mViewInstance.CloseOnlineDevice += OnCloseOnlineDevice;
        }

        #endregion

        #region Methods

        /// <summary>
        ///     Method which shows the Dialog
        /// </summary>
        public DialogResult Start(List<IDeviceProxy> logOnDeviceList)
        {
            // ToArray passes the view a copy, so later changes to the caller's list do not reach
            // it.
            this.mViewInstance.LoadData(logOnDeviceList.ToArray());
            return this.mViewInstance.ShowDialog();
        }

        /// <summary>
        ///     Method starts the Worker to close a the selected Connection
        /// </summary>
        private void OnCloseOnlineDevice(object sender, Melrovex.Common.EventArgs<IDeviceProxy> e)
        {
            try
            {
                // Each request gets its own worker holding a one-element array, so runs never
                // share state.
                var worker = new LogOffDeviceWorker(this.mDeviceConnectionManager, new[] { e.Content }, this.mDataFacade);
                worker.OnWorked += OnWorked;
                worker.OnProgressChanged += OnProgressChanged;
                worker.MessageChanged += OnMessageChanged;

                worker.RunWorkerAsync();
            }
            catch (Exception)
            {
                // If the worker cannot be built or started, the view still gets the same finished
                // call as after a completed run.
                this.mViewInstance.LogOffDeviceUpdateFisnished();
            }
        }
        #endregion

        #region Worker Eventhandler

        /// <summary>
        ///     Eventhandler to update the status
        /// </summary>
        private void OnMessageChanged(object sender, BackgroundMessageEventArgs e)
        {
            this.mViewInstance.ChangeStatus(e.Content, e.IsStatusMessage);
        }

        /// <summary>
        ///     Eventhandler to update current progress
        /// </summary>
        private void OnProgressChanged(object sender, ProgressChangedEventArgs e)
        {
            this.mViewInstance.ReportProgress(e.ProgressPercentage);
        }

        /// <summary>
        ///     Eventhandler to show the results
        /// </summary>
        private void OnWorked(object sender, RunWorkerCompletedEventArgs e)
        {
            // If the sender is not a LogOffDeviceWorker, no results are shown, but the finished
            // call below still runs.
            var worker = sender as LogOffDeviceWorker;
            if (worker != null)
            {
                this.mViewInstance.ShowResults(worker.DeviceInfoList);
            }

            this.mViewInstance.LogOffDeviceUpdateFisnished();
        }
        #endregion
    }
}
