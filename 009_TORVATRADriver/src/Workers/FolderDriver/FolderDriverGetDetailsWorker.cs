/*
 * Collects protocol details for a list of elements by running three strategies in a fixed order,
 * IEC103, then Modbus, then Courier. Each strategy works on the same list, which is held in the
 * process-wide GetDetailsContext. The worker passes itself to each strategy, and the list is
 * stored in the context before any progress is reported. An exception from one strategy stops the
 * later ones; it is logged and rethrown. On completion the source type, paths and strategy are
 * cleared, but the list stays in the context and can still be read through List.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using TORVATRA.Driver.Common;
using TORVATRA.Driver.Interface;
using TORVATRA.Driver.Workers.FolderDriver.Strategy;
using TORVATRA.Driver.Workers.Interface;
using TORVATRA.Driver.Workers.Interface.Context;
using TORVATRA.Logger;

namespace TORVATRA.Driver.Workers.FolderDriver
{
	#region FolderDriverGetDetailsWorker
	public class FolderDriverGetDetailsWorker : BackgroundOperation
    {
	    #region Data members
        
        private GetDetailsContext mContext;
        private string mRootPath;
        private string mMCDFileName;
        private SourceTypeEnum mSourcetype;
	    private object thisLock = new object();

        #endregion
        #region Constructors
		public FolderDriverGetDetailsWorker(SourceTypeEnum sourceType, string rootPath, string mcdFileName)
        {
            mSourcetype = sourceType;
            mRootPath = rootPath;
            mMCDFileName = mcdFileName;
            // The context is a shared singleton, so another user of GetDetailsContext replaces the
            // same list and strategy this worker relies on.
            mContext = GetDetailsContext.Instance(); 
        }

        #endregion
        #region Properties

        /// <summary>
        /// Gets the List container
        /// </summary>
        public List<IElement> List
        {
            get {
                lock(thisLock)
                {
                // The lock only guards this read; OnDoWork assigns the list without taking it.
                return mContext.ContextList; }
            }
        }
        #endregion
        protected override void OnDoWork(DoWorkEventArgs e)
        {
            try
            {
                // The argument must be a List<IElement>; anything else becomes null, and the Count
                // read below then throws, which is logged and rethrown.
                mContext.ContextList = (e.Argument as List<IElement>);
                // Two reports in order: first an empty string, then the element count (for example
                // 12 for a 12-element list).
                ReportProgress(0, string.Empty);
                ReportProgress(0, mContext.ContextList.Count);
                // Each assignment replaces the previous strategy in the shared context before
                // GetDetails runs, so the three passes never overlap.
                mContext.Strategy = new FolderDriverIEC103Strategy(mSourcetype, mRootPath, mMCDFileName, this);
                mContext.GetDetails();                

                mContext.Strategy = new FolderDriverModbusStrategy(mSourcetype, mRootPath, mMCDFileName, this);
                mContext.GetDetails();

                mContext.Strategy = new FolderDriverCourierStrategy(mSourcetype, mRootPath, mMCDFileName, this);
                mContext.GetDetails();

                e.Result = true;
            }
            catch (Exception exp)
            {
                TORVATRALog.Debug(exp.ToString());
                e.Result = false;
                throw;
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
                // Clears the source settings so the finished worker keeps no path or strategy; the
                // context list is left as it is.
                mSourcetype = SourceTypeEnum.None;
                mContext.Strategy = null;
                mRootPath = string.Empty;
                mMCDFileName = string.Empty;
            }
            finally
            {
                base.OnRunWorkerCompleted(e);
            }
        }
	}

	#endregion
}
