/*
 * Lists user drivers on a background worker by running one list context through three protocol
 * strategies in turn: Courier, IEC103 and Modbus. OnDoWork first loads the groups for the root
 * path, then lets each strategy fill the shared element list, then runs the version listing in the
 * same order, passing each strategy a running start point. Cancellation is checked between every
 * stage and ends the run with e.Cancel set. The loaded groups and the context's index version and
 * ID are exposed as properties once the work has run.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Diagnostics.CodeAnalysis;
using Melrovex.DescriptionReader.Data;

using TORVATRA.Driver.Common;
using TORVATRA.Driver.Interface;
using TORVATRA.Driver.Workers.Interface;
using TORVATRA.Driver.Workers.Interface.Context;
using TORVATRA.Driver.Workers.UserDriver.Strategy;
using TORVATRA.Logger;

namespace TORVATRA.Driver.Workers.UserDriver
{
    public class UserDriverListWorker : BackgroundOperation
    {
        private ListContext mContext;
        private string mRootPath;
        private object thisLock = new object();
        /// <summary>
        /// Null until OnDoWork loads it; the Groups property returns this field without the lock.
        /// </summary>
        private GroupContainer mGroups;

        public GroupContainer Groups
        {
            get { return this.mGroups; }
        }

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

        public string IndexVersion 
        {
            get
            {
                return this.mContext.IndexVersion;
            }
        }

        public string IndexId
        {
            get
            {
                return this.mContext.IndexId;
            }
        }
        
        public UserDriverListWorker(string rootPath, string validationSchema)
        {
            // Both null and empty root paths are rejected here, while the validation schema is
            // stored as given.
            if (string.IsNullOrEmpty(rootPath))
            {
                throw new ArgumentNullException("rootPath");
            }
            mContext = ListContext.Instance();
            mContext.ValidationSchema = validationSchema;
            this.mRootPath = rootPath;
        }

        protected override void OnDoWork(DoWorkEventArgs e)
        {
            try
            {
                // Lowers the priority of the thread running the work, so the listing yields to
                // other threads.
                System.Threading.Thread.CurrentThread.Priority = System.Threading.ThreadPriority.Lowest;
                this.mGroups = Commons.LoadGroups(mRootPath);
                if (this.CancellationPending)
                {
                    e.Cancel = true;
                    return;
                }
                // The caller's list is placed in the context, so each strategy below works on the
                // same list.
                this.mContext.ContextList = e.Argument as List<IElement>;
                this.mContext.Groups = this.mGroups;
                this.mContext.Strategy = new UserDriverCourierStrategy(mRootPath, this);
                this.mContext.List();
                if (this.CancellationPending)
                {
                    e.Cancel = true;
                    return;
                }
                this.mContext.Strategy = new UserDriverIEC103Strategy(mRootPath, this);
                this.mContext.List();
                if (this.CancellationPending)
                {
                    e.Cancel = true;
                    return;
                }
                this.mContext.Strategy = new UserDriverModbusStrategy(mRootPath, this);
                this.mContext.List();
                if (this.CancellationPending)
                {
                    e.Cancel = true;
                    return;
                }
                this.mContext.Strategy = new UserDriverCourierStrategy(mRootPath, this);
                // The value each ListVersions call returns is added to the start point given to
                // the next strategy. If Courier returns 4 and IEC103 returns 3, IEC103 starts at 4
                // and Modbus at 7.
                int versionStartPoint = this.mContext.ListVersions(this.mContext.ContextList, 0);
                if (this.CancellationPending)
                {
                    e.Cancel = true;
                    return;
                }
                this.mContext.Strategy = new UserDriverIEC103Strategy(mRootPath, this);
                versionStartPoint += this.mContext.ListVersions(this.mContext.ContextList, versionStartPoint);
                if (this.CancellationPending)
                {
                    e.Cancel = true;
                    return;
                }
                this.mContext.Strategy = new UserDriverModbusStrategy(mRootPath, this);
                versionStartPoint += this.mContext.ListVersions(this.mContext.ContextList, versionStartPoint);
                // The schema is cleared only when every stage finishes; a cancelled run returns
                // earlier and leaves it set.
                this.mContext.ValidationSchema = null;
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
