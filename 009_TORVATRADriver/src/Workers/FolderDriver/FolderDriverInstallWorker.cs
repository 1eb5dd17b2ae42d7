/*
 * Installs the model files passed as the argument through the process-wide InstallContext, using
 * FolderDriverCommonStrategy for a folder source with an empty root path and file name. The
 * WorkerEndState returned by the install is kept and exposed through OperationState. The status
 * monitor and operation description given to the constructor are only stored and handed out to
 * callers. Cancellation is checked only once, after Install returns.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Diagnostics;
using TORVATRA.Driver.Common;
using TORVATRA.Driver.Interface;
using TORVATRA.Driver.Workers.FolderDriver.Strategy;
using TORVATRA.Driver.Workers.Interface;
using TORVATRA.Driver.Workers.Interface.Context;
using TORVATRA.Driver.Drivers;
using Common = TORVATRA.Driver.Common;

namespace TORVATRA.Driver.Workers.FolderDriver
{
	#region FolderDriverInstallWorker
	public class FolderDriverInstallWorker : BackgroundOperation
    {
		#region Data members

        private InstallContext mContext;
        private Common.OperationStatusMonitor mOperationStatusMonitor;
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
	    private object thisLock = new object();

	    /// <summary>
	    /// Holds its default value until OnDoWork finishes the install; it is read without taking
	    /// thisLock.
	    /// </summary>
	    [DebuggerBrowsable(DebuggerBrowsableState.Never)] 
		private Common.WorkerEndState mOperationEndState;

		#endregion

		#region Properties

		/// <summary>
		/// Gets the end state of worker
		/// </summary>
		public WorkerEndState OperationState
		{
			get { return mOperationEndState; }
		}


		public List<IModelFile> List
        {
            get
            {
                // The lock only guards this read; OnDoWork writes ContextList without taking it.
                lock (thisLock)
                {
                    return mContext.ContextList;
                }
            }
        }

		public Common.OperationStatusMonitor OperationStatusMonitor
		{
			get { return mOperationStatusMonitor; }
		}
	    public OperationDescription CurrentOperation { get; private set; }

	    #endregion

		#region Constructors

		public FolderDriverInstallWorker(Common.OperationStatusMonitor statusMonitor,OperationDescription currentOperation)
        {
            mContext = InstallContext.Instance();
            mOperationStatusMonitor = statusMonitor;
		    CurrentOperation = currentOperation;
        }
		
		#endregion

		protected override void OnDoWork(DoWorkEventArgs e)
        {
            try
            {
				// An argument that is not a List<IModelFile> becomes null, so Install throws
				// InvalidOperationException("list not set"), which is logged and rethrown.
				mContext.ContextList = (e.Argument as List<IModelFile>);
                mContext.Strategy = new FolderDriverCommonStrategy(SourceTypeEnum.Folder, string.Empty, string.Empty, this);
                
                // The end state is recorded before the cancel check, so OperationState is set even
                // for a cancelled run.
                mOperationEndState = mContext.Install();
                // Cancellation requested during Install only takes effect here, after all work is
                // done; on cancel e.Result is left unset.
                if (CancellationPending)
                {
                    e.Cancel = true;
                    return;
                }
                
                e.Result = true;
            }
            catch (Exception exp)
            {
                Logger.TORVATRALog.Debug(exp.ToString());
                e.Result = false;
                throw;
            }
            finally
            {
                base.OnDoWork(e);
            }

        }
	}
	#endregion
}
