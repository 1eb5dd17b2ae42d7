/*
 * Holds the element list and the get-details strategy in one lazily created shared instance.
 * GetDetails checks that both are set, then gives the strategy a read-only view of the list.
 */
using System;
using System.Collections.Generic;
using TORVATRA.Driver.Interface;
using TORVATRA.Driver.Workers.Interface.Strategy;

namespace TORVATRA.Driver.Workers.Interface.Context
{
    public class GetDetailsContext : IContext<IElement>
    {
        private static GetDetailsContext mInstance;
        private List<IElement> mContextList;
        private IGetDetailsStrategy mStrategy;
        
        protected GetDetailsContext()
        {
        }

        #region IContext

        public List<IElement> ContextList
        {
            get{ return mContextList; }
            set{ mContextList = value;}
        }
        public IStrategy Strategy
        {
			get { return mStrategy; }
			// A strategy of another type is stored as null, and GetDetails then fails with
			// "strategy not set".
			set { mStrategy = value as IGetDetailsStrategy; }
        }

        public void GetDetails()
        {
            try
            {
                // The strategy is checked before the list, so when both are missing the reported
                // message is "strategy not set".
                if (mStrategy == null)
                {
                    throw new InvalidOperationException("strategy not set");
                }
                if (mContextList == null)
                {
                    throw new InvalidOperationException("list not set");
                }
                // AsReadOnly wraps the list without copying it, so the strategy cannot add or
                // remove elements but does see later changes to the list.
                mStrategy.GetDetails(mContextList.AsReadOnly());
            }
            catch
            {
                throw;
            }
            
        }

		public static GetDetailsContext Instance()
		{
			// The instance is created on the first call without any locking.
			if(mInstance == null)
			{
				mInstance = new GetDetailsContext();
			}
			return mInstance;
		}

        #endregion
    }
}
