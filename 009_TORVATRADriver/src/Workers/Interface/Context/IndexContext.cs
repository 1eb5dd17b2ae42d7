/*
 * Holds, in one lazily created shared instance, the element list, an index strategy and the index
 * file name, id and version. Callers set these through the properties, then call Index, which
 * hands all of them to the strategy. Only the strategy and the list are checked. The file name, id
 * and version are passed on as they are, null included.
 */
using System;
using System.Collections.Generic;
using TORVATRA.Driver.Interface;
using TORVATRA.Driver.Workers.Interface.Strategy;

namespace TORVATRA.Driver.Workers.Interface.Context
{
    public class IndexContext : IContext<IElement>
    {
        #region private members

        private static IndexContext mInstance;
        private List<IElement> mList;
        private IIndexStrategy mStrategy;
        private string mFileName;
        private string mIndexId;
        private string mIndexVersion;

        #endregion

        #region properties
        
        public string FileName
        {
            get{ return mFileName; }
            set{ mFileName = value;}
        }
        
        public string IndexId
        {
            get{ return mIndexId; }
            set{ mIndexId = value;}
        }

        #endregion
        
        #region IContext implementation
        
        protected IndexContext()
        {
        }

        public List<IElement> ContextList
        {
            get{ return mList; }
            set{ mList = value;}
        }
        public IStrategy Strategy
        {
			get { return mStrategy; }
			// A strategy that is not an IIndexStrategy is stored as null, so Index then throws
			// "strategy not set".
			set { mStrategy = value as IIndexStrategy; }
        }

        /// <summary>
        /// Version of index file
        /// </summary>
        public string IndexVersion
        {
            get { return mIndexVersion; }
            set { mIndexVersion = value; }
        }

        /// <summary>
        /// Created on the first call without locking; every later call returns the same instance,
        /// which keeps whatever values were last set on it.
        /// </summary>
        public static IndexContext Instance()
        {
            if(mInstance == null)
            {
                mInstance = new IndexContext();
            }
            return mInstance;
        }

        public void Index()
        {
            if(mStrategy == null)
            {
                throw new InvalidOperationException("strategy not set");
            }
            if(mList == null)
            {
                throw new InvalidOperationException("list not set");
            }
            // The arguments go in this order: file name, index id, index version, then a read-only
            // wrapper of the list that does not copy it.
            mStrategy.Index(mFileName, mIndexId, mIndexVersion, mList.AsReadOnly());
        }

        #endregion
    }
}
