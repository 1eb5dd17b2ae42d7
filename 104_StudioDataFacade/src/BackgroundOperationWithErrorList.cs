/*
 * Extends BackgroundOperation with an error list supplied by a driver. A caller first calls one of
 * the InitErrorListWrapper overloads, which walk up from the given object to its device and ask
 * the facade's driver manager for a wrapper. Until that succeeds, every error-list step does
 * nothing. On the worker thread the list is reset before the subclass work runs. On completion,
 * unless the run was canceled, the collected errors are sent as messages and can downgrade the
 * status before the base class picks its final message.
 */
using Studio.Data.Driver;
using Studio.Data.Library;
using Studio.Data.Library.Device;
using Studio.Data.Library.Device.Connection;
using Studio.Data.Model;
using Studio.Data.Model.Configuration;
using System.Collections.Generic;
using System.ComponentModel;

namespace Studio.Data.Facade
{
    public abstract class BackgroundOperationWithErrorList : BackgroundOperation
    {
        /// <summary>
        /// Null until an InitErrorListWrapper overload finds a device; a failed lookup keeps
        /// whatever wrapper was set before.
        /// </summary>
        protected AErrorListWrapper ErrorListWrapper { get; set; }
        protected IDataFacade DataFacade { get; private set; }

        protected BackgroundOperationWithErrorList(IDataFacade facade)
            : base()
        {
            DataFacade = facade;
        }

        #region Init Error List
        /// <summary>
        /// The element, connection and folder overloads all resolve the enclosing DataDevicePort
        /// and return without change if there is none.
        /// </summary>
        public void InitErrorListWrapper(IElement element, AErrorListWrapper.ErrorListSource eSource)
        {
            DataDevicePort devicePort = element.GetFirstParentByType<DataDevicePort>();
            if (devicePort == null) return;
            InitErrorListWrapper(devicePort, eSource);
        }

        public void InitErrorListWrapper(IConnectionProxy connectionProxy, AErrorListWrapper.ErrorListSource eSource)
        {
            var devicePort = connectionProxy.Data.GetFirstParentByType<DataDevicePort>();
            if (devicePort == null) return;
            InitErrorListWrapper(devicePort, eSource);
        }

        public void InitErrorListWrapper(IFileFolderProxy folderProxy, AErrorListWrapper.ErrorListSource eSource)
        {
           var devicePort = folderProxy.Data.GetFirstParentByType<DataDevicePort>();
            if (devicePort == null) return;
            InitErrorListWrapper(devicePort, eSource);
        }

        /// <summary>
        /// Files go through their folder instead, so the manager is chosen by the device's protocol
        /// type and the folder's type id rather than by the device alone.
        /// </summary>
        public void InitErrorListWrapper(IFileProxy fileProxy, AErrorListWrapper.ErrorListSource eSource)
        {
            DataFileFolder fileFolder = fileProxy.Data.GetFirstParentByType<DataFileFolder>();
            if (fileFolder == null) return;
            
            DataDevice equipment = fileFolder.GetFirstParentByType<DataDevice>();
            if (equipment == null) return;
            IDriverManager manager = this.DataFacade.Drivers.GetManager(equipment.ProtocolType, fileFolder.FolderTypeId);
            this.ErrorListWrapper = manager.GetErrorListWrapper(eSource);
        }

        private void InitErrorListWrapper(DataDevicePort devicePort, AErrorListWrapper.ErrorListSource eSource)
        {
            var equipment = devicePort.GetFirstParentByType<DataDevice>();
            if (equipment == null) return;
            var manager = this.DataFacade.Drivers.GetManager(equipment);
            this.ErrorListWrapper = manager.GetErrorListWrapper(eSource);
        }

        /// <summary>
        /// Init Error list
        /// </summary>
        protected void InitErrorList()
        {
            if (ErrorListWrapper == null) return;
            ErrorListWrapper.InitErrorList();
        }

        /// <summary>
        /// Add an error
        /// </summary>
        /// <param name="error"></param>
        protected void AddErrorToErrorList(string error)
        {
            if (ErrorListWrapper == null) return;
            ErrorListWrapper.Errors.Add(error);
        }

        /// <summary>
        /// Log Error list
        /// </summary>
        protected void LogErrorList()
        {
            // Runs on completion, after the subclass work, and asks the wrapper to fill the list
            // before reading it.
            if (ErrorListWrapper == null) return;
            ErrorListWrapper.FillErrorList();
            AErrorList Errors = ErrorListWrapper.Errors;

            for (int i = 0; i < Errors.Count; i++)
            {
                string error = Errors[i].ToString();
                ChangeMessage(error);
            }
            // Only a Success status is downgraded, since Succeeded is false for Error. For
            // example, Success with two errors sends two messages and becomes SuccessWithWarning;
            // the base class then reports the warning status message with the details flag set.
            if (Succeeded && Errors.Count > 0)
            {
                Status = BackgroundOperationStatus.SuccessWithWarning;
            }
        }
        #endregion Init Error List
        #region Overriden Methods

        protected override void OnDoWork(DoWorkEventArgs e)
        {
            try
            {
                // The reset comes before the subclass work that adds errors; the finally still
                // runs the base step if the reset throws.
                InitErrorList();
            }
            finally
            {
                base.OnDoWork(e);
            }
        }

        protected override void OnRunWorkerCompleted(RunWorkerCompletedEventArgs e)
        {
            try
            {
                // A canceled run skips error reporting, so its status is not downgraded and the
                // base handler shows the cancellation message instead.
                if (Canceled)
                    return;
                LogErrorList();
            }
            finally
            {
                base.OnRunWorkerCompleted(e);
            }
        }
        #endregion Overriden Methods
    }
}
