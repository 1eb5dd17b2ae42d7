/*
 * Reads a compressed model package through a strategy held in one lazily created shared instance.
 * Callers set the list, the strategy and CompressedFilename, then call ReadCDM. ReadCDM picks the
 * strategy's ReadCDM or ReadDMA method from the file name and from whether an index folder sits
 * beside the file. The groups, index version and user comment produced are written straight into
 * this context's fields and read back through its properties. Cancel forwards to the current
 * strategy.
 */
using System;
using System.Collections.Generic;
using System.IO;
using TORVATRA.Driver.Interface;
using TORVATRA.Driver.Workers.Interface.Strategy;
using CommonConstants = TORVATRA.Driver.Common.Commons;
using DescriptionReaderData = Melrovex.DescriptionReader.Data;

namespace TORVATRA.Driver.Workers.Interface.Context
{
    public class ReadCDMContext: IContext<IElement>
    {
        private static ReadCDMContext mInstance;
        private List<IElement> mList;
        private IReadCDMStrategy mStrategy;
        private string mCompressedFilename;
        private DescriptionReaderData.GroupContainer mGroups;
        private string mIndexVersion;
        private string mUserComment;

        /// <summary>
        /// Ensuring only one instance of this class.
        /// </summary>
        protected ReadCDMContext()
        {
        }
        
        #region properties

        /// <summary>
        /// Gets and sets the description groups
        /// </summary>
        public DescriptionReaderData.GroupContainer Groups
        {
            get { return mGroups; }
            set { mGroups = value; }
        }

        /// <summary>
        /// Gets and sets the compressed file name
        /// </summary>
        public string CompressedFilename
        {
            get{ return mCompressedFilename; }
            set{ mCompressedFilename = value;}
        }
        /// <summary>
        /// Index version of scdm 
        /// </summary>
        public string IndexVersion
        {
            get { return mIndexVersion; }
            set { mIndexVersion = value; }
        }

        /// <summary>
        /// UserComment of scdm
        /// </summary>
        public string UserComment
        {
            get { return mUserComment; }
            set { mUserComment = value; }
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
			// A strategy that is not an IReadCDMStrategy is stored as null, so ReadCDM throws
			// "strategy not set" and Cancel does nothing.
			set { mStrategy = value as IReadCDMStrategy; }
        }
        public void ReadCDM()
        {
            string modelPath = string.Empty;
            if(mStrategy == null)
            {
                throw new InvalidOperationException("strategy not set");
            }
            if(mList == null)
            {
                throw new InvalidOperationException("list not set");
            }
            // The checks run in order strategy, list, file name; a null or empty file name is
            // rejected before any path handling.
            if(string.IsNullOrEmpty(mCompressedFilename))
            {
                throw new InvalidOperationException("cdmfilename not set");
            }
            // The index folder is looked for next to the package, for example "C:\pkg\model.scdm"
            // gives "C:\pkg" joined with CommonConstants.IndexPath.
            modelPath= Path.GetDirectoryName(mCompressedFilename);
            modelPath= Path.Combine(modelPath, CommonConstants.IndexPath);
            // Both conditions must hold to use ReadCDM: the name ends in "scdm" in any letter
            // case, and the index folder exists. Otherwise ReadDMA is used, for example
            // "model.SCDM" with no index folder.
            if (mCompressedFilename.EndsWith("scdm",StringComparison.InvariantCultureIgnoreCase) && Directory.Exists(modelPath))
            {
                // The out arguments overwrite the fields behind Groups, IndexVersion and
                // UserComment, replacing any values set through the properties before the call.
                mStrategy.ReadCDM(mList, mCompressedFilename,out mGroups,out mIndexVersion,out mUserComment);
            }
            else
            {
                mStrategy.ReadDMA(mList, mCompressedFilename, out mGroups, out mIndexVersion, out mUserComment);
            }
        }

        /// <summary>
        /// Does nothing when no strategy is set; otherwise the cancel request goes to the strategy
        /// currently stored.
        /// </summary>
        public void Cancel()
        {
            if(mStrategy!=null)
            {
                mStrategy.Cancel();
            }
        }

        /// <summary>
        /// Created on the first call without locking; later calls return the same instance.
        /// </summary>
        public static ReadCDMContext Instance()
        {
            if(mInstance == null)
            {
                mInstance = new ReadCDMContext();
            }
            return mInstance;
        }

        #endregion
    }
}
