/*
 * Updates user drivers on a background worker. The constructor loads the groups for the root path
 * and stores the installed file list in a context from UpdateContext.Instance(), so both are fixed
 * when the worker is built rather than when it runs. OnDoWork takes the element list from its
 * argument and calls Update with the Courier, IEC103 and Modbus strategies in that order. List
 * returns that element list from the context.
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
    public class UserDriverUpdateWorker : BackgroundOperation
    {
        private UpdateContext mContext;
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

        public UserDriverUpdateWorker(string rootPath, List<IModelFile> installedFiles)
        {
            this.mRootPath = rootPath;
            mContext = UpdateContext.Instance();
            mContext.Groups = Commons.LoadGroups(rootPath);
            mContext.InstalledList = installedFiles;
        }

        protected override void OnDoWork(DoWorkEventArgs e)
        {
            try
            {
                // A non-matching argument becomes null through the as cast and is handed to the
                // context as null.
                this.mContext.ContextList = e.Argument as List<IElement>;
                this.mContext.Strategy = new UserDriverCourierStrategy(mRootPath, this);
                this.mContext.Update();
                this.mContext.Strategy = new UserDriverIEC103Strategy(mRootPath, this);
                this.mContext.Update();
                this.mContext.Strategy = new UserDriverModbusStrategy(mRootPath, this);
                // No cancellation check is made between the three calls, and e.Result is set to
                // true once they all return.
                this.mContext.Update();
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
