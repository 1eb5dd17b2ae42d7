/*
 * Creates a DMs template on a background worker. The constructor takes a context from
 * CreateDMsTemplateContext.Instance() and loads the groups for the root path. OnDoWork unpacks the
 * file list, source data and template physical name from its argument, attaches a common strategy
 * and calls CreateDMsTemplate. Cancellation is passed on to the context by OnRunWorkerCanceled,
 * and TemplatePhysicalName reads the name back from the context under the lock.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Diagnostics.CodeAnalysis;
using Melrovex.Globalization;

using TORVATRA.Driver.Common;
using TORVATRA.Driver.Interface;
using TORVATRA.Driver.ServiceClasses;
using TORVATRA.Driver.Workers.Interface;
using TORVATRA.Driver.Workers.Interface.Context;
using TORVATRA.Driver.Workers.UserDriver.Strategy;
using TORVATRA.Logger;

namespace TORVATRA.Driver.Workers.UserDriver
{
    public class UserDriverCreateDMsTemplateWorker : BackgroundOperation
    {
        private CreateDMsTemplateContext mContext;
        private string mRootPath;
        private object thisLock = new object();

        public string TemplatePhysicalName
        {
            get
            {
                lock (thisLock)
                {
                    return mContext.TemplatePhysicalName;
                }
            }
        }


        public UserDriverCreateDMsTemplateWorker(string rootPath)
        {
            this.mRootPath = rootPath;
            mContext = CreateDMsTemplateContext.Instance();
            mContext.Groups = Commons.LoadGroups(rootPath);
        }

        protected override void OnDoWork(DoWorkEventArgs e)
        {
            try
            {
                // The argument must be an object array of three items in this order: a List of
                // IModelFile, a SourceData and the template name string. A non-array argument
                // leaves this null, and the indexing below then throws. An item of the wrong type
                // becomes null through its as cast.
                object[] argument = e.Argument as object[];
                mContext.ContextList = argument[0] as List<IModelFile>;
                mContext.SourceData = argument[1] as SourceData;
                mContext.TemplatePhysicalName = argument[2] as string;
                this.mContext.Strategy = new UserDriverCommonStrategy(mRootPath, this);
                this.mContext.CreateDMsTemplate();
                // Checked only once CreateDMsTemplate has returned, and a cancelled run exits
                // without setting e.Result.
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
                    this.mContext.CancelCreateDMsTemplate();
                }
            }
            finally
            {
                base.OnRunWorkerCanceled();
            }
        }
    }
}
