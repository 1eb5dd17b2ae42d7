/*
 * Holds, in one lazily created shared instance, the installed element list, the description groups
 * and an update-descriptions strategy. UpdateDescriptions checks the strategy and the installed
 * list and passes the list and groups to the strategy. The IContext ContextList property is not
 * supported. Code that treats this object as a general IContext<IElement> must use InstalledList
 * instead of ContextList.
 */
using System;
using System.Collections.Generic;
using TORVATRA.Driver.Common;
using TORVATRA.Driver.Interface;
using TORVATRA.Driver.Workers.Interface.Strategy;
using DescriptionReaderData = Melrovex.DescriptionReader.Data;

namespace TORVATRA.Driver.Workers.Interface.Context
{
    public sealed class UpdateDescriptionsContext : IContext<IElement>
    {
        #region Data members
        private List<IElement> mInstalledList;
        private IUpdateDescriptionsStrategy mStrategy;
        private DescriptionReaderData.GroupContainer mGroups;
        private static UpdateDescriptionsContext mInstance;
        #endregion

        #region Properties
        /// <summary>
        /// Gets and sets the installed list
        /// </summary>
        public List<IElement> InstalledList
        {
            get{ return mInstalledList; }
            set{ mInstalledList = value;}
        }

        #endregion

        #region IContext
        public IStrategy Strategy
        {
			get { return mStrategy; }
			// A strategy that is not an IUpdateDescriptionsStrategy is stored as null, and
			// UpdateDescriptions then throws "strategy not set".
			set { mStrategy = value as IUpdateDescriptionsStrategy; }
        }

        #region UpdateDescriptions Task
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
        /// Created on the first call without locking; later calls return the same instance with its
        /// last installed list and groups.
        /// </summary>
        public static UpdateDescriptionsContext Instance()
		{
			if(mInstance == null)
			{
				mInstance = new UpdateDescriptionsContext();
			}
			
			return mInstance;
		}
        private UpdateDescriptionsContext(){}
        #endregion

        #region Public methods

        public void UpdateDescriptions()
        {
            if(mStrategy == null)
            {
                throw new InvalidOperationException("strategy not set");
            }
            if (mInstalledList == null)
            {
                throw new InvalidOperationException("installedList not set");
            }
            // The installed list is passed as the original List object, not a read-only view, and
            // groups may be null.
            mStrategy.UpdateDescriptions(mInstalledList, mGroups);
        }
        #endregion


        /// <summary>
        /// Both get and set throw NotSupportedException, so any shared code that touches
        /// ContextList through IContext fails for this context.
        /// </summary>
        public List<IElement> ContextList
        {
            get
            {
                throw new NotSupportedException();
            }
            set
            {
                throw new NotSupportedException();
            }
        }
    }
}
