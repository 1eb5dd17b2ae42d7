/*
 * Fetches details for a list of elements on a background worker. OnDoWork stores the argument list
 * in a context from GetDetailsContext.Instance() and reports the item count. It then calls
 * GetDetails once with each of the Courier, IEC103 and Modbus strategies in that order. List reads
 * the same list back from the context.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Diagnostics.CodeAnalysis;
using Melrovex.Globalization;

using TORVATRA.Driver.Interface;
using TORVATRA.Driver.Workers.Interface;
using TORVATRA.Driver.Workers.Interface.Context;
using TORVATRA.Driver.Workers.UserDriver.Strategy;
using TORVATRA.Logger;

namespace TORVATRA.Driver.Workers.UserDriver
{
    public class UserDriverUpdateDetailsWorker : BackgroundOperation
    {
        private GetDetailsContext mContext;
        private string mRootPath;
        private object thisLock = new object();

        public List<IElement> List
        {
            get
            {
                lock (thisLock)
                {
                    return this.mContext.ContextList;
                }
            }
        }

        public UserDriverUpdateDetailsWorker(string rootPath)
        {
            this.mRootPath = rootPath;
            mContext = GetDetailsContext.Instance();
        }

        protected override void OnDoWork(DoWorkEventArgs e)
        {
            try
            {
                // The as cast gives null for any other argument type, and the Count read below
                // then throws; the exception is logged and rethrown.
                this.mContext.ContextList = e.Argument as List<IElement>;
                this.ReportProgress(0, string.Empty);
                this.ReportProgress(0, this.mContext.ContextList.Count);
                // This method does not check CancellationPending between strategies, so all three
                // run once the work starts.
                this.mContext.Strategy = new UserDriverCourierStrategy(mRootPath, this);
                this.mContext.GetDetails();
                this.mContext.Strategy = new UserDriverIEC103Strategy(mRootPath, this);
                this.mContext.GetDetails();
                this.mContext.Strategy = new UserDriverModbusStrategy(mRootPath, this);
                this.mContext.GetDetails();
                e.Result = true;
            }
            catch (System.Exception exception)
            {
                TORVATRALog.Debug(exception.ToString());
                e.Result = false;
                throw;
            }
            finally
            {
                base.OnDoWork(e);
            }
        }
    }
}
