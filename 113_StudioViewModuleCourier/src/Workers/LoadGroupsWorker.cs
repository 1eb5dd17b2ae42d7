/*
 * Checks the device connection, then loads the settings and PSL groups through a nested subclass
 * of the Courier command control and stores how many were found. A run counts as successful only
 * when loading returns true and at least one group exists. A failed connection test is logged
 * instead. Completion turns Succeeded into a success or error status with a matching message id.
 */
using System.ComponentModel;
using Melrovex.Globalization;
using Studio.Data.Driver.Command.Courier;
using Studio.Data.Driver.Courier;
using Studio.Data.Facade;
using Studio.Data.Facade.Workers;
using Studio.Data.Library;
using Studio.Data.Library.Device.Command;
using Studio.Data.Library.Device.Connection;

namespace Studio.View.Module.Courier.Workers
{
    ///<summary>
    /// Loads settings and PSL groups from the connected device.
    ///</summary>
    internal class LoadGroupsWorker : AbstractConnectionRelatedWorker
    {
        #region ---- Properties ----

        /// <summary>
        /// Count of settings and PSL groups from the last successful load. It stays at its default
        /// of 0 whenever the run fails.
        /// </summary>
        public int Result { get; private set; }

        #endregion

        /// <summary>
        /// Initializes a new instance of the <see cref="LoadGroupsWorker"/> class.
        /// </summary>
        public LoadGroupsWorker(IDataFacade facade, IConnectionProxy connProxy)
            : base(facade)
        {
            base.ConnectionProxy = connProxy;
        }

        protected override void OnDoWork(DoWorkEventArgs e)
        {
            base.OnDoWork(e);

            base.Succeeded = false;

            bool connectionSuccess = this.TestConnection();

            if (connectionSuccess)
            {
                base.ChangeMessage(LanguageResources.GetString("ExtractingDataFromDevice") + "...");
                GroupsCommandControl commandControl = new GroupsCommandControl(base.ConnectionProxy);

				// A load that returns true but yields no groups is treated as a failure too.
				// Canceled then selects between the aborted and failed messages.
				if (commandControl.LoadGroups() == false ||
					commandControl.SettingsAndPSLGroupsCount < 1)
				{
					if (commandControl.Canceled)
					{
						base.ChangeMessage(LanguageResources.GetString("OperationAborted"));
					}
					else
					{
						base.ChangeMessage(LanguageResources.GetString("OperationFail"));
					}
					return;
				}

                base.Succeeded = true;
	            this.Result = commandControl.SettingsAndPSLGroupsCount;
                base.ReportProgress(100);
            }
            else
            {
                // On a failed connection test nothing is loaded and Succeeded stays false, so
                // completion reports an error.
                base.LogTestConnection(base.ConnectionProxy, connectionSuccess);    
            }
    	}

        /// <summary>
        /// The driver's command control with its group loading (protected there) callable here.
        /// </summary>
        private class GroupsCommandControl : ACourierCommandControl
        {
            public GroupsCommandControl(IConnectionProxy connProxy)
                : base(connProxy)
            {
            }

            /// <summary>
            /// Declared with new, so it hides the base method rather than overriding it, and code
            /// calling through the base type does not reach it.
            /// </summary>
            public new bool LoadGroups()
            {
                return base.LoadGroups();
            }
        }

    	protected override void OnRunWorkerCompleted(RunWorkerCompletedEventArgs e)
        {
            try
            {
                if (base.Succeeded)
                {
                    base.StatusSuccessId = "OperationSuccess";
                    base.Status = BackgroundOperationStatus.Success;
                }
                else
                {
                    base.StatusErrorId = "OperationFail";
                    base.Status = BackgroundOperationStatus.Error;
                }
            }
            finally
            {
                // Runs in finally, so base completion still happens after the status and message
                // ids are set, even if setting the status throws.
                base.OnRunWorkerCompleted(e);
            }
        }
    }
}
