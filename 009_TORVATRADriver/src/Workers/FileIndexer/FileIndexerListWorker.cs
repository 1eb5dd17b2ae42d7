/*
 * Runs a low-priority background pass that fills one element list by applying four indexing
 * strategies in turn to the same root path: Courier, IEC-103, Modbus, then ICD. The list arrives
 * as the work argument and is stored on the list context. Each strategy is assigned to the context
 * just before its List call. Cancellation is checked before the first strategy and after each one,
 * so a cancelled run stops between strategies and keeps whatever the earlier ones added.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Diagnostics;
using System.Threading;
using TORVATRA.Driver.Interface;
using TORVATRA.Driver.Workers.FileIndexer.Strategy;
using TORVATRA.Driver.Workers.Interface;
using TORVATRA.Driver.Workers.Interface.Context;
using TORVATRA.Logger;

namespace TORVATRA.Driver.Workers.FileIndexer
{
    public class FileIndexerListWorker : BackgroundOperation
    {
        /// <summary>
        /// Returns whatever list OnDoWork last stored on the context, read under this worker's
        /// lock.
        /// </summary>
        public List<IElement> List { get { lock(thisLock) { return mContext.ContextList; } } }

        private ListContext mContext;
        private object thisLock = new object();
        private string mRootPath;

        public FileIndexerListWorker(string rootPath)
        {
            mRootPath = rootPath;
            // The context is fetched once here; OnDoWork returns at once if it came back null.
            mContext = ListContext.Instance();
        }

        protected override void OnDoWork(DoWorkEventArgs e)
        {
            if (mContext == null)
                return;

            try
            {
                Trace.WriteLine(string.Format("Indexer start list worker. Pth {0}", mRootPath));
                // Lowering the priority lets the full file scan yield to other threads of the
                // process.
                Thread.CurrentThread.Priority = ThreadPriority.Lowest;
                // The "as" cast leaves the context list null instead of throwing when the argument
                // is not a List<IElement>.
                mContext.ContextList = e.Argument as List<IElement>;

                if (CancellationPending)
                {
                    e.Cancel = true;
                    // Only this first check sets Result to false; the later cancellation checks
                    // set only Cancel, so Result keeps whatever value it already had.
                    e.Result = false;

                    return;
                }

                Trace.WriteLine("Indexer start list courier.");

                // load courier strategy
                mContext.Strategy = new FileIndexerCourierStrategy(mRootPath, this);
                mContext.List();

                if (CancellationPending)
                {
                    e.Cancel = true;

                    return;
                }

                Trace.WriteLine("Indexer start list iec-103.");

                // load iec103 strategy
                mContext.Strategy = new FileIndexerIEC103Strategy(mRootPath, this);
                mContext.List();

                if (CancellationPending)
                {
                    e.Cancel = true;

                    return;
                }

                Trace.WriteLine("Indexer start list modbus.");

                // load modbus strategy
                mContext.Strategy = new FileIndexerModbusStrategy(mRootPath, this);
                mContext.List();

                if (CancellationPending)
                {
                    e.Cancel = true;

                    return;
                }

                Trace.WriteLine("Indexer start list IED.");

                // load iec61850 strategy
                mContext.Strategy = new FileIndexerICDStrategy(mRootPath, this);
                mContext.List();

                if (CancellationPending)
                {
                    e.Cancel = true;

                    return;
                }

                // Result becomes true only when all four strategies ran without any cancellation
                // being seen.
                e.Result = true;
                Trace.WriteLine("Indexer finish list successfully.");
            }
            catch (Exception ex)
            {
                e.Result = false;
                TORVATRALog.Debug(ex.ToString());
                // Result is set to false and the exception is logged before it is rethrown, so the
                // caller still receives the original exception.
                throw;
			}
			finally
            {
                // Runs on every exit path, including the early cancel returns and the rethrow.
                base.OnDoWork(e);
            }
        }
    }
}
