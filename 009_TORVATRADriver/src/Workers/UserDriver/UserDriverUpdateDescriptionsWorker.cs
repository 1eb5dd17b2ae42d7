/*
 * Refreshes the descriptions of installed elements on a background worker. OnDoWork loads the
 * groups for the root path, stores the argument as the installed list, attaches a common strategy
 * and calls UpdateDescriptions. List returns that installed list from the context.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Diagnostics.CodeAnalysis;

using TORVATRA.Driver.Common;
using TORVATRA.Driver.Interface;
using TORVATRA.Driver.Workers.Interface;
using TORVATRA.Driver.Workers.Interface.Context;
using TORVATRA.Driver.Workers.UserDriver.Strategy;
using TORVATRA.Logger;

namespace TORVATRA.Driver.Workers.UserDriver
{
    public class UserDriverUpdateDescriptionsWorker : BackgroundOperation
    {
        private string mRootPath;
        private object thisLock = new object();
        private UpdateDescriptionsContext mContext;
        
        public UserDriverUpdateDescriptionsWorker(string rootPath)
        {
            this.mRootPath = rootPath;
            mContext = UpdateDescriptionsContext.Instance();
        }
        
        public List<IElement> List
        {
            get
            {
                lock (thisLock)
                {
                    return this.mContext.InstalledList;
                }
            }

        }
        
        protected override void OnDoWork(DoWorkEventArgs e)
        {
            try
            {
                mContext.Groups = Commons.LoadGroups(mRootPath);
                // A direct cast, so an argument that is not a List of IElement throws here and is
                // logged and rethrown below.
                this.mContext.InstalledList = (List<IElement>)e.Argument;
                this.mContext.Strategy = new UserDriverCommonStrategy(mRootPath, this);
                // This method makes no cancellation check, so once UpdateDescriptions returns,
                // e.Result is set to true.
                this.mContext.UpdateDescriptions();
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
