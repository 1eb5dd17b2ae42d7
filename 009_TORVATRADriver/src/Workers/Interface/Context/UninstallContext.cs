/*
 * Holds, in a single shared instance, the model-file list to uninstall, a dependency-check list
 * and the uninstall strategy. Uninstall checks the strategy and the list and returns the
 * strategy's WorkerEndState. DependencyCheckList is only stored and returned here; Uninstall does
 * not pass it on. The private constructor and Instance keep the class to one instance.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics;
using TORVATRA.Driver.Common;
using TORVATRA.Driver.Interface;
using TORVATRA.Driver.Workers.Interface.Strategy;

namespace TORVATRA.Driver.Workers.Interface.Context
{
	#region UninstallContext
	/// <summary>
	/// The debugger display reads mContextList.Count, so it shows an evaluation error while the
	/// list is null.
	/// </summary>
	[DebuggerDisplay("Data Models count = {mContextList.Count}")]
    public sealed class UninstallContext : IContext<IModelFile>
    {
	    #region Data members

	    [DebuggerBrowsable(DebuggerBrowsableState.Never)] 
		private static UninstallContext mInstance;
		[DebuggerBrowsable(DebuggerBrowsableState.Never)] 
		private List<IModelFile> mContextList;
		[DebuggerBrowsable(DebuggerBrowsableState.Never)] 
		private List<IModelFile> mDepedencyCheckList;
		[DebuggerBrowsable(DebuggerBrowsableState.Never)] 
		private IUninstallStrategy mStrategy;
		[DebuggerBrowsable(DebuggerBrowsableState.Never)] 
		private static object classLock = new object();

		#endregion

		#region Constructors

		//  Ensuring Singleton.
		private UninstallContext()
        {
	    }

		#endregion

		#region Methods

		public static UninstallContext Instance()
		{
			if (mInstance == null)
			{
				// Double-checked locking: the outer test skips the lock once the instance exists,
				// and the inner test stops a second thread that waited on the lock from creating
				// another instance.
				lock (classLock)
				{
					if (mInstance == null)
					{
						mInstance = new UninstallContext();
					}
				}
			}
			return mInstance;
		}

		#endregion

		#region IContext

		public List<IModelFile> ContextList
        {
            get{ return mContextList;}
            set{ mContextList = value;}
        }
		public IStrategy Strategy
		{
			get { return mStrategy; }
			// A strategy that is not an IUninstallStrategy is stored as null, and Uninstall then
			// throws "strategy not set".
			set { mStrategy = value as IUninstallStrategy; }
		}
		public List<IModelFile> DependencyCheckList
        {
            // Only stored here; nothing in Uninstall reads it.
            get{ return mDepedencyCheckList; }
            set{ mDepedencyCheckList = value;}
        }

        public WorkerEndState Uninstall()
        {
            if(mStrategy == null)
            {
                throw new InvalidOperationException("strategy not set");
            }
            if(mContextList == null)
            {
                throw new InvalidOperationException("list not set");
            }
            // The strategy gets a read-only wrapper of the list, not a copy, so it cannot add or
            // remove entries.
            return mStrategy.Uninstall(mContextList.AsReadOnly());
        }

		#endregion
	}
	#endregion
}
