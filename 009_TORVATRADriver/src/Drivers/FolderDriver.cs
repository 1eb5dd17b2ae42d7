/*
 * Runs list, download, install, compressed-data read and source-check operations against one
 * source location, which can be a local folder or an ftp, http, https or box URI, each on its own
 * background worker. Callers get the single shared driver from Instance, which works out the
 * source type from the path prefix and re-runs Setup on every call. Each Start method records
 * CurrentOperation, refuses to run if its worker is already busy, creates and wires a new worker,
 * and raises a start event that can veto the run. The completion handlers copy results into shared
 * state (mList, mIndexVersion, mGroups, DriverWrapper.LatestRemoteOperationResult), report to the
 * status monitor, raise the matching end event and then dispose the worker.
 */
using Melrovex.Common;
using Melrovex.DescriptionReader.Data;
using TORVATRA.Driver;
using TORVATRA.Driver.Common;
using TORVATRA.Driver.Exceptions;
using TORVATRA.Driver.Interface;
using TORVATRA.Driver.Workers;
using TORVATRA.Driver.Workers.FolderDriver;
using TORVATRA.Logger;
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Diagnostics;
using System.Globalization;
using System.Xml.Serialization;

namespace TORVATRA.Driver.Drivers
{
    /// <summary>
    /// Summary description for FolderDriver.
    /// </summary>
    public class FolderDriver : ISourceDriver
    {
        #region Public Events

        /// <summary>
        /// Each start event is raised inside the lock just before its worker would run; a handler
        /// that sets Result on the passed OperationEventArgs to true stops the worker from
        /// starting. Each end event is raised from a completion handler's finally block with the
        /// outcome, the cancel flag or the error.
        /// </summary>
        public event EventHandler<OperationEventArgs> Listing;
        public event EventHandler<OperationEventArgs> Listed;
        public event EventHandler<OperationEventArgs> StartDownloadEvent;
        public event EventHandler<OperationEventArgs> EndDownloadEvent;
        public event EventHandler<OperationEventArgs> StartInstallEvent;
        public event EventHandler<OperationEventArgs> EndInstallEvent;
        public event EventHandler<OperationEventArgs> StartReadCDMEvent;
        public event EventHandler<OperationEventArgs> EndReadCDMEvent;
        public event EventHandler<OperationEventArgs> StartCheckSourceEvent;
        public event EventHandler<OperationEventArgs> EndCheckSourceEvent;

        #endregion Public Events

        #region Public Properties

        /// <summary>
        /// Handed unchanged to every download worker created by StartDownload.
        /// </summary>
        public string CompressedDMFileName
        {
            get { return mCompressedDMFileName; }
            set { mCompressedDMFileName = value; }
        }

        /// <summary>
        /// Replaced from the worker's Groups when a list or compressed-data read finishes
        /// successfully.
        /// </summary>
        public GroupContainer Groups
        {
            get { return mGroups; }
            set { mGroups = value; }
        }

        /// <summary>
        /// Set only by a successful list or compressed-data read completion; null until one of
        /// those has run.
        /// </summary>
        public string IndexVersion
        {
            get
            {
                return mIndexVersion;
            }
        }

        /// <summary>
        /// Only the compressed-data read completion sets this, so after a plain list it keeps
        /// whatever an earlier read left.
        /// </summary>
        public string UserComment
        {
            get
            {
                return mUserComment;
            }
        }

        /// <summary>
        /// Falls back to an empty string when no list or read has filled Groups yet.
        /// </summary>
        public string DescriptionVersion
        {
            get
            {
                if (Groups != null)
                {
                    return Groups.Version;
                }

                return string.Empty;
            }
        }

        /// <summary>
        /// Serialized as a Types element with one Type child per entry. Its current value is the
        /// argument passed to the list and read workers, and a successful run replaces it with the
        /// worker's list.
        /// </summary>
        [XmlArray("Types")]
        [XmlArrayItem("Type")]
        public List<IElement> List
        {
            get { return mList; }
            set { mList = value; }
        }

        public string LocalPath
        {
            get { return mPath.LocalPath; }
            set
            {
                mPath = null;
                mPath = new Uri(value, UriKind.Absolute);
            }
        }

        /// <summary>
        /// Kept out of XML serialization. Setting it changes the path but not the static source
        /// type, because only Instance works out the type.
        /// </summary>
        [XmlIgnore]
        public Uri Location
        {
            get { return mPath; }
            set { mPath = value; }
        }

        /// <summary>
        /// True before any install has started and again after OnInstallRunWorkerCompleted has
        /// disposed the worker and set the field to null.
        /// </summary>
        [XmlIgnore]
        public bool InstallWorkerFinished
        {
            get
            {
                return mInstallWorker == null;
            }
        }

        /// <summary>
        /// Every Start method assigns this before taking the lock. The progress and completion
        /// handlers read OperationId and EndProgress from it when they run, so they use whichever
        /// operation was assigned last.
        /// </summary>
        public OperationDescription CurrentOperation
        {
            get;
            private set;
        }

        /// <summary>
        /// Reports None when no install worker exists, including after completion has cleared the
        /// field.
        /// </summary>
        [XmlIgnore]
        public WorkerEndState InstallWorkerOperationState
        {
            get
            {
                if (mInstallWorker == null)
                {
                    return WorkerEndState.None;
                }
                return mInstallWorker.OperationState;
            }
        }

        /// <summary>
        /// Set only through the three-argument StartList overload, copied onto each new list
        /// worker, and reset to false by Setup.
        /// </summary>
        public bool IsCheckingVersionRequired { get; private set; }

        /// <summary>
        /// Copied from the list worker only when a list run returns false while version checking
        /// was requested; Setup resets it.
        /// </summary>
        public bool IsIndexVersionNotCompatibile { get; private set; }

        #endregion Public Properties

        #region Private Variables

        /// <summary>
        /// The one driver that every Instance call returns; it is created on the first call and
        /// reconfigured in place afterwards.
        /// </summary>
        private static FolderDriver mInstance = null;
        /// <summary>
        /// Receives progress percentages, messages, result lists, index versions and index ids,
        /// keyed by the current operation id.
        /// </summary>
        private OperationStatusMonitor mOperationStatusMonitor = null;

        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private List<IElement> mList;

        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private Uri mPath;

        /// <summary>
        /// There is one field per worker kind. The busy check stops a second start of the same kind
        /// while one runs, but different kinds can run at the same time. Each completion handler
        /// disposes its worker and sets the field back to null.
        /// </summary>
        private FolderDriverListWorker mListWorker = null;
        private FolderDriverDownloadWorker mDownloadWorker = null;
        private FolderDriverInstallWorker mInstallWorker = null;
        private FolderDriverReadCDMWorker mReadCDMWorker = null;
        private FolderDriverCheckWorker mCheckWorker = null;

        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private string mIndexVersion;

        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private string mUserComment;

        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private string mCompressedDMFileName;

        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private GroupContainer mGroups;

        /// <summary>
        /// Held by each Start method while it checks the busy flag, replaces the worker and
        /// launches it.
        /// </summary>
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private object thisLock = new object();

        /// <summary>
        /// The caller's local list, passed to RemoteIndexDriver.UpdateDataModelListStatus after
        /// list and read runs. It is replaced only when a non-null list is supplied, so it carries
        /// over between calls.
        /// </summary>
        private List<IElement> mUserLocalList = new List<IElement>();

        /// <summary>
        /// Worked out in Setup from the folder's file extensions and passed to each download
        /// worker.
        /// </summary>
        private bool mContainsCompressedData;

        /// <summary>
        /// Static, so Instance can set it before the instance exists; Setup writes it again with
        /// the same value.
        /// </summary>
        private static SourceTypeEnum mSourceType;

        #endregion Private Variables

        #region Construction/Destruction

        /// <summary>
        /// Private, so the only way to get a driver is through Instance.
        /// </summary>
        private FolderDriver(OperationStatusMonitor statusMonitor, string path, SourceTypeEnum sourceType)
        {
            this.Setup(statusMonitor,path,sourceType);
        }

        /// <summary>
        /// Instance
        /// </summary>
        /// <returns></returns>
        public static FolderDriver Instance(OperationStatusMonitor statusMonitor)
        {
            // Without an explicit path the driver points at the MelrovexTools folder from the
            // common environment.
            string melrovexFolderPath = Melrovex.Common.Environment.GetFolderPath(MelrovexFolder.MelrovexTools);

            return Instance(statusMonitor, melrovexFolderPath);
        }

        /// <summary>
        /// Instance
        /// </summary>
        /// <param name="path"></param>
        /// <returns></returns>
        public static FolderDriver Instance(OperationStatusMonitor statusMonitor, string path)
        {
            // An empty string is rejected as well as null, and both raise ArgumentNullException.
            if (string.IsNullOrEmpty(path))
            {
                throw new ArgumentNullException("path");
            }

            CompareInfo cmp = System.Globalization.CultureInfo.InvariantCulture.CompareInfo;

            if (cmp.IsPrefix(path, "ftp://"))
            {
                mSourceType = SourceTypeEnum.Ftp;
            }
            else if (cmp.IsPrefix(path, "http://"))
            {
                mSourceType = SourceTypeEnum.Http;
            }
            else if (cmp.IsPrefix(path, "https://"))
            {
                mSourceType = SourceTypeEnum.Https;
            }
            else if(cmp.IsPrefix(path, "box://"))
            {
                mSourceType = SourceTypeEnum.Box;
            }
            else
            {
                // Any other path, such as a drive path, is treated as a folder; Setup still needs
                // it to parse as an absolute URI.
                mSourceType = SourceTypeEnum.Folder;
            }

            // Later calls reuse the existing instance and re-run Setup, which swaps the monitor
            // and path and drops earlier event subscribers.
            if (mInstance == null)
            {
                mInstance = new FolderDriver(statusMonitor, path, mSourceType);
            }
            else
            {
                mInstance.Setup(statusMonitor, path, mSourceType);
            }

            return mInstance;  
        }

        /// <summary>
        /// Rebinds the driver to a monitor and path, recomputes mContainsCompressedData, detaches
        /// the listing, download, install and read event handlers, and resets both version-check
        /// flags. Workers already running are left untouched.
        /// </summary>
        private void Setup(OperationStatusMonitor statusMonitor, string path, SourceTypeEnum sourceType)
        {
            mOperationStatusMonitor = statusMonitor;
            mSourceType = sourceType;
            // Throws UriFormatException for a relative path, before any other field in this method
            // changes.
            mPath = new Uri(path, UriKind.Absolute);

            mContainsCompressedData = false;
             
            // Only local folders are probed. Each probe sits in its own empty catch, so a missing
            // or unreadable directory leaves the flag false instead of failing Setup.
            if (sourceType == SourceTypeEnum.Folder)
            {
                try
                {
                    // Example: a folder holding one file matching *.cdm and nothing else sets the
                    // flag true here.
                    bool scdmPresence = System.IO.Directory.GetFileSystemEntries(path, "*.scdm").Length != 0 || System.IO.Directory.GetFileSystemEntries(path, "*.cdm").Length != 0;
                    mContainsCompressedData = scdmPresence;
                }
                catch
                {
                }

                try
                {
                    // Combined with OR, so the flag stays true if the first probe found *.scdm or
                    // *.cdm files even when no *.sdma or *.dma files exist.
                    bool sdmaPresence = System.IO.Directory.GetFileSystemEntries(path, "*.sdma").Length != 0 || System.IO.Directory.GetFileSystemEntries(path, "*.dma").Length != 0;
                    mContainsCompressedData = sdmaPresence || mContainsCompressedData;
                }
                catch
                {
                }
                
            }
            // Remote web and ftp sources never report compressed data. Box sources are never
            // probed, so they keep the false value set above.
            if (sourceType == SourceTypeEnum.Ftp || sourceType == SourceTypeEnum.Http || sourceType == SourceTypeEnum.Https)
            {
                mContainsCompressedData = false;
            }

            // Subscribers must attach after calling Instance, because the handlers for these eight
            // events are cleared here.
            EndDownloadEvent = null;
            EndInstallEvent = null;
            Listed = null;
            EndReadCDMEvent = null;
            StartDownloadEvent = null;
            StartInstallEvent = null;
            Listing = null;
            StartReadCDMEvent = null;
            IsCheckingVersionRequired = false;
            IsIndexVersionNotCompatibile = false;
        }


        #endregion Construction/Destruction

        #region Public Methods

        ///<summary>
        /// StartList
        ///</summary>
        ///<param name="operation"></param>
        public void StartList(OperationDescription operation)
        {
            // Uses an empty string as the index schema location.
            StartList(operation, string.Empty);
        }

        public void StartList(OperationDescription operation, List<IElement> userLocalList, bool isCheckingVersionRequired)
        {
            // The flag persists on the driver after this call, so later StartList calls pass the
            // same value to their workers until Setup or this overload changes it.
            IsCheckingVersionRequired = isCheckingVersionRequired;
            StartList(operation, userLocalList);
        }

        ///<summary>
        /// StartList
        ///</summary>
        ///<param name="operation"></param>
        public void StartList(OperationDescription operation, List<IElement> userLocalList)
        {
            // A null list keeps the previously stored local list instead of clearing it.
            if (userLocalList !=null)
            {
                mUserLocalList = userLocalList;    
            }
            
            StartList(operation, string.Empty);
        }

        ///<summary>
        /// StartList
        ///</summary>
        ///<param name="operation"></param>
        public void StartList(OperationDescription operation, string locationOfIndexSchema)
        {
            this.CurrentOperation = operation;
            lock (thisLock)
            {
                // Throws instead of queuing when a list run is still in progress; a finished or
                // vetoed worker does not block.
                if (mListWorker != null && mListWorker.IsBusy)
                {
                    throw new SourceDriverException("Worker is busy!");
                }

                // Folder sources give the worker a file-system path, while ftp, http, https and
                // box give the full URI text.
                if (mSourceType == SourceTypeEnum.Folder)
                {
                    mListWorker = new FolderDriverListWorker(SourceTypeEnum.Folder, mPath.LocalPath, locationOfIndexSchema);
                }
                else if (mSourceType == SourceTypeEnum.Ftp)
                {
                    mListWorker = new FolderDriverListWorker(SourceTypeEnum.Ftp, mPath.AbsoluteUri, locationOfIndexSchema);
                }
                else if (mSourceType == SourceTypeEnum.Http)
                {
                    mListWorker = new FolderDriverListWorker(SourceTypeEnum.Http, mPath.AbsoluteUri, locationOfIndexSchema);
                }
                else if (mSourceType == SourceTypeEnum.Https)
                {
                    mListWorker = new FolderDriverListWorker(SourceTypeEnum.Https, mPath.AbsoluteUri, locationOfIndexSchema);
                }
                else if (mSourceType == SourceTypeEnum.Box)
                {
                    mListWorker = new FolderDriverListWorker(SourceTypeEnum.Box, mPath.AbsoluteUri, locationOfIndexSchema);
                }
                else
                {
                    throw new DataModelDriverException("Source type is wrong !");
                }

                // The handlers are attached to a fresh worker each time, so they never build up on
                // a worker that is reused.
                mListWorker.RunWorkerCompleted += OnListRunWorkerCompleted;
                mListWorker.ProgressChanged += OnAnyWorkerProgressChange;

                mListWorker.IsCheckingVersionRequired = IsCheckingVersionRequired;

                OperationEventArgs stargEvent = new OperationEventArgs();

                if (null != Listing)
                {
                    Listing(this, stargEvent);
                }

                // Vetoed: the new worker stays assigned but never runs, so it is not busy and the
                // next StartList replaces it.
                if (stargEvent.Result)
                {
                    return;
                }

                // Passes the driver's current list, which is null until a list or read has
                // completed or List has been set.
                mListWorker.RunWorkerAsync(mList);
            }
        }

        /// <summary>
        /// Downloads the required list of documents from drive.
        /// </summary>
        /// <param name="operation">The OperationDescription object which contains critical informations.</param>
        /// <param name="elementList">Collection containing element(s) to be downloaded.</param>
        public void StartDownload(OperationDescription operation, List<IModelFile> elementList, bool isInstallingAllLanguages)
        {

            this.CurrentOperation = operation;

            // CurrentOperation has already been replaced by the time this check throws.
            if (elementList == null)
            {
                throw new ArgumentNullException("elementList");
            }

            lock (thisLock)
            {
                if (mDownloadWorker != null && mDownloadWorker.IsBusy)
                {
                    throw new SourceDriverException("Worker is busy!");
                }

                // Folder sources give the worker a local path, ftp, http and https give the
                // absolute URI, and box gives the local path.
                if (mSourceType == SourceTypeEnum.Folder)
                {
                    mDownloadWorker = new FolderDriverDownloadWorker(mOperationStatusMonitor, this.CurrentOperation, SourceTypeEnum.Folder, mPath.LocalPath, mCompressedDMFileName, mContainsCompressedData, isInstallingAllLanguages);
                }
                else if (mSourceType == SourceTypeEnum.Ftp)
                {
                    mDownloadWorker = new FolderDriverDownloadWorker(mOperationStatusMonitor, this.CurrentOperation, SourceTypeEnum.Ftp, mPath.AbsoluteUri, mCompressedDMFileName, mContainsCompressedData, isInstallingAllLanguages);
                }
                else if (mSourceType == SourceTypeEnum.Http)
                {
                    mDownloadWorker = new FolderDriverDownloadWorker(mOperationStatusMonitor,this.CurrentOperation, SourceTypeEnum.Http, mPath.AbsoluteUri, mCompressedDMFileName, mContainsCompressedData, isInstallingAllLanguages);
                }
                else if (mSourceType == SourceTypeEnum.Https)
                {
                    mDownloadWorker = new FolderDriverDownloadWorker(mOperationStatusMonitor,this.CurrentOperation, SourceTypeEnum.Https, mPath.AbsoluteUri, mCompressedDMFileName, mContainsCompressedData, isInstallingAllLanguages);
                }
                else if (mSourceType == SourceTypeEnum.Box)
                {
                    mDownloadWorker = new FolderDriverDownloadWorker(mOperationStatusMonitor, this.CurrentOperation, SourceTypeEnum.Box, mPath.LocalPath, mCompressedDMFileName, mContainsCompressedData, isInstallingAllLanguages);
                }
                else
                {
                    throw new DataModelDriverException("Source type is wrong !");
                }

                mDownloadWorker.RunWorkerCompleted += OnDownloadRunWorkerCompleted;
                mDownloadWorker.ProgressChanged += OnAnyWorkerProgressChange;

                OperationEventArgs stargEvent = new OperationEventArgs();

                if (null != StartDownloadEvent)
                {
                    StartDownloadEvent(this, stargEvent);
                }

                if (stargEvent.Result)
                {
                    return;
                }

                // The elements to fetch go in as the worker argument; the completion handler
                // reports the worker's List.
                mDownloadWorker.RunWorkerAsync(elementList);
            }
        }

        ///<summary>
        /// StartReadCDM
        ///</summary>
        ///<param name="operation"></param>
        public void StartReadCDM(OperationDescription operation, string compressedFileName, List<IElement> userLocalList)
        {
            // A null list keeps the previously stored local list, in the same way as StartList.
            if (userLocalList != null)
            {
                mUserLocalList = userLocalList;
            }

            StartReadCDM(operation, compressedFileName);
        }

        ///<summary>
        /// StartReadCDM
        ///</summary>
        ///<param name="operation"></param>
        public void StartReadCDM(OperationDescription operation, string compressedFileName)
        {
            this.CurrentOperation = operation;

            lock (thisLock)
            {
                if (mReadCDMWorker != null && mReadCDMWorker.IsBusy)
                {
                    throw new SourceDriverException("Worker is busy!");
                }

                // Always built from LocalPath, whatever the source type, together with the name of
                // the file to read.
                mReadCDMWorker = new FolderDriverReadCDMWorker(LocalPath, compressedFileName);
                mReadCDMWorker.RunWorkerCompleted += OnReadCDMRunWorkerCompleted;
                mReadCDMWorker.ProgressChanged += OnAnyWorkerProgressChange;

                OperationEventArgs stargEvent = new OperationEventArgs();

                if (null != StartReadCDMEvent)
                {
                    StartReadCDMEvent(this, stargEvent);
                }

                if (stargEvent.Result)
                {
                    return;
                }

                // Passes the driver's current list as the worker argument, in the same way as
                // StartList.
                mReadCDMWorker.RunWorkerAsync(mList);
            }
        }

        /// <summary>
        /// Installs the required list of documents on drive.
        /// </summary>
        /// <param name="operation">The OperationDescription object which contains critical informations.</param>
        /// <param name="elementList">Collection containing element(s) to be installed.</param>
        public void StartInstall(OperationDescription operation, List<IModelFile> elementList)
        {
            this.CurrentOperation = operation;

            if (elementList == null)
            {
                throw new ArgumentNullException("elementList");
            }

            lock (thisLock)
            {
                if (mInstallWorker != null && mInstallWorker.IsBusy)
                {
                    throw new SourceDriverException("Worker is busy!");
                }

                // The install worker gets only the monitor and the operation; the elements to
                // install reach it through RunWorkerAsync.
                mInstallWorker = new FolderDriverInstallWorker(mOperationStatusMonitor, operation);
                mInstallWorker.RunWorkerCompleted += OnInstallRunWorkerCompleted;
                mInstallWorker.ProgressChanged += OnAnyWorkerProgressChange;

                OperationEventArgs stargEvent = new OperationEventArgs();

                if (null != StartInstallEvent)
                {
                    StartInstallEvent(this, stargEvent);
                }

                if (stargEvent.Result)
                {
                    return;
                }

                mInstallWorker.RunWorkerAsync(elementList);
            }
        }

        /// <summary>
        /// StartCheckSource
        /// </summary>
        /// <param name="operation"></param>
        /// <param name="sourcePath"></param>
        public void StartCheckSource(OperationDescription operation, string sourcePath)
        {
            this.CurrentOperation = operation;

            if (string.IsNullOrEmpty(sourcePath))
            {
                throw new ArgumentNullException("sourcePath");
            }

            lock (thisLock)
            {
                if (mCheckWorker != null && mCheckWorker.IsBusy)
                {
                    throw new SourceDriverException("Worker is busy!");
                }

                // The check worker tests the supplied sourcePath, not the driver's own location.
                mCheckWorker = new FolderDriverCheckWorker(sourcePath);
                mCheckWorker.RunWorkerCompleted += OnCheckWorker_RunWorkerCompleted;
                mCheckWorker.ProgressChanged += OnAnyWorkerProgressChange;

                OperationEventArgs stargEvent = new OperationEventArgs();

                if (null != StartCheckSourceEvent)
                {
                    StartCheckSourceEvent(this, stargEvent);
                }

                if (stargEvent.Result)
                {
                    return;
                }

                // Runs with no argument, because the path was already given to the constructor.
                mCheckWorker.RunWorkerAsync();
            }
        }

        /// <summary>
        /// Handles RunWorkerCompleted event of ListWorker
        /// </summary>
        /// <param name="sender">Sender object</param>
        /// <param name="e">Arguments</param>
        void OnListRunWorkerCompleted(object sender, RunWorkerCompletedEventArgs e)
        {
            // Sets result on every path, including the early returns, so the finally block can
            // raise Listed, dispose the worker and push the final progress.
            OperationEventArgs result = null;
            try
            {
                // Only remote and box sources handle cancellation here; they clear the cached
                // remote result so a later list cannot reuse it. A cancelled folder listing
                // continues to the checks below.
                if (e.Cancelled)
                {
                    if (mSourceType == SourceTypeEnum.Ftp || mSourceType == SourceTypeEnum.Http || mSourceType == SourceTypeEnum.Https || mSourceType == SourceTypeEnum.Box)
                    {
                        LatestRemoteOperationResult opResult = new LatestRemoteOperationResult
                        {
                            List = null,
                            IndexVersion = null,
                            IndexId = null
                        };

                        DriverWrapper.LatestRemoteOperationResult = opResult;

                        result = new OperationEventArgs(null, false, true);
                        return;
                    }
                }

                // Error is checked before Result because reading Result after a failed run
                // rethrows the worker's exception.
                if (e.Error != null)
                {
                    result = new OperationEventArgs(e.Error, false);
                    return;
                }

                bool r = false;
                try
                {
                    // The worker must return a bool. Any other result fails the cast, which is
                    // logged and reported as a failed operation.
                    r = (bool) e.Result;
                }
                catch (Exception ex)
                {
                    TORVATRALog.Debug("Bool is expected as a result of worker");
                    TORVATRALog.Debug(ex.ToString());
                    result = new OperationEventArgs(ex, false);
                    return;
                }

                // When the worker reports matching index ids, the list cached by the last
                // successful remote listing is reused and refreshed against the local list,
                // instead of the list the worker just built.
                if (mListWorker.IsIndexIdsAreTheSame)
                {
                    RemoteIndexDriver.UpdateDataModelListStatus(DriverWrapper.LatestRemoteOperationResult.List, mUserLocalList);
                    result = new OperationEventArgs(DriverWrapper.LatestRemoteOperationResult.List, true);
                    mList = DriverWrapper.LatestRemoteOperationResult.List;
                    mIndexVersion = mListWorker.IndexVersion;
                    mOperationStatusMonitor.SetResultList(this.CurrentOperation.OperationId, DriverWrapper.LatestRemoteOperationResult.List);

                    mOperationStatusMonitor.SetIndexVersion(this.CurrentOperation.OperationId, mListWorker.IndexVersion);
                    mOperationStatusMonitor.SetIndexId(this.CurrentOperation.OperationId, mListWorker.IndexId);
                    mGroups = mListWorker.Groups;
                }
                else
                {
                    // The worker's list is reported even when r is false; only success updates the
                    // driver state and the monitor.
                    result = new OperationEventArgs(mListWorker.List, r);

                    if (r)
                    {
                        RemoteIndexDriver.UpdateDataModelListStatus(mListWorker.List, mUserLocalList);

                        // A successful remote or box listing is cached in DriverWrapper so that a
                        // later run whose index ids match can reuse it.
                        if (mSourceType == SourceTypeEnum.Ftp || mSourceType == SourceTypeEnum.Http || mSourceType == SourceTypeEnum.Https || mSourceType == SourceTypeEnum.Box)
                        {
                            LatestRemoteOperationResult opResult = new LatestRemoteOperationResult
                            {
                                List = mListWorker.List,
                                IndexVersion = mListWorker.IndexVersion,
                                IndexId = mListWorker.IndexId
                            };

                            DriverWrapper.LatestRemoteOperationResult = opResult;
                        }

                        mList = mListWorker.List;
                        mIndexVersion = mListWorker.IndexVersion;
                        mOperationStatusMonitor.SetResultList(this.CurrentOperation.OperationId, mListWorker.List);

                        mOperationStatusMonitor.SetIndexVersion(this.CurrentOperation.OperationId, mListWorker.IndexVersion);
                        mOperationStatusMonitor.SetIndexId(this.CurrentOperation.OperationId, mListWorker.IndexId);

                        mGroups = mListWorker.Groups;
                    }
                    else if (IsCheckingVersionRequired == true)
                    {
                        IsIndexVersionNotCompatibile = mListWorker.IsIndexVersionNotCompatibile;                        
                    }
                }
            }
            finally
            {
                // Runs after every return above. Subscribers get the result before the worker is
                // disposed and the field is set to null, so they can still read mListWorker.
                if (null != Listed)
                {
                    Listed(this, result);
                }
                if (mListWorker != null)
                {
                    mListWorker.Dispose();
                    mListWorker = null;
                }

                // The final progress is forced to 100 only for operations whose EndProgress is
                // 100; others keep the worker's last reported value.
                if (CurrentOperation.EndProgress == 100)
                {
                    mOperationStatusMonitor.SetProgress(this.CurrentOperation.OperationId, 100);
                }
            }
        }

        /// <summary>
        /// Handles RunWorkerCompleted event of DownloadWorker
        /// </summary>
        /// <param name="sender">Sender object</param>
        /// <param name="e">Arguments</param>
        void OnDownloadRunWorkerCompleted(object sender, RunWorkerCompletedEventArgs e)
        {
            // Follows the same sequence as the list handler (cancelled, then error, then bool
            // result) but changes no driver state; it only reports the download worker's List.
            OperationEventArgs result = null;
            try
            {
                if (e.Cancelled)
                {
                    result = new OperationEventArgs(null, false, true);
                    return;
                }

                if (e.Error != null)
                {
                    result = new OperationEventArgs(e.Error, false);
                    return;
                }

                bool r = false;
                try
                {
                    r = (bool) e.Result;
                }
                catch (Exception ex)
                {
                    TORVATRALog.Debug("Bool is expected as a result of worker");
                    TORVATRALog.Debug(ex.ToString());
                    result = new OperationEventArgs(ex, false);
                    return;
                }

                // Success and failure both report the worker's List, with r as the outcome flag.
                result = new OperationEventArgs(mDownloadWorker.List, r);
            }
            finally
            {
                if (EndDownloadEvent != null)
                {
                    EndDownloadEvent(this, result);
                }

                if (mDownloadWorker != null)
                {
                    mDownloadWorker.Dispose();
                    mDownloadWorker = null;
                }

                // Completes the progress bar only when this operation is meant to end at 100.
                if (CurrentOperation.EndProgress == 100)
                {
                    mOperationStatusMonitor.SetProgress(this.CurrentOperation.OperationId, 100);
                }
            }
        }

        /// <summary>
        /// Handles RunWorkerCompleted event of ReadCDMWorker
        /// </summary>
        /// <param name="sender">Sender object</param>
        /// <param name="e">Arguments</param>
        void OnReadCDMRunWorkerCompleted(object sender, RunWorkerCompletedEventArgs e)
        {
            // Follows the same cancelled, error and bool sequence. On success it refreshes the
            // list, groups, user comment and index version from the compressed-data read.
            OperationEventArgs result = null;
            try
            {
                if (e.Cancelled)
                {
                    result = new OperationEventArgs(null, false, true);
                    return;
                }

                if (e.Error != null)
                {
                    result = new OperationEventArgs(e.Error, false);
                    return;
                }

                bool r = false;
                try
                {
                    r = (bool) e.Result;
                }
                catch (Exception ex)
                {
                    TORVATRALog.Debug("Bool is expected as a result of worker");
                    TORVATRALog.Debug(ex.ToString());
                    result = new OperationEventArgs(ex, false);
                    return;
                }

                // Guards against a null worker before building the result; if it is null, result
                // stays null and EndReadCDMEvent gets null arguments.
                if (mReadCDMWorker != null)
                {
                    result = new OperationEventArgs(mReadCDMWorker.List, r);

                    if (r)
                    {
                        // Marks the statuses in the read list against the caller's local list
                        // before storing it as the driver's list.
                        RemoteIndexDriver.UpdateDataModelListStatus(mReadCDMWorker.List, mUserLocalList);
                        mList = mReadCDMWorker.List;
                        mGroups = mReadCDMWorker.Groups;
                        mUserComment = mReadCDMWorker.UserComment;
                        mIndexVersion = mReadCDMWorker.IndexVersion;
                        mOperationStatusMonitor.SetIndexVersion(this.CurrentOperation.OperationId, mReadCDMWorker.IndexVersion);
                        // Unlike the list handler, this does not call SetResultList, and it
                        // records the fixed index id string "next" instead of an id from the
                        // worker.
                        mOperationStatusMonitor.SetIndexId(this.CurrentOperation.OperationId, "next");
                    }
                }
            }
            finally
            {
                if (EndReadCDMEvent != null)
                {
                    EndReadCDMEvent(this, result);
                }
                if (mReadCDMWorker != null)
                {
                    mReadCDMWorker.Dispose();
                    mReadCDMWorker = null;
                }

                if (CurrentOperation.EndProgress == 100)
                {
                    mOperationStatusMonitor.SetProgress(this.CurrentOperation.OperationId, 100);
                }
            }
        }

        /// <summary>
        /// Handles RunWorkerCompleted event of InstallWorker
        /// </summary>
        /// <param name="sender">Sender object</param>
        /// <param name="e">Arguments</param>
        void OnInstallRunWorkerCompleted(object sender, RunWorkerCompletedEventArgs e)
        {
            // Follows the same cancelled, error and bool sequence as the download handler. It
            // reports the install worker's List, and clearing the field afterwards makes
            // InstallWorkerFinished true.
            OperationEventArgs result = null;
            try
            {
                if (e.Cancelled)
                {
                    result = new OperationEventArgs(null, false, true);
                    return;
                }

                if (e.Error != null)
                {
                    result = new OperationEventArgs(e.Error, false);
                    return;
                }

                bool r = false;
                try
                {
                    r = (bool) e.Result;
                }
                catch (Exception ex)
                {
                    TORVATRALog.Debug("Bool is expected as a result of worker");
                    TORVATRALog.Debug(ex.ToString());
                    result = new OperationEventArgs(ex, false);
                    return;
                }

                result = new OperationEventArgs(mInstallWorker.List, r);
            }
            finally
            {
                // Subscribers to EndInstallEvent still see InstallWorkerFinished as false, because
                // the field is cleared only after the event.
                if (EndInstallEvent != null)
                {
                    EndInstallEvent(this, result);
                }

                if (mInstallWorker != null)
                {
                    mInstallWorker.Dispose();
                    mInstallWorker = null;
                }

                if (CurrentOperation.EndProgress == 100)
                {
                    mOperationStatusMonitor.SetProgress(this.CurrentOperation.OperationId, 100);
                }
            }
        }

        /// <summary>
        /// OnCheckWorker_RunWorkerCompleted
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void OnCheckWorker_RunWorkerCompleted(object sender, RunWorkerCompletedEventArgs e)
        {
            // Follows the same sequence, but the result carries IsSourceExist instead of a list,
            // and the finally block does not push progress to the monitor.
            OperationEventArgs result = null;
            try
            {
                if (e.Cancelled)
                {
                    result = new OperationEventArgs(null, false, true);
                    return;
                }

                if (e.Error != null)
                {
                    result = new OperationEventArgs(e.Error, false);
                    return;
                }

                bool r = false;
                try
                {
                    r = (bool) e.Result;
                }
                catch (Exception ex)
                {
                    TORVATRALog.Debug("Bool is expected as a result of worker");
                    TORVATRALog.Debug(ex.ToString());
                    result = new OperationEventArgs(ex, false);
                    return;
                }

                result = new OperationEventArgs(mCheckWorker.IsSourceExist, r);
            }
            finally
            {
                if (EndCheckSourceEvent != null)
                {
                    EndCheckSourceEvent(this, result);
                }

                if (mCheckWorker != null)
                {
                    mCheckWorker.Dispose();
                    mCheckWorker = null;
                }
            }
        }

        /// <summary>
        /// Handles ProgressChanged event of any worker
        /// </summary>
        /// <param name="sender">Sender object</param>
        /// <param name="e">Arguments</param>
        void OnAnyWorkerProgressChange(object sender, ProgressChangedEventArgs e)
        {
            // Shared by every worker kind. Progress and the worker's UserState, wrapped as a
            // message of normal importance, are filed under the current operation's id.
            mOperationStatusMonitor.SetProgress(this.CurrentOperation.OperationId, e.ProgressPercentage);
            ServiceMessage sm = new ServiceMessage(e.UserState, ServiceMessageImportance.Normal);
            mOperationStatusMonitor.AddMessage(this.CurrentOperation.OperationId, sm);
        }

        /// <summary>
        /// Dispose
        /// </summary>
        public void Dispose()
        {
            // Suppresses finalization after releasing the workers.
            Dispose(true);
            GC.SuppressFinalize(this);
        }

        /// <summary>
        /// Dispose
        /// </summary>
        /// <param name="disposing"></param>
        protected virtual void Dispose(bool disposing)
        {
            // Disposes the read, list, download and install workers that exist but leaves the
            // fields set. The check worker is not handled here.
            if (disposing)
            {
                if (mReadCDMWorker != null)
                {
                    mReadCDMWorker.Dispose();
                }

                if (mListWorker != null)
                {
                    mListWorker.Dispose();
                }

                if (mDownloadWorker != null)
                {
                    mDownloadWorker.Dispose();
                }

                if (mInstallWorker != null)
                {
                    mInstallWorker.Dispose();
                }
            }
        }

        /// <summary>
        /// Cancel
        /// </summary>
        public void Cancel()
        {
            // Checks list, then download, then install, then read, and cancels only the first busy
            // worker it finds. The check worker is never cancelled here.
            if (mListWorker != null && mListWorker.IsBusy)
            {
                mListWorker.Cancel();
                return;
            }

            if (mDownloadWorker != null && mDownloadWorker.IsBusy)
            {
                mDownloadWorker.Cancel();
                return;
            }

            if (mInstallWorker != null && mInstallWorker.IsBusy)
            {
                mInstallWorker.Cancel();
                return;
            }

            if (mReadCDMWorker != null && mReadCDMWorker.IsBusy)
            {
                mReadCDMWorker.Cancel();
            }
        }

        #endregion Public Methods
    }
}
