/*
 * Uninstalls user drivers on a background worker. OnDoWork marks each file that shares a
 * FileSource with a file on the dependency check list as Shared and flags every file with
 * SetIsInstall(true). It then runs the uninstall context through the Courier, IEC103 and Modbus
 * strategies in turn. Unless an early strategy is cancelled, it resets the index path and file
 * name to their defaults and writes a new GUID and a fixed version string into the main index.
 * OperationState holds the end state from the last strategy that ran.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using Melrovex.Globalization;

using TORVATRA.Driver.Common;
using TORVATRA.Driver.Common.IndexOperation;
using TORVATRA.Driver.Common.IndexOperation.Updaters;
using TORVATRA.Driver.Interface;
using TORVATRA.Driver.Workers.Interface;
using TORVATRA.Driver.Workers.Interface.Context;
using TORVATRA.Driver.Workers.UserDriver.Strategy;
using TORVATRA.Logger;

using DebuggerDisplayAttribute=System.Diagnostics.DebuggerDisplayAttribute;
using DebuggerBrowsableAttribute=System.Diagnostics.DebuggerBrowsableAttribute;
using DebuggerBrowsableState=System.Diagnostics.DebuggerBrowsableState;


namespace TORVATRA.Driver.Workers.UserDriver
{
    [DebuggerDisplay("Root path = {mRootPath}")]
    public class UserDriverUninstallWorker : BackgroundOperation
    {
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private string mRootPath;
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private WorkerEndState mOperationState;
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private TORVATRA.Driver.Workers.Interface.Context.UninstallContext mContext = TORVATRA.Driver.Workers.Interface.Context.UninstallContext.Instance();
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private object thisLock = new object();
        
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
        
        public WorkerEndState OperationState
        {
            get
            {
                return this.mOperationState;
            }

        }
        public UserDriverUninstallWorker(string rootPath)
        {
            this.mRootPath = rootPath;
        }
        protected override void OnDoWork(DoWorkEventArgs e)
        {
            try
            {
                // The argument must be an object array holding the files to uninstall first and
                // the dependency check list second. A direct cast is used, so any other argument
                // type throws InvalidCastException.
                object[] argument = (object[])e.Argument;
                mContext.ContextList = argument[0] as List<IModelFile>;
                mContext.DependencyCheckList = argument[1] as List<IModelFile>;
                // Reports an empty message, then the localized dependency check message, before
                // the comparison starts.
                this.ReportProgress(0, string.Empty);
                this.ReportProgress(0, LanguageResources.GetString("DependencyCheck"));

                List<IModelFile> sharedList = new List<IModelFile>();
                // Compares every file to uninstall with every dependency check file by FileSource,
                // and the Contains test keeps a file from being added twice when several match.
                // With A and B to uninstall and one dependency file sharing A's source, only A is
                // collected.
                foreach (IModelFile mf in mContext.ContextList)
                {
                    foreach (IModelFile depFile in mContext.DependencyCheckList)
                    {
                        if (mf.FileSource == depFile.FileSource && !sharedList.Contains(mf))
                        {
                            sharedList.Add(mf);
                        }
                    }
                }

                foreach (IModelFile f in sharedList)
                {
                    if (mContext.ContextList.Contains(f))
                    {
                        f.Shared = true;
                    }
                }

                // The file count is reported as the progress state before the strategies run.
                this.ReportProgress(0, this.mContext.ContextList.Count);
                this.mContext.ContextList.ForEach(Actions.SetIsInstall(true));
                this.mContext.Strategy = new UserDriverCourierStrategy(mRootPath, this);
                this.mOperationState = this.mContext.Uninstall();
                // A cancel from Courier or IEC103 returns with e.Result true, skipping the later
                // strategies and the index update.
                if (this.mOperationState == WorkerEndState.Cancelled)
                {
                    e.Result = true;
                    e.Cancel = true;
                    return;
                }
                this.mContext.Strategy = new UserDriverIEC103Strategy(mRootPath, this);
                this.mOperationState = this.mContext.Uninstall();
                if (this.mOperationState == WorkerEndState.Cancelled)
                {
                    e.Result = true;
                    e.Cancel = true;
                    return;
                }
                this.mContext.Strategy = new UserDriverModbusStrategy(mRootPath, this);
                this.mOperationState = this.mContext.Uninstall();
                // A cancel from Modbus sets e.Cancel but does not return, so the index update
                // below still runs and e.Result becomes true.
                if (this.mOperationState == WorkerEndState.Cancelled)
                {
                    e.Cancel = true;
                }
                // Commons.IndexPath and IndexFileName are static values shared across the program.
                // They are reset to the defaults before the index location is built under the
                // common application data folder.
                Commons.IndexPath = Commons.DefaultIndexPath;
                Commons.IndexFileName = Commons.DefaultIndexFileName;
                string indexFolder = System.IO.Path.Combine(Melrovex.Common.Environment.GetFolderPath(Melrovex.Common.MelrovexFolder.CommonApplicationData), Commons.IndexPath);
                // The using block disposes the index even when the update throws.
                using (MainIndexData mainIndex = new MainIndexData(System.IO.Path.Combine(indexFolder, Commons.IndexFileName), System.IO.FileAccess.ReadWrite))
                {
                    MainIndexInfoUpdater indexInfoUpdater = new MainIndexInfoUpdater(Guid.NewGuid().ToString(), "5.1.0.0");
                    mainIndex.Update(indexInfoUpdater);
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
    }
}
