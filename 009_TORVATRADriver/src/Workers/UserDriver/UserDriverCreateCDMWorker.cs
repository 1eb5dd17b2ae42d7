/*
 * Builds a compressed CDM file on a background worker from a list of model files. The constructor
 * fills a context from CreateCDMContext.Instance() with the output file name, the groups loaded
 * from the root path and the compatibility flag. OnDoWork then adds the file list and a common
 * strategy and calls CreateCDMFile. A cancel request reaches the context through
 * OnRunWorkerCanceled, and OnRunWorkerCompleted deletes the output file when the run ended
 * cancelled.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Diagnostics.CodeAnalysis;
using Melrovex.Globalization;

using TORVATRA.Driver.Common;
using TORVATRA.Driver.Interface;
using TORVATRA.Driver.Workers.Interface;
using TORVATRA.Driver.Workers.Interface.Context;
using TORVATRA.Driver.Workers.UserDriver.Strategy;
using TORVATRA.Logger;

namespace TORVATRA.Driver.Workers.UserDriver
{
    public class UserDriverCreateCDMWorker : BackgroundOperation
    {
        private CreateCDMContext mContext;
        private string mRootPath;
        private object thisLock = new object();
        
        /// <summary>
        /// The lock covers only the read of the context's list. It is not held while the caller
        /// uses the list it gets back.
        /// </summary>
        public List<IModelFile> List
        {
            get
            {
                lock (thisLock)
                {
                    return this.mContext.ContextList;
                }
            }

        }

        public UserDriverCreateCDMWorker(string rootPath, string cdmFileName, bool compatibleWithV32)
        {
            this.mRootPath = rootPath;
            mContext = CreateCDMContext.Instance();
            mContext.CompressedFileName = cdmFileName;
            mContext.Groups = Commons.LoadGroups(rootPath);
            mContext.CompatibleWithV32 = compatibleWithV32;
        }
        
        protected override void OnDoWork(DoWorkEventArgs e)
        {
            try
            {
                this.mContext.ContextList = e.Argument as List<IModelFile>;
                this.mContext.Strategy = new UserDriverCommonStrategy(mRootPath, this);
                this.mContext.CreateCDMFile();
                // CancellationPending is checked only after CreateCDMFile returns, so a cancelled
                // run leaves e.Result unset; the finally block still calls the base handler.
                if (this.CancellationPending)
                {
                    e.Cancel = true;
                    return;
                }
                e.Result = true;
            }
            catch (System.Exception exception)
            {
                TORVATRALog.Debug(exception.ToString());
                e.Result = false;
                // The exception is logged and rethrown after e.Result is set to false, so it still
                // reaches the code that runs the worker.
                throw;
            }
            finally
            {
                base.OnDoWork(e);
            }
        }

        protected override void OnRunWorkerCanceled()
        {
            try
            {
                if (this.mContext != null)
                {
                    this.mContext.CancelCreateCDM();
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
                // With no context or an empty file name there is nothing to clean up, and the
                // finally block still runs the base handler.
                if (this.mContext == null || string.IsNullOrEmpty(this.mContext.CompressedFileName))
                {
                    return;
                }

                if (e.Cancelled)
                {
                    IOServices.DeleteFile(this.mContext.CompressedFileName, false);
                }

                // Clearing the name makes any later call return at the check above instead of
                // deleting the file again.
                this.mContext.CompressedFileName = string.Empty;
            }
            finally
            {
                base.OnRunWorkerCompleted(e);
            }
        }
    }
}
