/*
 * Downloads a list of model files in the background through a shared DownloadContext, running
 * three strategies in turn: courier, IEC103, then Modbus. The caller passes the file list as the
 * DoWork argument. OnDoWork stores that list in the context, reports its size, and checks for
 * cancellation between strategy runs. For a Box source it first fetches and unpacks a compressed
 * index and compares its Id with DriverWrapper.LatestRemoteOperationResult. It downloads the
 * compressed data models only when the Ids differ or the local copy is missing, then treats that
 * archive as a compressed Folder source. Any failure is logged, the result is set to false, and
 * the exception is rethrown.
 */
using TORVATRA.Driver.Common;
using TORVATRA.Driver.Drivers;
using TORVATRA.Driver.Exceptions;
using TORVATRA.Driver.Interface;
using TORVATRA.Driver.Workers.FolderDriver.Strategy;
using TORVATRA.Driver.Workers.Interface.Context;
using TORVATRA.Logger;
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.IO;
using System.Xml;

namespace TORVATRA.Driver.Workers.FolderDriver
{
    public class FolderDriverDownloadWorker : Interface.BackgroundOperation
    {
        #region Attributes
        
        /// <summary>
        /// The lock is taken only by the List getter.
        /// </summary>
        object thisLock = new object();

		/// <summary>
		/// Obtained from DownloadContext.Instance(); OnDoWork sets its list, compression flag and
		/// strategy before each Download call.
		/// </summary>
		private DownloadContext mContext;
        private string mRootPath;
        /// <summary>
        /// In the Box case, OnDoWork overwrites this field and mCompressed and mSourceType, so
        /// later strategies see the local archive path, true and Folder.
        /// </summary>
        private string mMcdFileName;
        private bool mCompressed;
        private SourceTypeEnum mSourceType;
        private bool mIsInstallAllLanguage;
        #endregion Attributes

        #region Properties
        /// <summary>
        /// Current operation descripton
        /// </summary>
        public OperationDescription CurrentOperation { get; private set; }
		
		/// <summary>
		/// Context download
		/// </summary>
		public List<IModelFile> List 
		{
			get
			{
                lock(thisLock) {
                    return mContext.ContextList;
                }
			}
		}

        public string RootPath
        {
            get
            {
                return mRootPath;
            }
        }

        /// <summary>
        /// Operation status monitor
        /// </summary>
        private OperationStatusMonitor mOperationStatusMonitor;
        public OperationStatusMonitor OperationStatusMonitor
        {
            get
            {
                return mOperationStatusMonitor;
            }
        }
        #endregion Properties

        #region constructor / destructor
        /// <summary>
        /// Folder Driver Worker
        /// </summary>
        public FolderDriverDownloadWorker(SourceTypeEnum sourceType,
                                        string rootPath,
                                        string mcdFileName,
                                        bool compressed,
                                        bool isInstallAllLanguage)
        {
            mSourceType = sourceType;
            mContext = DownloadContext.Instance();
            mRootPath = rootPath;
            mCompressed = compressed;
            mMcdFileName = mcdFileName;
            mIsInstallAllLanguage = isInstallAllLanguage;
        }

        /// <summary>
        /// Folder Driver Worker
        /// </summary>
        public FolderDriverDownloadWorker(OperationStatusMonitor operationStatusMonitor,
                                        OperationDescription currentOperation,
                                        SourceTypeEnum sourceType,
                                        string rootPath,
                                        string mcdFileName,
                                        bool compressed,
                                        bool isTemplate)
            : this(sourceType, rootPath, mcdFileName, compressed, isTemplate)
        {
            // The isTemplate argument reaches the chained constructor as its isInstallAllLanguage
            // parameter.
            mOperationStatusMonitor = operationStatusMonitor;
            CurrentOperation = currentOperation;
        }
        #endregion constructor / destructor

        #region BackgroundOperation methods

        protected override void OnDoWork(DoWorkEventArgs e)
        {
            try
            {
                // The argument must be a List<IModelFile>. Otherwise the as cast yields null, and
                // the Count read below throws inside the try, so it is logged and rethrown.
                mContext.ContextList = e.Argument as List<IModelFile>;

                // The first report sends an empty string and the second the file count as an int,
                // both at 0 percent.
                ReportProgress(0, string.Empty);

                ReportProgress(0, mContext.ContextList.Count);

                mContext.Compressed = mCompressed;

                if (CancellationPending)
                {
                    e.Cancel = true;
                    return;
                }

                if (mSourceType == SourceTypeEnum.Box)
                {
                    // The index is unpacked under RemoteIndexCachePath\Cache\IndexPath, and the
                    // data models archive sits directly in Cache.
                    string cachePath = Path.Combine(Commons.RemoteIndexCachePath, "Cache");
                    string indexParentPath = Path.Combine(cachePath, Commons.IndexPath);

                    TORVATRABox box = new TORVATRABox();
                    // This deletes and recreates the index folder, so no earlier index survives
                    // into the Id check.
                    this.DownloadCompressedFromBoxAndDecompress(Commons.CompressedIndexFileName, indexParentPath);

                    string pathToIndexFile = Path.Combine(cachePath, Commons.IndexPath);
                    pathToIndexFile = Path.Combine(pathToIndexFile, Commons.IndexFileName);
                    // The index file is opened with FileMode.Open, so if the archive did not
                    // contain IndexFileName, the resulting exception goes to the catch below.
                    string indexId = this.GetIndexId(pathToIndexFile);

                    string destPath = Path.Combine(Path.Combine(Commons.RemoteIndexCachePath, "Cache"), Commons.CompressedDataModelsFileName);

                    // Example: when the index Id equals LatestRemoteOperationResult.IndexId and
                    // the archive file exists, the download is skipped. An empty Id, a null
                    // result, a different Id or a missing file each force a fresh download.
                    if (String.IsNullOrEmpty(indexId) ||
                        DriverWrapper.LatestRemoteOperationResult == null ||
                        indexId != DriverWrapper.LatestRemoteOperationResult.IndexId ||
                        !File.Exists(destPath))
                    {
                        // A progress value of -1 carries only the localized status text.
                        ReportProgress(-1, String.Format("{0}...", Melrovex.Globalization.LanguageResources.GetString("DownloadingDataModels")));
                        box.DownloadFileToLocalPath(Commons.CompressedDataModelsFileName, destPath);
                    }

                    // From here on, the strategies read the downloaded archive as a compressed
                    // folder source instead of talking to the Box.
                    mSourceType = SourceTypeEnum.Folder;
                    mMcdFileName = destPath;
                    mCompressed = true;
                    mContext.Compressed = mCompressed;
                }


				//Launch the download with the courier strategy
                FolderDriverCommonStrategy.InitParallelDownload();

                // Each strategy is assigned to the context just before its own Download call,
                // which fixes the run order as courier, IEC103, Modbus.
                mContext.Strategy = new FolderDriverCourierStrategy(mSourceType,
                                                                    mRootPath,
                                                                    mMcdFileName,
                                                                    this);

                mContext.Download(mIsInstallAllLanguage);

				// Cancellation is checked only between strategy runs, so a cancel requested during
				// a Download takes effect after it returns.
				if (CancellationPending)
				{
					e.Cancel = true;
					return;
				}

				//Launch the download with the IEC103 strategy
				mContext.Strategy = new FolderDriverIEC103Strategy(mSourceType,
																   mRootPath,
																   mMcdFileName,
																   this);

				mContext.Download(mIsInstallAllLanguage);

				if (CancellationPending)
				{
					e.Cancel = true;
					return;
				}

                //Launch the download with the Modbus strategy
                mContext.Strategy = new FolderDriverModbusStrategy(mSourceType,
                                                                   mRootPath,
                                                                   mMcdFileName,
                                                                   this);

                mContext.Download(mIsInstallAllLanguage);

                if (CancellationPending)
                {
                    e.Cancel = true;
                    return;
                }

                // True is set only when all three runs finish without a cancellation being seen.
                e.Result = true;
            }
            catch (System.Exception ex)
            {
                TORVATRALog.Debug(ex.ToString());
                e.Result = false;
                // The bare throw keeps the original stack trace, and the finally block still runs
                // before the exception leaves.
                throw;
            }
            finally
            {
                // The base handler runs on success, on cancellation and on failure alike.
                base.OnDoWork(e);
            }
        }

        #region Additional Local Methods

        /// <summary>
        /// Downloads a file with the given path from the box and decompresses it
        /// </summary>
        /// <param name="remotePath">Box path to the file that will be downloaded</param>
        /// <param name="localDestFolder">Local path where the file will be downloaded</param>
        private void DownloadCompressedFromBoxAndDecompress(string remotePath, string localDestFolder)
        {
            // The archive is written inside the same folder it is extracted into and then deleted,
            // leaving only the extracted contents.
            string pathToCompressedFile = Path.Combine(localDestFolder, Commons.CompressedIndexFileName);

            // Delete the whole index directory first
            if (Directory.Exists(localDestFolder))
                Directory.Delete(localDestFolder, true);

            Directory.CreateDirectory(localDestFolder);

            TORVATRABox box = new TORVATRABox();
            box.DownloadFileToLocalPath(remotePath, pathToCompressedFile);

            SevenZipHelper.Extract(pathToCompressedFile, localDestFolder);
            File.Delete(pathToCompressedFile);
        }

        private string GetIndexId(string pathToIndexFile)
        {
            string indexId = null;

            ReportProgress(0, Melrovex.Globalization.LanguageResources.GetString("LoadingIndexFile"));

            // The using block closes the file even when ReadIndexId throws.
            using (FileStream streamToIndex = new FileStream(pathToIndexFile, FileMode.Open))
            {
                if (null != streamToIndex)
                {
                    indexId = ReadIndexId(streamToIndex);
                }
            }

            return indexId;
        }

        /// <summary>
        /// ReadIndexId reads only the index identity, the goal being to use
        /// the smallest amount of memory possible.
        /// </summary>
        /// <param name="streamToIndexFile">Stream to index file</param>
        /// <returns></returns>
        private static string ReadIndexId(Stream streamToIndexFile)
        {
            string indexId;
            XmlReader reader = null;
            try
            {
                XmlReaderSettings settings = new XmlReaderSettings();
                settings.IgnoreWhitespace = true;
                reader = XmlReader.Create(streamToIndexFile, settings);
                // Whitespace is ignored, so when the file starts with an XML declaration, the
                // first Read lands on the declaration and the second on the root element. Without
                // a declaration, the second Read moves past the root element.
                reader.Read();
                reader.Read();

                // GetAttribute returns null when the current node has no Id attribute, and a null
                // Id makes the caller download the data models again.
                indexId = reader.GetAttribute("Id");
            }
            catch (XmlException ex)
            {
                // Only XmlException is wrapped; I/O and other exceptions pass through unchanged.
                throw new DeserializationException("Reading XML error", ex);
            }
            finally
            {
                // Close xml reader
                if ((null != reader) && (ReadState.Closed != reader.ReadState))
                {
                    reader.Close();
                    reader = null;
                }
            }
            return indexId;
        }
        #endregion
        #endregion BackgroundOperation methods
    }
}
