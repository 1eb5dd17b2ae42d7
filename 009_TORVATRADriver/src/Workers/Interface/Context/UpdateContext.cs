/*
 * Holds, in one lazily created shared instance, the new element list, the installed model-file
 * list, the description groups and an update strategy. Update requires the strategy and both
 * lists, then passes them and the groups on. Groups may be null and is passed through unchecked.
 * The lists are handed over as the original List objects, not read-only wrappers, so the strategy
 * can change them.
 */
using System;
using System.Collections.Generic;
using TORVATRA.Driver.Common;
using TORVATRA.Driver.Interface;
using TORVATRA.Driver.Workers.Interface.Strategy;
using DescriptionReaderData = Melrovex.DescriptionReader.Data;

namespace TORVATRA.Driver.Workers.Interface.Context
{
    public sealed class UpdateContext : IContext<IElement>
    {
        #region Data members
        
        private List<IModelFile> mInstalledList;
        private List<IElement> mList;
        private IUpdateStrategy mStrategy;
        private DescriptionReaderData.GroupContainer mGroups;
        private static UpdateContext mInstance;
        
        #endregion

        #region Properties
        /// <summary>
        /// Gets and sets the installed list
        /// </summary>
        public List<IModelFile> InstalledList
        {
            get{ return mInstalledList; }
            set{ mInstalledList = value;}
        }

        #endregion

        #region IContext
        
        public List<IElement> ContextList
        {
            get{ return mList; }
            set{ mList = value;}
        }
        public IStrategy Strategy
        {
			get { return mStrategy; }
			// A strategy that is not an IUpdateStrategy is stored as null, and Update then throws
			// "strategy not set".
			set { mStrategy = value as IUpdateStrategy; }
        }

        #region update Task
        /// <summary>
        /// Gets and sets the description groups
        /// </summary>
        public DescriptionReaderData.GroupContainer Groups
        {
            get { return mGroups;}
            set { mGroups = value; }
        }

        #endregion
        #endregion

        #region Constructor
        /// <summary>
        /// Created on the first call without locking; with the private constructor this is the only
        /// way to get an instance.
        /// </summary>
        public static UpdateContext Instance()
		{
			if(mInstance == null)
			{
				mInstance = new UpdateContext();
			}
			return mInstance;
		}
        private UpdateContext(){}
        #endregion

        #region Public methods

        public void Update()
        {
            if(mStrategy == null)
            {
                throw new InvalidOperationException("strategy not set");
            }
            if(mList == null)
            {
                throw new InvalidOperationException("list not set");
            }
            // The checks run in order strategy, element list, installed list; the first one
            // missing decides the message.
            if (mInstalledList == null)
            {
                throw new InvalidOperationException("installedList not set");
            }
            // The groups argument may be null here, because only the strategy and the two lists
            // are checked.
            mStrategy.Update(mList, mInstalledList, mGroups);
        }
        #endregion
    }
}
