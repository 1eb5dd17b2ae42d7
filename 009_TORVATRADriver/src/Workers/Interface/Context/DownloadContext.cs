/*
 * Shared holder of the model files to download and of a compression flag. Download passes both to
 * an IDownloadStrategy. Callers set Strategy and ContextList on the Instance() object, then call
 * Download. The object lives for the process, so earlier settings remain until replaced.
 */
using System;
using System.Collections.Generic;
using TORVATRA.Driver.Interface;
using TORVATRA.Driver.Workers.Interface.Strategy;

namespace TORVATRA.Driver.Workers.Interface.Context
{
    public class DownloadContext : IContext<IModelFile>
    {
        #region Constructor

        protected DownloadContext() { }

        #endregion //Constructor

        #region Members

        static DownloadContext mInstance;

        List<IModelFile> mList;
        IDownloadStrategy mStrategy;
        bool mCompressed;

        #endregion //Members

        #region Properties

        public bool Compressed
        {
            get { return mCompressed; }
            set { mCompressed = value; }
        }

        public List<IModelFile> ContextList
        {
            get { return mList; }
            set { mList = value; }
        }

        public IStrategy Strategy
        {
            get { return mStrategy; }
            // Objects not implementing IDownloadStrategy become null here, which makes Download
            // throw "strategy not set".
            set { mStrategy = value as IDownloadStrategy; }
        }

        #endregion //Properties

        #region Binnacle methods

        /// <summary>
        /// The language flag comes from the caller on each call, while Compressed is the value
        /// stored on the shared instance.
        /// </summary>
        public void Download(bool isInstallAllLanguage)
        {
            if(mStrategy == null)
                throw new InvalidOperationException("strategy not set");

            if(mList == null)
                throw new InvalidOperationException("list not set");

            mStrategy.Download(mList, mCompressed, isInstallAllLanguage);
        }

        #endregion //Binnacle methods

        /// <summary>
        /// Creates the instance on the first call and returns that same object afterwards.
        /// </summary>
        public static DownloadContext Instance()
        {
            if (mInstance == null)
            {
                mInstance = new DownloadContext();
            }

            return mInstance;
        }
    }
}
