using System.Collections.Generic;
using TORVATRA.Driver.Interface;
using TORVATRA.Driver.Workers.Interface.Strategy;
using DescriptionReaderData = Melrovex.DescriptionReader.Data;

namespace TORVATRA.Driver.Workers.Interface.Context
{
    /// <summary>
    /// Singleton for listing package contents; List sets IndexVersion and IndexId from the
    /// strategy's out values.
    /// </summary>
    public class ListContext : IContext<IElement>
    {
        private static ListContext mInstance;
        private List<IElement> mList;
        private IListStrategy mStrategy;
        private string mValidationSchema;
        private string mIndexVersion;
        private string mIndexId;
        private DescriptionReaderData.GroupContainer mGroups;

	    #region properties
        /// <summary>
        /// Gets and sets the description groups
        /// </summary>
        public DescriptionReaderData.GroupContainer Groups
        {
            get { return mGroups; }
            set { mGroups = value; }
        }
	    #endregion

        protected ListContext()
        {
        }

        public string ValidationSchema
        {
            get { return mValidationSchema; }
            set { mValidationSchema = value; }
        }

        /// <summary>
        /// IndexVersion of package
        /// </summary>
        public string IndexVersion
        {
            get { return mIndexVersion; }
            set { mIndexVersion = value; }
        }

        public string IndexId
        {
            get { return mIndexId; }
            set { mIndexId = value; }
        }

        #region IContext

        public List<IElement> ContextList
        {
            get{ return mList; }
            set{ mList = value;}
        }
        public IStrategy Strategy
        {
			get { return mStrategy; }
			set { mStrategy = value as IListStrategy; }
        }

        /// <summary>
        /// Lists the elements of the data model package
        /// </summary>
        public void List()
        {
            if(mStrategy == null)
            {
                throw new System.InvalidOperationException("strategy not set");
            }
            if(mList == null)
            {
                throw new System.InvalidOperationException("list not set");
            }

            // Overwrites IndexVersion and IndexId on every call, even with values the strategy
            // leaves empty.
            mStrategy.List(mList, mGroups,out mIndexVersion, out mIndexId,ValidationSchema);
        }

        /// <summary>
        /// Lists the model files in the ZIP/SCDM package
        /// </summary>
        ///<param name="list">Elements with model file names in compressed folder</param>
        ///<param name="alreadyProcessed"> current  order of processing all module files for single reference file(.mcd) </param>
        ///<return nummberof Vendor-Groups or Devices listed for the passed model file names </return>
        /// <exception cref="System.InvalidOperationException"></exception>
        public int ListVersions(List<IElement> list, int alreadyProcessed = 0)
        {
            // Only strategies that also implement IVersionListStrategy support this; for others,
            // or a null list, 0 is returned without calling anything.
            if (mStrategy == null)
            {
                throw new System.InvalidOperationException("strategy not set");
            }
            IVersionListStrategy versionStrategy = mStrategy as IVersionListStrategy;
            if(list == null || versionStrategy == null)
            {
                return 0;
            }

            // alreadyProcessed defaults to 0, which marks the first of the model files for one
            // reference file.
            return versionStrategy.ListVersion(list, alreadyProcessed);
        }

		/// <summary>
		/// Double-checked lock so concurrent first calls create only one instance; classLock is a
		/// static field set up before any call.
		/// </summary>
		public static ListContext Instance()
		{
			if(mInstance == null)
			{
                lock (classLock)
                {
                    if (mInstance == null)
                    {
                        mInstance = new ListContext();
                    }
                }
			}
			return mInstance;
		}
		private static object classLock = new object();
        #endregion
    }
}
