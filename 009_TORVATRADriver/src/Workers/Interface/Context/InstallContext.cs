/*
 * Holds the model-file list and the install strategy in one lazily created shared instance.
 * Install checks that both are set and returns the strategy's WorkerEndState unchanged.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics;
using TORVATRA.Driver.Common;
using TORVATRA.Driver.Interface;
using TORVATRA.Driver.Workers.Interface.Strategy;

namespace TORVATRA.Driver.Workers.Interface.Context
{
    public class InstallContext : IContext<IModelFile>
    {
	    private static InstallContext mInstance;
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private List<IModelFile> mList;
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private IInstallStrategy mStrategy;

        protected InstallContext()
        {
        }
        
        #region IContext

        public List<IModelFile> ContextList
        {
            get{ return mList; }
            set{ mList = value;}
        }
        public IStrategy Strategy
        {
			get { return mStrategy; }
			// A strategy that is not an IInstallStrategy is stored as null, and Install then
			// throws "strategy not set".
			set { mStrategy = value as IInstallStrategy; }
        }
        public WorkerEndState Install()
        {
            if(mStrategy == null)
            {
                throw new InvalidOperationException("strategy not set");
            }
            if(mList == null)
            {
                throw new InvalidOperationException("list not set");
            }
            // The strategy gets a read-only wrapper, so it cannot add or remove model files from
            // the caller's list.
            return mStrategy.Install(mList.AsReadOnly());
        }

		public static InstallContext Instance()
		{
			// Created on the first call without locking; later calls return the same instance.
			if(mInstance == null)
			{
				mInstance = new InstallContext();
			}
			return mInstance;
		}
		#endregion
    }
}
