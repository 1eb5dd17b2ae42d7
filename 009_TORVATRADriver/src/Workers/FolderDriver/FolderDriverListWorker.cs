/*
 * Builds the element list for a driver from a data model index, which is either read from a local
 * folder or fetched from an FTP, HTTP, HTTPS or Box source. For web sources it first reads the Id
 * of the remote index file. If that Id matches DriverWrapper.LatestRemoteOperationResult, groups
 * and the list are loaded straight from the remote root and the work ends. Otherwise the
 * compressed index is downloaded into a local cache and the worker switches to folder mode to read
 * it there. Box sources always download the compressed index, then keep a cached compressed data
 * models archive in step with it. Courier, IEC103 and Modbus strategies then run in turn on the
 * shared ListContext, and cancellation aborts any group request or description update that is
 * still running.
 */
using System;
using System.IO;
using System.ComponentModel;
using System.Xml;
using System.Net;
using Melrovex.Globalization;
using Melrovex.DescriptionReader;
using Melrovex.DescriptionReader.Data;
using TORVATRA.Driver.Exceptions;
using TORVATRA.Driver.Workers.Interface.Context;
using TORVATRA.Driver.Workers.Interface;
using TORVATRA.Driver.Common;
using TORVATRA.Driver.DataFacade;
using TORVATRA.Driver.Drivers;
using TORVATRA.Driver.Interface;
using TORVATRA.Driver.Workers.FolderDriver.Strategy;
using TORVATRA.Logger;
using System.Collections.Generic;

namespace TORVATRA.Driver.Workers.FolderDriver
{
    [System.Diagnostics.DebuggerDisplay("Root path = {mRootPath}, Source type = {mSourceType}")]
    public class FolderDriverListWorker : BackgroundOperation
    {
        #region Fields

        /// <summary>
        /// Root the index is read from; after a remote download it is replaced by the local cache
        /// folder, and the finally block of OnDoWork restores only the source type, not this path.
        /// </summary>
        [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
        private string mRootPath;

        /// <summary>
        /// Web request used to load groups
        /// </summary>
        private WebRequest mLoadGroupsWebRequest;

        /// <summary>
        /// Description manager
        /// </summary>
        private Description mDescriptionManager;

        /// <summary>
        /// Provides context of operation
        /// </summary>
        [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
        private ListContext mContext;

        /// <summary>
        /// Source type
        /// </summary>
        [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
        private SourceTypeEnum mSourceType;

        /// <summary>
        /// Stores groups
        /// </summary>
        private GroupContainer mGroups;

        #endregion
        #region Properties

        /// <summary>
        /// Type of source data model index is loaded from
        /// </summary>
        public SourceTypeEnum SourceType { get { return this.mSourceType; } }

        /// <summary>
        /// Groups loaded when running work as Progress
        /// </summary>
        public GroupContainer Groups { get { return this.mGroups; } }

        /// <summary>
        /// List of elements
        /// </summary>
        public List<IElement> List
        {
            get
            {
                // The lock guards only reading the reference; the returned list itself is shared
                // with the context without locking.
                lock (this.thisLock)
                {
                    return this.mContext.ContextList;
                }
            }
        }

        /// <summary>
        /// Index Id from result file
        /// (backup for the case of no connection)
        /// </summary>
        [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
        public string IndexVersion
        {
            get
            {
                lock (this.thisLock)
                {
                    return this.mContext.IndexVersion;
                }
            }
        }

        /// <summary>
        /// Index Id from result file
        /// (backup for the case of no connection)
        /// </summary>
        [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
        public string IndexId
        {
            get
            {
                lock (this.thisLock)
                {
                    return this.mContext.IndexId;
                }
            }
        }

        /// <summary>
        /// Set to true only when the index Id read from the source equals the Id of
        /// DriverWrapper.LatestRemoteOperationResult, in which case OnDoWork ends early with a true
        /// result.
        /// </summary>
        public bool IsIndexIdsAreTheSame { get; private set; }

        public bool IsIndexVersionNotCompatibile { get; private set; }

        /// <summary>
        /// Must be set by the caller before the worker runs for the index version check in OnDoWork
        /// to take place.
        /// </summary>
        public bool IsCheckingVersionRequired { get; set; }

        #endregion
        #region Constructors

        /// <summary>
        /// Constructor initializes instance of worker for folder driver
        /// </summary>
        /// <param name="rootPath">absolute path to query</param>
        /// <param name="validationSchema">validation schema</param>
        public FolderDriverListWorker(string rootPath, string validationSchema)
            : this(SourceTypeEnum.Folder, rootPath, validationSchema)
        { }

        /// <summary>
        /// Object to synchronize access from different threads
        /// </summary>
        [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
        private object thisLock = new object();

        /// <summary>
        /// Constructor initializes instance of worker for folder driver
        /// </summary>
        /// <param name="sourceType">source from which to load index</param>
        /// <param name="rootPath">absolute path to query</param>
        /// <param name="validationSchema">validation schema</param>
        public FolderDriverListWorker(SourceTypeEnum sourceType, string rootPath, string validationSchema)
        {
            // An empty string is rejected as well as null, and both raise ArgumentNullException.
            if (String.IsNullOrEmpty(rootPath))
                throw new ArgumentNullException("rootPath");

            this.mSourceType = sourceType;
            this.mRootPath = rootPath;

            // The worker reads its list, index Id and index version back from the context returned
            // by ListContext.Instance(), and the validation schema is stored on that context.
            this.mContext = ListContext.Instance();
            this.mContext.ValidationSchema = validationSchema;
        }

        #endregion
        #region Methods

        /// <summary>
        /// Worker routine
        /// </summary>
        /// <param name="e">event arguments of method</param>
        protected override void OnDoWork(DoWorkEventArgs e)
        {
            //// Initiate progress bar
            this.ReportProgress(-1, string.Empty);

            // store current source type — as it can come to be changed later to normal folder
            // remeber it to set back at the end of method
            SourceTypeEnum origSourceType = mSourceType;
            // Stays empty except on the Box path, and RemoveFile ignores empty paths, so the catch
            // blocks delete a cached archive only for Box sources.
            string pathToCompressedFileInCache = string.Empty;

            try
            {
                // Becomes null if the worker argument is not a List<IElement>.
                this.mContext.ContextList = e.Argument as List<IElement>;

                if (this.mSourceType == SourceTypeEnum.Ftp ||
                    this.mSourceType == SourceTypeEnum.Http ||
                    this.mSourceType == SourceTypeEnum.Https)
                {
                    UriBuilder uriToIndexFile = GetUriToIndexFile(this.mRootPath);
                    // When no response arrives this returns the IndexId already held by the
                    // context instead of the remote one.
                    string indexIdFromWebUri = GetIndexIdFromWebUri(uriToIndexFile);

                    // A matching Id means the remote index is the one already in use. Groups and
                    // list are then loaded directly from the remote root, and the version check
                    // and protocol strategies are skipped.
                    if (!string.IsNullOrEmpty(indexIdFromWebUri) &&
                        (DriverWrapper.LatestRemoteOperationResult != null) &&
                        (string.Equals(indexIdFromWebUri, DriverWrapper.LatestRemoteOperationResult.IndexId)))
                    {
                        this.LoadGroupsAndList(e);
                        this.IsIndexIdsAreTheSame = true;
                        e.Result = true;
                        return;
                    }

                    // Cache layout: the index is extracted into
                    // RemoteIndexCachePath\Cache\<IndexPath>, and that Cache folder becomes the
                    // new root.
                    string remoteIndexCachePath = Path.Combine(Commons.RemoteIndexCachePath, "Cache");
                    string pathToIndexFile = Path.Combine(remoteIndexCachePath, Commons.IndexPath);

                    UriBuilder uri = new UriBuilder(this.mRootPath);
                    // The compressed index is expected directly under the remote root, not under
                    // IndexPath.
                    uri.Path = Path.Combine(uri.Path, Commons.CompressedIndexFileName);

                    this.ReportProgress(-1, string.Format("{0}...", LanguageResources.GetString("DownloadCompressedIndex")));

                    // The target folder is deleted and recreated inside this call, so the
                    // previously cached index is gone before the new one is written.
                    this.DownloadCompressedFromWebAndDecompress(uri, pathToIndexFile);

                    this.mRootPath = remoteIndexCachePath;
                    // Folder mode makes LoadGroups use Commons.LoadGroups and makes the strategies
                    // work on the extracted local files; the original type is restored in finally.
                    mSourceType = SourceTypeEnum.Folder; // as we operate on local indexFiles

                    this.LoadGroupsAndList(e);
                }
                else if (this.mSourceType == SourceTypeEnum.Box)
                {
                    // allow drive to load the compressed files
                    string remoteIndexCachePath = Path.Combine(Commons.RemoteIndexCachePath, "Cache");
                    string pathToIndexFile = Path.Combine(remoteIndexCachePath, Commons.IndexPath);

                    // Kept for the data models archive download below; the compressed index itself
                    // is fetched by a separate instance inside
                    // DownloadCompressedFromBoxAndDecompress.
                    TORVATRABox box = new TORVATRABox();

                    this.ReportProgress(-1, string.Format("{0}...", LanguageResources.GetString("DownloadCompressedIndex")));
                    this.DownloadCompressedFromBoxAndDecompress(Commons.CompressedIndexFileName, pathToIndexFile);

                    this.mRootPath = remoteIndexCachePath;
                    mSourceType = SourceTypeEnum.Folder; // as we operate on local indexFiles
                    this.LoadGroupsAndList(e);

                    // Despite the variable name, this points at the extracted, uncompressed index
                    // file inside the cache root.
                    string pathToCompressedIndexFile = Path.Combine(this.mRootPath, Commons.IndexPath);
                    pathToCompressedIndexFile = Path.Combine(pathToCompressedIndexFile, Commons.IndexFileName);

                    pathToCompressedFileInCache = Path.Combine(remoteIndexCachePath, Commons.CompressedDataModelsFileName);

                    // FileMode.Open throws if the extracted index is missing, and that exception
                    // goes to the outer catch.
                    string localIndexId = GetIndexIdFromLocalPath(pathToCompressedIndexFile);

                    // If a cached archive exists, only its index file is extracted to compare Ids.
                    // For example, a local Id of "A" against a cached Id of "B" triggers a fresh
                    // download of the archive, while equal Ids keep the cached copy.
                    if (File.Exists(pathToCompressedFileInCache))
                    {
                        string tempPath = string.Empty;
                        try
                        {
                            // A GUID-named folder keeps each extraction separate from earlier runs
                            // and from other files in the download temp path.
                            tempPath = Path.Combine(DriverServiceSettings.DownloadTempPath, Guid.NewGuid().ToString());
                            string unzippedSevenZipDataModelsCache = Path.Combine(Commons.IndexPath, Commons.IndexFileName);
                            SevenZipHelper.ExtractFiles(pathToCompressedFileInCache, tempPath, new List<String>() { unzippedSevenZipDataModelsCache });
                            string cacheIndexId = GetIndexIdFromLocalPath(Path.Combine(tempPath, unzippedSevenZipDataModelsCache));

                            if (!string.Equals(localIndexId, cacheIndexId))
                            {
                                this.ReportProgress(-1, string.Format("{0}...", LanguageResources.GetString("DownloadingDataModels")));
                                box.DownloadFileToLocalPath(Commons.CompressedDataModelsFileName, pathToCompressedFileInCache);
                            }

                            Directory.Delete(tempPath, true);
                        }
                        catch (Exception ex)
                        {
                            // Any failure while checking or refreshing the cache deletes the
                            // cached archive and the temp folder. It is only logged, not rethrown,
                            // so the work continues.
                            TORVATRALog.Debug(ex.ToString());
                            RemoveFile(pathToCompressedFileInCache);
                            if (Directory.Exists(tempPath))
                            {
                                Directory.Delete(tempPath, true);
                            }
                        }
                    }
                    else
                    {
                        // With no cached archive, the data models archive is always downloaded.
                        this.ReportProgress(-1, string.Format("{0}...", LanguageResources.GetString("DownloadingDataModels")));
                        box.DownloadFileToLocalPath(Commons.CompressedDataModelsFileName, pathToCompressedFileInCache);
                    }


                    // Only after the archive has been handled does a matching Id end the run
                    // early. Groups and list are already loaded, and the version check and
                    // strategies are skipped.
                    if (!string.IsNullOrEmpty(localIndexId) && 
                        (DriverWrapper.LatestRemoteOperationResult != null) &&
                        localIndexId == DriverWrapper.LatestRemoteOperationResult.IndexId)
                    {
                        this.IsIndexIdsAreTheSame = true;
                        e.Result = true;
                        return;
                    }

                }
                else
                {
                    this.LoadGroupsAndList(e);
                }

                //// Checks version of Index.xml file
                if (IsCheckingVersionRequired && !string.IsNullOrEmpty(IndexVersion))
                {
                    if (DataFacade.DataFacade.Instance.CheckIsVersionOlder(IndexVersion, "5.1.0.0"))
                    {
                        this.IsIndexVersionNotCompatibile = true;
                        e.Result = false;
                        return;
                    }
                }

                // Each cancellation check sits between long steps, so an abort takes effect at the
                // next boundary. LoadGroupsAndList may already have set Cancel, and this check
                // repeats it.
                if (this.CancellationPending)
                {
                    e.Cancel = true;
                    return;
                }

                //// Initiate progress bar
                this.ReportProgress(0, string.Empty);

                //// Max progress for courier driver
                this.ReportProgress(0, this.mContext.ContextList.Count);

                ////Set stragy
                this.mContext.Strategy = new FolderDriverCourierStrategy(this.mSourceType, this.mRootPath, string.Empty, this);
                // ListVersions returns a count that becomes the starting offset for the next
                // strategy. For example, if courier returns 3, IEC103 starts at 3; if it returns
                // 2, Modbus starts at 5.
                int counter = this.mContext.ListVersions(this.mContext.ContextList, 0);

                if (this.CancellationPending)
                {
                    e.Cancel = true;
                    return;
                }

                ////Set stragy
                this.mContext.Strategy = new FolderDriverIEC103Strategy(this.mSourceType, this.mRootPath, string.Empty, this);
                counter = counter + this.mContext.ListVersions(this.mContext.ContextList, counter);

                if (this.CancellationPending)
                {
                    e.Cancel = true;
                    return;
                }



                ////Set stragy
                this.mContext.Strategy = new FolderDriverModbusStrategy(this.mSourceType, this.mRootPath, string.Empty, this);
                counter = counter + this.mContext.ListVersions(this.mContext.ContextList, counter);

                if (this.CancellationPending)
                {
                    e.Cancel = true;
                    return;
                }

                e.Result = true;
                return;
            }
            catch (WebException ex)
            {
                // Both catch blocks log, mark the result false, delete any cached Box archive and
                // rethrow.
                TORVATRALog.Debug(ex.ToString());
                e.Result = false;
                RemoveFile(pathToCompressedFileInCache);
                throw;
            }
            catch (System.Exception ex)
            {
                TORVATRALog.Debug(ex.ToString());
                e.Result = false;
                RemoveFile(pathToCompressedFileInCache);
                throw;
            }
            finally
            {
                // Runs after success, cancellation or failure alike, and the source type is put
                // back so the next run starts with the original type.
                base.OnDoWork(e);
                // reset orignal source type
                mSourceType = origSourceType;
            }
        }

        /// <summary>
        /// Appends IndexPath and then IndexFileName to the path of the root URI, giving the
        /// location of the index file under the remote root.
        /// </summary>
        private static UriBuilder GetUriToIndexFile(string root)
        {
            UriBuilder uri = new UriBuilder(root);
            uri.Path = Path.Combine(uri.Path, Commons.IndexPath);
            uri.Path = Path.Combine(uri.Path, Commons.IndexFileName);

            return uri;
        }

        /// <summary>
        /// Deletes the file only when the path is non-empty and the file exists. Errors are logged
        /// and swallowed so that cleanup inside a catch block does not replace the exception being
        /// rethrown.
        /// </summary>
        private static void RemoveFile(string compressedDataModelsPath)
        {
            try
            {
                if (!string.IsNullOrEmpty(compressedDataModelsPath) && File.Exists(compressedDataModelsPath))
                {
                    File.Delete(compressedDataModelsPath);
                }
            }
            catch (Exception ex)
            {
                TORVATRALog.Debug(ex.ToString());
            }
        }

        /// <summary>
        /// The order matters: groups first, then descriptions (only if groups loaded), then the
        /// groups are handed to the context before the common strategy lists elements. On
        /// cancellation it sets Cancel and returns before the context is updated.
        /// </summary>
        private void LoadGroupsAndList(DoWorkEventArgs e)
        {
            // load Group container and store descriptions
            this.mGroups = this.LoadGroups(mRootPath);

            if (this.CancellationPending)
            {
                e.Cancel = true;
                return;
            }

            if (this.mGroups != null)
            {
                this.UpdateDescriptions();
            }

            if (this.CancellationPending)
            {
                e.Cancel = true;
                return;
            }

            this.mContext.Groups = this.mGroups;
            //// Set strategy
            mContext.Strategy = new FolderDriverCommonStrategy(this.mSourceType, this.mRootPath, string.Empty, this);

            // get list of addresses
            this.mContext.List();
        }

        /// <summary>
        /// Gets index id from IndexFile located in uri
        /// </summary>
        /// <param name="pathToIndex">path to IndexFile</param>
        /// <returns>Index id</returns>
        private string GetIndexIdFromWebUri(UriBuilder pathToIndex)
        {
            // Returns the Id attribute of the remote index file. If no response is obtained it
            // falls back to the context's current IndexId. A WebException that HandleWebException
            // accepts causes a recursive retry with the same URI, and a login failure becomes
            // UserCannotLogInException.
            string indexId = null;
            Stream responseStream = null;
            WebResponse response = null;
            WebRequest request = null;

            this.ReportProgress(-1, LanguageResources.GetString("LoadingIndexFile"));

            ////To open stream
            try
            {
                // get web request
                request = FtpHttpStream.GetWebRequest(pathToIndex.Uri);

                try
                {
                    ////Open response and load context
                    if (request != null)
                    {
                        response = FtpHttpStream.GetWebResponse(request);
                    }

                    // if response is null there is no connection so we cannot compare index Ids
                    // as a result fallback index.xml 5.0 like solution is used
                    if (response == null)
                    {
                        // Returning here still runs the finally block, which has nothing to close
                        // at this point.
                        return this.IndexId;
                    }
                }
                catch (WebException ex)
                {
                    if (FtpHttpStream.HandleWebException(ex, pathToIndex.Path))
                    {
                        return this.GetIndexIdFromWebUri(pathToIndex);
                    }
                    else 
                    {
                        if (FtpHttpStream.UserCannotLogin(ex))
                        {
                            throw new UserCannotLogInException();
                        }
                        else
                        {
                            throw ex;
                        }
                    }
                }
                catch (Exception ex)
                {
                    // Other errors from the response call are only logged; response then stays
                    // null, so the null stream below raises a WebException.
                    TORVATRALog.Debug(ex.ToString());
                }

                if (response != null)
                {
                    responseStream = response.GetResponseStream();
                }

                // read 
                if (responseStream != null)
                {
                    indexId = ReadIndexId(responseStream);
                }
                else
                {
                    throw new WebException();
                }
            }
            catch (WebException)
            {
                throw;
            }
            catch (IOException ex)
            {
                // IO failures while reading are reported as DeserializationException.
                throw new DeserializationException("File opening error", ex);
            }
            finally
            {
                try
                {
                    if (responseStream != null)
                    {
                        responseStream.Close();
                        responseStream.Dispose();
                        responseStream = null;
                    }
                }
                catch (Exception ex)
                {
                    TORVATRALog.Debug(ex.ToString());
                }

                try
                {
                    if (response != null)
                    {
                        response.Close();
                        response = null;
                    }
                }
                catch (Exception ex)
                {
                    TORVATRALog.Debug(ex.ToString());
                }
            }

            return indexId;
        }

        /// <summary>
        /// Opens the file with FileMode.Open, so a missing file raises FileNotFoundException to the
        /// caller, and reads the Id attribute from it.
        /// </summary>
        private string GetIndexIdFromLocalPath(string pathToIndexFile)
        {
            string indexId = null;

            this.ReportProgress(-1, LanguageResources.GetString("LoadingIndexFile"));

            using (FileStream file = new FileStream(pathToIndexFile, FileMode.Open))
            {
                if (file != null)
                {
                    indexId = ReadIndexId(file);
                }
            }

            return indexId;
        }

        /// <summary>
        /// Reads Id from IndexFile
        /// </summary>
        /// <param name="streamToIndexFile">stream with index.xml file</param>
        /// <returns>Index id</returns>
        private static string ReadIndexId(Stream streamToIndexFile)
        {
            string indexId;
            XmlReader reader = null;
            try
            {
                XmlReaderSettings settings = new XmlReaderSettings();
                settings.IgnoreWhitespace = true;

                reader = XmlReader.Create(streamToIndexFile, settings);

                // go to <dataModelDescription> tag
                reader.Read();
                reader.Read();

                indexId = reader.GetAttribute("Id");
            }
            catch (XmlException ex)
            {
                throw new DeserializationException("Reading XML error", ex);
            }
            finally
            {

                // Closing the reader does not close the caller's stream, because XmlReader.Create
                // leaves CloseInput false by default. The caller disposes the stream.
                if (reader != null && reader.ReadState != ReadState.Closed)
                {
                    reader.Close();
                    reader = null;
                }
            }

            return indexId;
        }

        /// <summary>
        /// downloads compressed file to localDestFolder and decompresses
        /// </summary>
        /// <param name="uri">Uri to compressed content</param>
        /// <param name="localDestFolder">Local destination folder for content</param>
        private void DownloadCompressedFromWebAndDecompress(UriBuilder uri, string localDestFolder)
        {
            WebResponse response = null;
            WebRequest request = null;
            Stream ftpResponseStream = null;

            try
            {
                try
                {
                    // get web request
                    request = FtpHttpStream.GetWebRequest(uri.Uri);

                    if (request != null)
                    {
                        // gets web response to request
                        response = FtpHttpStream.GetWebResponse(request as WebRequest);
                    }

                    if (response != null)
                    {
                        // gets response stream with compressed file
                        ftpResponseStream = response.GetResponseStream();
                    }
                }
                catch (WebException ex)
                {
                    // when catching web exception we can recover 
                    // just in case of problem with pasive/active ur actual settings of connection
                    if (FtpHttpStream.HandleWebException(ex, uri.Path))
                    {
                        // The retry performs the whole download, and the return skips the rest of
                        // this call so the file is not written twice.
                        this.DownloadCompressedFromWebAndDecompress(uri, localDestFolder);
                        return;
                    }
                    else
                    {
                        if (FtpHttpStream.UserCannotLogin(ex))
                        {
                            throw new UserCannotLogInException();
                        }
                        else
                        {
                            throw ex;
                        }
                    }
                }
                catch (Exception ex)
                {
                    // Non-web errors while opening the response are only logged, and processing
                    // continues with whatever stream was obtained.
                    TORVATRALog.Debug(ex.ToString());
                }

                // delete directory if already exists
                if (Directory.Exists(localDestFolder))
                    Directory.Delete(localDestFolder, true);

                // create directory afterwards
                Directory.CreateDirectory(localDestFolder);

                // path to temporary file containing compressed result
                string pathToCompressedFile = Path.Combine(localDestFolder, Commons.CompressedIndexFileName);

                // save compressed file
                using (FileStream file = new FileStream(pathToCompressedFile, FileMode.Create, FileAccess.Write))
                {
                    ftpResponseStream.CopyTo(file);
                }

                //// When decompressing compressed7z we need to use SevenZipHelper. But when decompressing source for xsl generation, we need to use Commons
                SevenZipHelper.Extract(pathToCompressedFile, localDestFolder);

                // remove temp file
                File.Delete(pathToCompressedFile);
            }
            catch (WebException)
            {
                throw;
            }
            catch (IOException ex)
            {
                throw new DeserializationException("File opening error", ex);
            }
            finally
            {
                try
                {
                    if (ftpResponseStream != null)
                    {
                        ftpResponseStream.Close();
                        ftpResponseStream.Dispose();
                        ftpResponseStream = null;
                    }
                }
                catch (Exception ex)
                {
                    TORVATRALog.Debug(ex.ToString());
                }

                try
                {
                    if (response != null)
                    {
                        response.Close();
                        response = null;
                    }
                }
                catch (Exception ex)
                {
                    TORVATRALog.Debug(ex.ToString());
                }
            }
        }

        /// <summary>
        /// Same folder reset, extraction and cleanup as the web variant but with no error handling.
        /// Any failure propagates to the catch blocks of OnDoWork.
        /// </summary>
        private void DownloadCompressedFromBoxAndDecompress(string remotePath, string localDestFolder)
        {
            // path to temporary file containing compressed result
            string pathToCompressedFile = Path.Combine(localDestFolder, Commons.CompressedIndexFileName);

            // delete directory if already exists
            if (Directory.Exists(localDestFolder))
                Directory.Delete(localDestFolder, true);

            // create directory afterwards
            Directory.CreateDirectory(localDestFolder);

            TORVATRABox box = new TORVATRABox();

            box.DownloadFileToLocalPath(remotePath, pathToCompressedFile);

            SevenZipHelper.Extract(pathToCompressedFile, localDestFolder);

            // remove temp file
            File.Delete(pathToCompressedFile);
        }

        /// <summary>
        /// Aborts the group request first, then the description update. The base handler runs in
        /// finally, so it still runs if an abort throws something other than a WebException.
        /// </summary>
        protected override void OnRunWorkerCanceled()
        {
            try
            {
                this.AbortLoadGroups();
                this.AbortDescriptions();
            }
            finally
            {
                base.OnRunWorkerCanceled();
            }
        }

        /// <summary>
        /// If web request is used to load application groups, abord the request
        /// </summary>
        private void AbortLoadGroups()
        {
            // Unlocked early return when nothing is in flight, then a second check under
            // lock(this), because LoadGroups may clear the field in between.
            if (mLoadGroupsWebRequest == null)
                return;

            lock (this)
            {
                if (mLoadGroupsWebRequest != null)
                {
                    try
                    {
                        this.mLoadGroupsWebRequest.Abort();
                    }
                    catch (WebException webEx)
                    {
                        TORVATRALog.Error(webEx.Message); ////ignore errors on web requests abortion
                    }
                }
            }
        }

        /// <summary>
        /// Loads all application groups
        /// </summary>
        /// <param name="rootPath">Path to folder where index is stored</param>
        /// <returns>Group container</returns>
        public GroupContainer LoadGroups(string rootPath)
        {
            // Web sources read the descriptions file under IndexPath. Other sources call
            // Commons.LoadGroups with the field mRootPath rather than the rootPath argument,
            // though the shown caller passes the same value. A null result means loading failed or
            // was cancelled.
            GroupContainer groups = null;
            Stream stream = null;
            WebResponse response = null;

            try
            {
                switch (this.mSourceType)
                {
                    case SourceTypeEnum.Ftp:
                    case SourceTypeEnum.Http:
                    case SourceTypeEnum.Https:
                        {
                            UriBuilder uri = new UriBuilder(rootPath);
                            uri.Path = Path.Combine(uri.Path, Commons.IndexPath);
                            uri.Path = Path.Combine(uri.Path, Commons.GetDescriptionsFileName());

                            // The request is published under the same lock that AbortLoadGroups
                            // takes, so an abort sees either no request or a complete one.
                            lock (this)
                            {
                                this.mLoadGroupsWebRequest = FtpHttpStream.GetWebRequest(uri.Uri);
                            }

                            if (this.mLoadGroupsWebRequest != null)
                            {
                                response = FtpHttpStream.GetWebResponse(this.mLoadGroupsWebRequest);
                            }

                            // Returning null on cancellation still runs the finally block, which
                            // closes the response and clears the request field.
                            if (this.CancellationPending)
                                return null;

                            if (response != null)
                            {
                                stream = response.GetResponseStream();
                            }

                            //// Since stream is retrieved through network/priv channels, a sufficient time is available for web request abortion
                            ////if abortion occured, stop processing
                            if (this.CancellationPending)
                                return null;

                            if (stream != null)
                            {
                                groups = DescriptionFileReader.GetGroupsFromXMLStream(stream);

                                // Only the NoError/ContentError and FileNotFound cases of
                                // LastError are logged; other error types leave a null result
                                // without a log entry.
                                if (groups == null)
                                {
                                    if (DescriptionFileReader.LastError == DescriptionReaderErrorType.NoError ||
                                        DescriptionFileReader.LastError == DescriptionReaderErrorType.ContentError)
                                    {
                                        TORVATRALog.Error(string.Format("{0}: {1}",
                                            uri.Path,
                                            LanguageResources.GetString("DescriptionFileContainsWrongData")));
                                    }
                                    else if (DescriptionFileReader.LastError == DescriptionReaderErrorType.FileNotFound)
                                    {
                                        TORVATRALog.Error(string.Format("{0}: {1}",
                                            LanguageResources.GetString("ApplicationUnableReadFile"),
                                            uri.Path));
                                    }
                                }
                            }
                        }

                        break;

                    default:

                        try
                        {
                            // Errors from local loading are logged and swallowed, leaving groups
                            // null, so LoadGroupsAndList then skips the description update.
                            groups = Commons.LoadGroups(mRootPath);
                        }
                        catch (Exception ex)
                        {
                            TORVATRALog.Debug(ex.ToString());
                        }

                        break;
                }
            }
            catch (WebException ex)
            {
                // A WebException accepted by HandleWebException retries the whole load recursively
                // with the same root.
                if (FtpHttpStream.HandleWebException(ex, rootPath))
                {
                    return this.LoadGroups(rootPath);
                }
                else
                {
                    if (FtpHttpStream.UserCannotLogin(ex))
                    {
                        throw new UserCannotLogInException();
                    }
                    else
                    {
                        throw;
                    }
                }
            }

            finally
            {
                if (stream != null)
                {
                    stream.Close();
                }

                if (response != null)
                {
                    response.Close();
                }

                /////dispose variable
                if (mLoadGroupsWebRequest != null)
                {
                    // The request is cleared without taking the lock, so a later abort finds
                    // nothing to cancel.
                    mLoadGroupsWebRequest = null;
                }
            }

            return groups;
        }

        /// <summary>
        /// updates descriptions
        /// </summary>
        private void UpdateDescriptions()
        {
            // create manager
            lock (this)
            {
                // Created under the lock so AbortDescriptions sees a fully assigned manager.
                this.mDescriptionManager = new Description(mRootPath, mSourceType);
            }

            // throws exceptions
            this.mDescriptionManager.Update();


            // dispose object
            lock (this)
            {
                mDescriptionManager = null;
            }
        }

        /// <summary>
        /// If description loading is in progress, abort is
        /// </summary>
        private void AbortDescriptions()
        {
            // Same unlocked check followed by a locked re-check as AbortLoadGroups. Abort errors
            // of type WebException are logged and ignored.
            if (this.mDescriptionManager == null)
                return;

            lock (this)
            {
                if (this.mDescriptionManager != null)
                {
                    try
                    {
                        this.mDescriptionManager.Abort();
                    }
                    catch (WebException webEx)
                    {
                        TORVATRALog.Error(webEx.Message); ////ignore errors on web requests abortion
                    }
                }
            }
        }

        #endregion
    }
}
