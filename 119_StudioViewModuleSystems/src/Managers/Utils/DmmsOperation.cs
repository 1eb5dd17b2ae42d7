/*
 * Base for data-model operations carried out by a Windows service through TORVATRAServiceProxy,
 * reporting progress and messages to a DataModelsServiceWorker. One status field moves through a
 * fixed sequence: dsUnknown at construction, dsInitilized through Init, dsInProgress inside
 * ServiceRequest, then dsCanceled, dsAborted or dsSucceded through Break, Abort or
 * SetOperationStatusSuccess. CanContinue gates Run, CheckAccess and SetCredentials on the
 * initialized or in-progress states, so Init must be called before any of them does work.
 * Subclasses start a service operation, pass the returned id to ServiceRequest, which polls until
 * the service stops, and then map the final state with GetOperationResult or GetAccessResult.
 */
using System;
using System.ServiceProcess;
using Melrovex.Common;
using Melrovex.Common.ServiceObjects;
using Melrovex.Globalization;
using Framework.ServiceManagement;
using Studio.Data.Library;
using Studio.Data.Model.Configuration;
using Studio.View.Module.Systems.Workers;
using System.Collections.Generic;
using System.Threading;

#pragma warning disable CS1591
namespace Studio.View.Module.Systems.Managers.Utils
{
    /// <summary>
    /// Holds the archive path and the filtered device list given at construction. Subclasses supply
    /// Run and may replace CheckAccess and SetCredentials.
    /// </summary>
    public abstract class DmmsOperation
    {
        /// <summary>
        /// DMMS operation status.
        /// </summary>
        protected enum DmmsStatus
        {
            dsUnknown = 0,
            dsInitilized = 1,
            /// <summary>
            /// Values continue implicitly from dsInitilized = 1, so dsInProgress is 2, dsSucceded
            /// 3, dsCanceled 4 and dsAborted 5.
            /// </summary>
            dsInProgress,
            dsSucceded,
            dsCanceled,
            dsAborted
        }

        #region Private fields

        /// <summary>
        /// Name passed to ServiceManager for the status, running and start calls.
        /// </summary>
        private string serviceName = "SEDMMWinService";
        /// <summary>
        /// Five minutes (0 h, 5 min, 0 s), the longest StartTorvatraService lets ServiceManager
        /// wait for the service to start.
        /// </summary>
        private TimeSpan serviceStartingTimeout = new TimeSpan(0, 5, 0);

        private DmmsStatus dmmsStatus;
        /// <summary>
        /// Null until Init runs; while it is null, UpdateProgress and AddMessage do nothing.
        /// </summary>
        private DataModelsServiceWorker dmmsWorker;

        private string sdmaFilePath;
        /// <summary>
        /// Stays null when the constructor receives no devices, as it does for an import.
        /// GetDevicesInfo iterates this list.
        /// </summary>
        private List<DataDevice> selectedDataDevicesIn;

        #endregion

        public DmmsOperation(DataDevice[] allDataDevices, string sdmaFilePathIn)
        {
            // The list is created only when devices are given, and then holds only the devices
            // kept by FilterDevicesList.
            if (allDataDevices != null)
            {
                this.selectedDataDevicesIn = new List<DataDevice>();

                this.FilterDevicesList(allDataDevices);
            }

            if (sdmaFilePathIn != null)
            {
                // A null path leaves sdmaFilePath null, so FilePath returns null and the base
                // CheckAccess returns Failed.
                this.sdmaFilePath = sdmaFilePathIn;
            }

            // dsUnknown fails CanContinue, so Run, CheckAccess and SetCredentials return Failed
            // until Init has been called.
            this.dmmsStatus = DmmsStatus.dsUnknown;
        }

        /// <summary>
        /// Gets server name.
        /// </summary>
        public string ServerName { get; set; }

        /// <summary>
        /// Gets SDMA file path.
        /// </summary>
        public string FilePath
        {
            get
            {
                return this.sdmaFilePath;
            }
        }

        /// <summary>
        /// Gets DMMS operation status.
        /// </summary>
        protected DmmsStatus OperationStatus
        {
            get { return this.dmmsStatus; }
        }

        /// <summary>
        /// Checks operation status to be either in progress or initialized.
        /// </summary>
        protected bool CanContinue()
        {
            // True only for dsInitilized and dsInProgress; unknown, succeeded, cancelled and
            // aborted operations make no further service calls.
            return this.dmmsStatus == DmmsStatus.dsInProgress
                || this.dmmsStatus == DmmsStatus.dsInitilized;
        }

        /// <summary>
        /// Checks DMMS operation status to be succeded.
        /// </summary>
        /// <returns>True if DMMS operation is succeded.</returns>
        public bool IsSucceded()
        {
            return this.dmmsStatus == DmmsStatus.dsSucceded;
        }

        /// <summary>
        /// Gets initialized DMMS worker.
        /// </summary>
        /// <returns>
        /// DMMS worker instance.
        /// </returns>
        protected DataModelsServiceWorker GetWorker()
        {
            return this.dmmsWorker;
        }

        /// <summary>
        /// Initializes DMMS operation.
        /// </summary>
        /// <param name="dmmsWorkerIn">DMMS worker.</param>
        public void Init(DataModelsServiceWorker dmmsWorkerIn)
        {
            int numOfUpdatedDevices = 1;
            // The worker is stored before the status is decided, so the message added on the
            // aborted branch can reach it.
            this.dmmsWorker = dmmsWorkerIn;

            // Receive status.
            if (0 != numOfUpdatedDevices)
            {
                // This state is what lets the first call to CanContinue pass.
                this.dmmsStatus = DmmsStatus.dsInitilized;
            }
            else
            {
                this.dmmsStatus = DmmsStatus.dsAborted;
                this.AddMessage(LanguageResources.GetString("WindowsServiceCannotBeStarted"));
            }
        }

        #region Service manager

        /// <summary>
        /// Gets TORVATRA umbrella service status.
        /// </summary>
        public ServiceControllerStatus? GetTorvatraServiceStatus()
        {
            // Nullable result from ServiceManager for the named service.
            return ServiceManager.GetServiceStatus(serviceName);
        }

        /// <summary>
        /// Check TORVATRA umbrella service is running status.
        /// </summary>
        public bool IsTorvatraServiceRunning()
        {
            return ServiceManager.IsServiceRunning(serviceName);
        }

        /// <summary>
        /// Start TORVATRA umbrella service.
        /// </summary>
        public ServiceStarterStatus StartTorvatraService()
        {
            // Starts the named service and waits up to serviceStartingTimeout.
            return ServiceManager.StartWinService(this.serviceName, this.serviceStartingTimeout);
        }

        /// <summary>
        /// Gets TORVATRA COM Service availibility.
        /// </summary>
        public bool IsTorvatraComServiceAvailable()
        {
            return TORVATRAServiceProxy.Instance.IsComServiceAvailable;
        }

        #endregion

        #region Managing

        /// <summary>
        /// Breaks DMMS operation.
        /// </summary>
        public void Break()
        {
            // Cancels the operation. The next pass of the ServiceRequest loop sees dsCanceled and
            // sends CancelOperation to the service once, then keeps polling until the service
            // stops.
            this.dmmsStatus = DmmsStatus.dsCanceled;
        }

        /// <summary>
        /// Aborts DMMS operation.
        /// </summary>
        protected void Abort()
        {
            // Makes CanContinue false, but unlike Break it does not lead ServiceRequest to send
            // CancelOperation; the loop only stops reading progress.
            this.dmmsStatus = DmmsStatus.dsAborted;
        }

        /// <summary>
        /// Checks DMMS operation status.
        /// </summary>
        /// <param name="statusToCheckIn">
        /// Status to check.
        /// </param>
        /// <returns>
        /// True if given status is equal to operation status, otherwise false.
        /// </returns>
        protected bool CheckStatus(DmmsStatus statusToCheckIn)
        {
            return (this.dmmsStatus == statusToCheckIn);
        }

        /// <summary>
        /// Sets DMMS operation status success.
        /// </summary>
        public void SetOperationStatusSuccess()
        {
            // In this class, the only place where dsSucceded is set; IsSucceded depends on a call
            // to this method.
            this.dmmsStatus = DmmsStatus.dsSucceded;
        }

        /// <summary>
        /// Updates DMMS worker progress state.
        /// </summary>
        /// <param name="percentProgressIn">
        /// Progress state.
        /// </param>
        protected void UpdateProgress(int percentProgressIn)
        {
            // Progress is dropped when no worker has been set by Init.
            if (this.dmmsWorker != null)
            {
                this.dmmsWorker.UpdateProgress(percentProgressIn);
            }
        }

        /// <summary>
        /// Adds message to DMMS worker.
        /// </summary>
        /// <param name="messageIn">
        /// Message text.
        /// </param>
        protected void AddMessage(string messageIn)
        {
            if (this.dmmsWorker != null)
            {
                this.dmmsWorker.AddMessage(messageIn);
            }
        }

        /// <summary>
        /// Do nothing wait for a moment.
        /// </summary>
        protected void WaitAMoment()
        {
            // Sets the 200 ms pause between the polls of ServiceRequest, so the service is queried
            // at most about five times a second.
            Thread.Sleep(200);
        }
        #endregion

        /// <summary>
        /// Flushes messages to DMMS worker.
        /// </summary>
        /// <param name="messagesIn">
        /// Messages data.
        /// </param>
        private void FlushMessages(List<ServiceMessage> messagesIn)
        {
            if (messagesIn != null)
            {
                foreach (ServiceMessage message in messagesIn)
                {
                    // Messages of the four listed importance types with non-empty text are
                    // forwarded; any other MessageType value falls through the switch and is
                    // dropped.
                    switch (message.MessageType)
                    {
                        case ServiceMessageImportance.None:
                        case ServiceMessageImportance.Error:
                        case ServiceMessageImportance.Warning:
                        case ServiceMessageImportance.Info:
                            if (!string.IsNullOrEmpty(message.Message))
                            {
                                this.AddMessage(message.Message);
                            }

                            break;
                    }
                }
            }
        }

        /// <summary>
        /// Data models operation start.
        /// </summary>
        /// <returns>
        /// Operation success status.
        /// </returns>
        public abstract OperationResult Run();

        /// <summary>
        /// Checks remote path access permission.
        /// </summary>
        /// <returns>
        /// Operation success status.
        /// </returns>
        public virtual OperationResult CheckAccess()
        {
            // Only an operation in the initialized or in-progress state is checked.
            if (this.CanContinue())
            {
                // An operation built without a path, such as an update, fails here.
                if (string.IsNullOrEmpty(this.FilePath))
                {
                    return OperationResult.Failed;
                }

                // Local paths need no service round trip and pass at once.
                if (!Pathing.CheckIfRemotePath(this.FilePath))
                {
                    return OperationResult.Success;
                }

                string localLanguage = LanguageResources.Language;
                // For a remote path, the service checks access to the root UNC form of the path,
                // not the full file path.
                string operationId = TORVATRAServiceProxy.Instance.CheckAccessToRemotePath(localLanguage, Pathing.GetRootUNCPath(this.FilePath));

                this.ServiceRequest(operationId);

                return this.GetAccessResult(operationId);
            }

            return OperationResult.Failed;
        }

        /// <summary>
        /// Sets credentials for data model/dma folder acceptance.
        /// </summary>
        /// <param name="credentials">Login and password for remote location acceptance.</param>
        /// <returns>Operation result.</returns>
        public virtual OperationResult SetCredentials(Credentials credentials)
        {
            if (this.CanContinue())
            {
                string localLanguage = LanguageResources.Language;

                // Hands the service the login for the root UNC form of FilePath; the same
                // GetAccessResult check then tells whether access is now granted.
                string operationId = TORVATRAServiceProxy.Instance.SetServiceUsernameAndPassword(
                    localLanguage,
                    credentials.Login,
                    credentials.Password,
                    Pathing.GetRootUNCPath(this.FilePath));

                this.ServiceRequest(operationId);

                return this.GetAccessResult(operationId);
            }

            return OperationResult.Failed;
        }

        /// <summary>
        /// Gets access result.
        /// </summary>
        /// <param name="operationId">Current operation identificator.</param>
        /// <returns>Access result.</returns>
        public virtual OperationResult GetAccessResult(string operationId)
        {
            // The state of the finished operation decides the result; a null state or any state
            // other than Complete yields Failed.
            OperationState? operationState = TORVATRAServiceProxy.Instance.GetOperationState(operationId);
            if (operationState.HasValue && operationState == OperationState.Complete)
            {
                // ServerName is updated whenever the state is Complete, including when access is
                // then refused.
                this.ServerName = TORVATRAServiceProxy.Instance.GetCheckingSourceNameOrPath(operationId);
                if (!TORVATRAServiceProxy.Instance.GetAccessResultByOperationId(operationId))
                {
                    // A completed check that reports no access returns FailedByAccessPermission
                    // rather than Failed.
                    return OperationResult.FailedByAccessPermission;
                }

                return OperationResult.Success;
            }

            return OperationResult.Failed;
        }

        /// <summary>
        /// Gets operation result.
        /// </summary>
        /// <param name="operationId">Current operation identificator.</param>
        /// <returns>Operation result.</returns>
        public virtual OperationResult GetOperationResult(string operationId)
        {
            // Complete maps to Success and CompleteWithoutChanges to SuccessWithoutChanges; a null
            // state or any other state yields Failed.
            OperationState? operationState = TORVATRAServiceProxy.Instance.GetOperationState(operationId);
            if (operationState.HasValue && operationState == OperationState.Complete)
            {
                return OperationResult.Success;
            }
            else if (operationState.HasValue && operationState == OperationState.CompleteWithoutChanges)
            {
                return OperationResult.SuccessWithoutChanges;
            }

            return OperationResult.Failed;
        }

        /// <summary>
        /// A null or empty operation id is taken to mean that the service did not start the
        /// request. The method then reports whichever operation is running and returns true.
        /// </summary>
        protected bool CheckIfServiceIsBusy(string operationId)
        {
            if (string.IsNullOrEmpty(operationId))
            {
                string runningOperationId = string.Empty;
                string runningOperationMessage = string.Empty;
                int runningOperationProgress = 0;

                runningOperationId = TORVATRAServiceProxy.Instance.GetIdOfRunningOperation();
                // When the service names no running operation, the caption stays empty and the
                // progress stays 0.
                if (!string.IsNullOrEmpty(runningOperationId))
                {
                    runningOperationProgress = TORVATRAServiceProxy.Instance.GetOperationProgress(runningOperationId);
                    runningOperationMessage = this.GetRunningOperationTypeMessage(runningOperationId);
                }

                this.AddMessage(LanguageResources.GetString("ServiceIsBusy"));
                // For example, a running export at 40 gives "<OperationType>: <caption>
                // (<Progress>: 40)", with each label translated.
                this.AddMessage(string.Format("{0}: {1} ({2}: {3})",
                    LanguageResources.GetString("OperationType"),
                    runningOperationMessage,
                    LanguageResources.GetString("Progress"),
                    runningOperationProgress));

                return true;
            }

            return false;
        }

        /// <summary>
        /// Gets DMMS operation request.
        /// </summary>
        /// <param name="operationId">
        /// Operation identificator.
        /// </param>
        public void ServiceRequest(string operationId)
        {
            // Is extra job have no opposite op. executions.
            if(this.CheckIfServiceIsBusy(operationId))
            {
                // Returns with the status unchanged and without polling, so the id is never
                // queried.
                return;
            }

            // Set before the loop, so the first pass reads progress even if the operation had only
            // been initialized.
            this.dmmsStatus = DmmsStatus.dsInProgress;

            // Makes sure CancelOperation is sent only once, although the loop keeps polling until
            // the service stops.
            bool breakByUser = false;

            // The body runs once before IsOperationRunning is first asked, so even an operation
            // that ends quickly gets one progress and message read.
            do
            {
                if (this.CanContinue())
                {
                    // Progress and messages are read only while CanContinue holds; after Break or
                    // Abort the loop only waits.
                    int progress = TORVATRAServiceProxy.Instance.GetOperationProgress(operationId);
                    List<ServiceMessage> messages = TORVATRAServiceProxy.Instance.GetOperationMessages(operationId);
                    this.FlushMessages(messages);
                    this.UpdateProgress(progress);
                }
                else
                {
                    if (!breakByUser && this.CheckStatus(DmmsStatus.dsCanceled))
                    {
                        breakByUser = true;
                        TORVATRAServiceProxy.Instance.CancelOperation(operationId);
                    }
                }

                this.WaitAMoment();
            }
            while (true == TORVATRAServiceProxy.Instance.IsOperationRunning(operationId));

            // One more read after the loop, also made after a cancel, passes the service's last
            // messages for this id to the worker.
            List<ServiceMessage> lastOperationMessages = TORVATRAServiceProxy.Instance.GetOperationMessages(operationId);

            this.FlushMessages(lastOperationMessages);
        }

        /// <summary>
        /// Gets running operation type.
        /// </summary>
        /// <param name="operationId">
        /// Operation identificator.
        /// </param>
        /// <returns>
        /// Running operation type caption.
        /// </returns>
        public string GetRunningOperationTypeMessage(string operationId)
        {
            // Turns the service's operation type into a localized caption for the busy message.
            OperationType? operationType = TORVATRAServiceProxy.Instance.GetOperationType(operationId);
            string caption = LanguageResources.GetString("Unknown");

            if (!operationType.HasValue)
            {
                // A null type keeps the "Unknown" caption, and so does any type not listed in the
                // switch.
                return caption;
            }

            switch (operationType.Value)
            {
                case OperationType.ValidateRemoteServer:
                    caption = LanguageResources.GetString("ValidatingServer");
                    break;

                case OperationType.CheckServerIndex:
                    caption = LanguageResources.GetString("CheckingServerIndex");
                    break;

                case OperationType.CreateDataModelsTemplate:
                    caption = LanguageResources.GetString("CreatingDataModelsTemplate");
                    break;

                case OperationType.ExportDataModels:
                    caption = LanguageResources.GetString("ExportingDataModels");
                    break;

                case OperationType.ExportStudioDataModels:
                    caption = LanguageResources.GetString("ExportingStudioDataModels");
                    break;

                case OperationType.GetRemoteServerIndex:
                    caption = LanguageResources.GetString("ReadingRemoteIndex");
                    break;

                case OperationType.GetLocalServerIndex:
                    caption = LanguageResources.GetString("ReadingLocalIndex");
                    break;

                case OperationType.ImportDataModels:
                    caption = LanguageResources.GetString("ImportingDataModels");
                    break;

                case OperationType.ImportStudioDataModels:
                    caption = LanguageResources.GetString("ImportingStudioDataModels");
                    break;

                case OperationType.LocalStorageIndexing:
                    caption = LanguageResources.GetString("IndexingLocalDataModels");
                    break;

                case OperationType.RemoteStorageIndexing:
                    caption = LanguageResources.GetString("IndexingRemoteDataModels");
                    break;

                case OperationType.InstallBundleDataModels:
                    caption = LanguageResources.GetString("InstallingDataModels");
                    break;

                case OperationType.RemoveBundleDataModels:
                    caption = LanguageResources.GetString("RemovingDataModels");
                    break;

                case OperationType.UpdateStudioDataModels:
                    caption = LanguageResources.GetString("UpdatingStudioDataModels");
                    break;
            }

            return caption;
        }

        /// <summary>
        /// Gets devices info.
        /// </summary>
        /// <returns>
        /// List of devices.
        /// </returns>
        protected List<DeviceInfoObject> GetDevicesInfo()
        {
            // Builds one DeviceInfoObject per kept device. The model text is trimmed, so " X100 "
            // is sent as "X100".
            List<DeviceInfoObject> result = new List<DeviceInfoObject>();

            foreach (DataDevice dataDevice in this.selectedDataDevicesIn)
            {
                result.Add(new DeviceInfoObject()
                {
                    DeviceTypeId = dataDevice.ProtocolType,
                    ModelNumber = dataDevice.PresentedModel.Trim()
                });
            }

            return result;
        }

        /// <summary>
        /// Filters devices list.
        /// </summary>
        /// <param name="dataDevicesIn">
        /// Devices array.
        /// </param>
        protected void FilterDevicesList(DataDevice[] dataDevicesIn)
        {
            // The list is cleared first, so a repeated call does not add duplicates.
            this.selectedDataDevicesIn.Clear();

            foreach (DataDevice device in dataDevicesIn)
            {
                // Keeps only devices that are neither IsS30Device nor IsEProDevice. For example,
                // three devices with one S30 device among them leave two entries.
                if (false == device.IsS30Device && false == device.IsEProDevice)
                {
                    this.selectedDataDevicesIn.Add(device);
                }
            }
        }
    }
}
#pragma warning restore CS1591
