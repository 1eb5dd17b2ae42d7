/*
 * Acts as the wizard's model: it wraps the shared TORVATRAOperations object, holds the folder,
 * file indexer and user driver initializers whose paths the presenter sets, and starts the
 * asynchronous list, index, install, uninstall, template and CDM operations. Each Start method
 * records in mListLocation which list the coming completion should fill.
 * OnOperationEndEventHandler then copies the matching result into ImportList, SourceList or the
 * user list before re-raising OperationEnd, and progress events are relayed as ProgressChanged or
 * ProgressMaxChanged. Methods with a checkAccess flag report through out parameters the operation
 * started now and the one to run next. For remote paths they first run only an access check, so
 * the caller must later call the matching parameterless overload to start the real work.
 */
using Melrovex.Common;
using Melrovex.Globalization;
using TORVATRA.Driver;
using TORVATRA.Driver.Common;
using TORVATRA.Driver.Drivers;
using TORVATRA.Driver.Interface;
using TORVATRA.Driver.ServiceClasses;
using TORVATRA.Helpers;
using TORVATRA.Logger;
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Globalization;

namespace TORVATRA.MVP
{

    /// <summary>
    /// Singleton class that holds the Model of the application (MVP)
    /// </summary>
    sealed internal class TORVATRAModel : IDisposable
    {        
        //singleton instance
        private static TORVATRAModel mInstance;
        //torvatra logic instance
        private TORVATRAOperations mTORVATRAOperations;
        /// <summary>
        /// Says which list the next OperationEnded fills: Import, Local or Source; None leaves
        /// every list as it is. Each Start method sets it, so its value at completion time reflects
        /// the most recent Start call.
        /// </summary>
        private DataModelListLocation mListLocation;
        /// <summary>
        /// Filled when a CDM read completes (Import), and replaced by an empty list when a folder
        /// listing completes (Source), so only one of ImportList and SourceList holds models at a
        /// time.
        /// </summary>
        public List<IElement> ImportList { get; private set; }
        public List<IElement> UserList
        { 
            get 
            {
                // The constructor sets mUserList to an empty list, so the fallback to
                // GetLocalModelsList is reached only if a Local completion stores null.
                return mUserList ?? mTORVATRAOperations.GetLocalModelsList();
            }
        }
        private List<IElement> mUserList;
        /// <summary>
        /// Filled when a folder listing completes, and emptied when a CDM read completes.
        /// </summary>
        public List<IElement> SourceList { get; private set; }
        /// <summary>
        /// Lock object for the double-checked creation in Instance.
        /// </summary>
        private static Object mLockInstance = new Object();

        /// <summary>
        /// Raised only for progress messages that are not of type int, and only when both
        /// ProgressChanged and ProgressMaxChanged have subscribers.
        /// </summary>
        public event EventHandler<ProgressChangedEventArgs> ProgressChanged;
        /// <summary>
        /// Carries the new progress maximum parsed from a ServiceMessage whose ObjectType is int.
        /// </summary>
        public event EventHandler<EventArg<int>> ProgressMaxChanged;
        /// <summary>
        /// Re-raised after the completed operation's results have been copied into the lists.
        /// </summary>
        public event EventHandler<OperationCompletedEventArgs> OperationEnd;

        //drivers' initializers
        private FileIndexerInitializer mFileIndexerInitializer;
        /// <summary>
        /// Its LocalPath is shared by FolderDriverPath and ImportPath, so setting either property
        /// changes what the other returns, and it is also the path that listing and listing
        /// credentials use.
        /// </summary>
        private FolderDriverInitializer mFolderDriverInitializer;
        private UserDriverInitializer mUserDriverInitializer;

        //type of source
        private SourceTypeEnum mSource;

        #region Folder driver properties
        /// <summary>
        /// Refreshed from the operations object only when a CDM read completes.
        /// </summary>
        public string FolderDriverIndexVersion
        {
            get
            {
                return mFolderDriverInitializer.IndexVersion;
            }
        }

        /// <summary>
        /// Holds whatever GetCurrentFolderDriverDescriptionVersion last copied in.
        /// </summary>
        public string FolderDriverDescriptionVersion
        {
            get
            {
                return mFolderDriverInitializer.DescriptionVersion;
            }
        }

        /// <summary>
        /// Holds whatever GetCurrentFolderDriverUserComment last copied in.
        /// </summary>
        public string FolderDriverUserComment
        {
            get
            {
                return mFolderDriverInitializer.UserComment;
            }
        }

        /// <summary>
        /// Sets/Gets local path for the Folder driver
        /// </summary>
        public string FolderDriverPath
        {
            get
            {
                if (mFolderDriverInitializer != null)
                    return mFolderDriverInitializer.LocalPath;
                else
                    return string.Empty;
            }
            set
            {
                // With no server description, the value is logged as a directory. Otherwise the
                // server name is logged and also handed to the static
                // FtpHttpStream.ServerDescription, so ServerDescription must be set before this
                // path for the stream to see it.
                if (String.IsNullOrEmpty(ServerDescription))
                {
                    TORVATRALog.Info(String.Format("{0}: {1}", LanguageResources.GetString("Directory"), value));
                }
                else
                {
                    TORVATRALog.Info(String.Format("{0}: {1}", LanguageResources.GetString("ServerName"), ServerDescription));
                    FtpHttpStream.ServerDescription = ServerDescription;
                }
                // The setter does not check for null, because the constructor always creates the
                // initializer.
                mFolderDriverInitializer.LocalPath = value;
            }
        }

        /// <summary>
        /// Starts empty, so FolderDriverPath logs the path as a directory until a description is
        /// set.
        /// </summary>
        private string mServerDescription = string.Empty;
        public string ServerDescription
        {
            get 
            { 
                return mServerDescription; 
            }
            set 
            { 
                mServerDescription = value; 
            }
        }

        #endregion

        #region Source
        /// <summary>
        /// Stored only; no member of this class reads mSource.
        /// </summary>
        public SourceTypeEnum Source
        {
            set
            {
                mSource = value;
            }
            get
            {
                return mSource;
            }
        }
        #endregion

        #region File indexer public properties
        /// <summary>
        /// Location is read by both indexing methods and by StartSetServiceCredentialsForIndexing.
        /// </summary>
        public string FileIndexerPath
        {
            get
            {
                if (mFileIndexerInitializer != null)
                    return mFileIndexerInitializer.Location;
                else
                    return string.Empty;
            }
            set
            {
                mFileIndexerInitializer.Location = value;
            }
        }
        #endregion

        #region Import public drivers properties
        /// <summary>
        /// Sets/Gets the import source for importing, could be a .cdm file, either from a folder or from collaboration
        /// </summary>
        public string ImportPath
        {
            // Writes the same LocalPath as FolderDriverPath, but without logging and without
            // updating FtpHttpStream.
            set
            {
                mFolderDriverInitializer.LocalPath = value;
            }
            get
            {
                if (mFolderDriverInitializer != null)
                    return mFolderDriverInitializer.LocalPath;
                else
                    return string.Empty;
            }
        }
        #endregion

        #region Export driver properties
        /// <summary>
        /// Gets the export path
        /// </summary>
        public string UserDriverPath
        {
            get
            {
                // Read without a null check; the constructor always creates the initializer.
                return mUserDriverInitializer.LocalPath;
            }
        }
        #endregion

        #region General properties
        /// <summary>
        /// Get the Istance of the model
        /// </summary>
        /// <returns>returns the singleton with TORVATRA Model logic instance</returns>
        public static TORVATRAModel Instance()
        {
            // Double-checked lock so only one model is built. The constructor subscribes to the
            // shared TORVATRAOperations events, and a second instance would handle every event twice.
            if (mInstance == null)
            {
                lock (mLockInstance)
                {
                    if (mInstance == null)
                    {
                        mInstance = new TORVATRAModel();
                    }
                }
            }
            return mInstance;
        }

        /// <summary>
        /// Passes through the static relative index folder of FileIndexer; it does not depend on
        /// any path set on this model.
        /// </summary>
        public string DefaultIndexFolder
        {
            get
            {
                return FileIndexer.IndexFolderRelativePath;
            }
        }
        #endregion

        #region Constructor
        private TORVATRAModel()
        {
            // TORVATRAOperations is itself a shared instance. Its events outlive this model because
            // Dispose does not unsubscribe.
            mTORVATRAOperations = TORVATRAOperations.Instance();

            // Every completion and progress report of the shared operations object reaches this
            // model through these two handlers.
            mTORVATRAOperations.ProgressChanged += OnProgressChangedEventHandler;
            mTORVATRAOperations.OperationEnded += OnOperationEndEventHandler;
            mFileIndexerInitializer = new FileIndexerInitializer();
            mFolderDriverInitializer = new FolderDriverInitializer();
            mUserDriverInitializer = new UserDriverInitializer();

            // All three lists start empty, so readers never get null before the first operation
            // completes.
            SourceList = new List<IElement>();
            ImportList = new List<IElement>();
            mUserList = new List<IElement>();
        }
        #endregion

        #region UserDriver
        /// <summary>
        /// Starts listing local data models
        /// </summary>
        public void StartListUserDriver()
        {
            // Local makes the completion store GetLocalModelList in mUserList.
            mTORVATRAOperations.StartListUserDriver();
            mListLocation = DataModelListLocation.Local;
        }
        #endregion

        #region FolderDriver
        /// <summary>
        /// Verifies if may access to path before start listing models
        /// </summary>
        public void StartListFolderDriver(bool checkAccess, out TORVATRAWizardPresenter.TORVATRAOperation actualOperation, out TORVATRAWizardPresenter.TORVATRAOperation nextOperation)
        {
            // Reset first so that, if only an access check is started, its completion leaves every
            // list untouched. The later parameterless call sets Source.
            mListLocation = DataModelListLocation.None;
            if (checkAccess)
            {
                CompareInfo compareInfo = CultureInfo.InvariantCulture.CompareInfo;

                if (compareInfo.IsPrefix(mFolderDriverInitializer.LocalPath, "http://") ||
                    compareInfo.IsPrefix(mFolderDriverInitializer.LocalPath, "ftp://") ||
                    compareInfo.IsPrefix(mFolderDriverInitializer.LocalPath, "https://") ||
                    compareInfo.IsPrefix(mFolderDriverInitializer.LocalPath, "box://"))
                {

                    actualOperation = TORVATRAWizardPresenter.TORVATRAOperation.CheckAccess;
                    nextOperation = TORVATRAWizardPresenter.TORVATRAOperation.List;

                    mTORVATRAOperations.CheckAccessToRemotePath(mFolderDriverInitializer.LocalPath, TORVATRA.Driver.Common.TORVATRAAuth.AuthObject);
                    return;
                }
                else if (TORVATRA.Driver.Common.Pathing.CheckIfRemotePath(mFolderDriverInitializer.LocalPath))
                {
                    actualOperation = TORVATRAWizardPresenter.TORVATRAOperation.CheckAccess;
                    nextOperation = TORVATRAWizardPresenter.TORVATRAOperation.List;

                    string rootPath = TORVATRA.Driver.Common.Pathing.GetRootUNCPath(mFolderDriverInitializer.LocalPath);
                    mTORVATRAOperations.CheckAccessToRemotePath(rootPath);
                    return;
                }
                else
                {
                    // Plain local paths need no access check, so listing starts now and nothing
                    // follows.
                    actualOperation = TORVATRAWizardPresenter.TORVATRAOperation.List;
                    nextOperation = TORVATRAWizardPresenter.TORVATRAOperation.None;

                    StartListFolderDriver();
                    return;
                }
            }
            else
            {
                // With checkAccess false, every path type lists directly, including remote ones.
                actualOperation = TORVATRAWizardPresenter.TORVATRAOperation.List;
                nextOperation = TORVATRAWizardPresenter.TORVATRAOperation.None;

                StartListFolderDriver();
                return;
            }
        }

        /// <summary>
        /// Start listing the data models from a folder
        /// </summary>
        public void StartListFolderDriver()
        {
            // Remote paths are converted with GetUNCPath before listing; other paths are passed
            // unchanged.
            if (TORVATRA.Driver.Common.Pathing.CheckIfRemotePath(mFolderDriverInitializer.LocalPath))
                mTORVATRAOperations.StartListFolderDriver(TORVATRA.Driver.Common.Pathing.GetUNCPath(mFolderDriverInitializer.LocalPath));
            else
                mTORVATRAOperations.StartListFolderDriver(mFolderDriverInitializer.LocalPath);
            // Source makes the completion fill SourceList and empty ImportList.
            mListLocation = DataModelListLocation.Source;
        }

        #endregion

        #region FileIndexer
        /// <summary>
        /// Verifies if the user has the rigth to access the path before indexing a folder or a remote path
        /// </summary>
        /// <param name="checkAccess">Flag to check if wants to check access for access for indexing</param>
        public void StartIndexRemoteDataModels(bool checkAccess, out TORVATRAWizardPresenter.TORVATRAOperation actualOperation, out TORVATRAWizardPresenter.TORVATRAOperation nextOperation)
        {
            mListLocation = DataModelListLocation.None;
            // Indexing has no URL branch: only paths that CheckIfRemotePath accepts get an access
            // check, on their root UNC path.
            if (checkAccess && TORVATRA.Driver.Common.Pathing.CheckIfRemotePath(mFileIndexerInitializer.Location))
            {
                actualOperation = TORVATRAWizardPresenter.TORVATRAOperation.CheckAccess;
                nextOperation = TORVATRAWizardPresenter.TORVATRAOperation.Index;
                string rootUNCPath = TORVATRA.Driver.Common.Pathing.GetRootUNCPath(mFileIndexerInitializer.Location);
                mTORVATRAOperations.CheckAccessToRemotePath(rootUNCPath);
                return;
            }
            else
            {
                // Local paths, or any path when checkAccess is false, start indexing at once, with
                // no follow-up operation.
                actualOperation = TORVATRAWizardPresenter.TORVATRAOperation.Index;
                nextOperation = TORVATRAWizardPresenter.TORVATRAOperation.None;

                StartIndexRemoteDataModels();
                return;
            }            
        }

        /// <summary>
        /// Starts index the remote data models
        /// </summary>
        public void StartIndexRemoteDataModels()
        {
            // Same conversion as StartListFolderDriver, applied to the file indexer location.
            if (TORVATRA.Driver.Common.Pathing.CheckIfRemotePath(mFileIndexerInitializer.Location))
                mTORVATRAOperations.StartIndexRemoteDataModels(TORVATRA.Driver.Common.Pathing.GetUNCPath(mFileIndexerInitializer.Location));
            else
                mTORVATRAOperations.StartIndexRemoteDataModels(mFileIndexerInitializer.Location);
            // None: an indexing completion changes no list; only OperationEnd is raised.
            mListLocation = DataModelListLocation.None;
        }
        #endregion

        #region Indexing Local Data Models(UserDriver + FolderDriver)
        public void StartIndexingLocalDataModels()
        {
            // Local so the completion refreshes the user list with the new index state.
            mTORVATRAOperations.StartIndexLocalDataModels();
            mListLocation = DataModelListLocation.Local;
        }
        #endregion

        #region UninstallUserDriver

        public void StartUninstallUserDriver(List<IModelFile> elementsToUninstall, List<IModelFile> elementsToDependencyCheck)
        {
            // The lists are not refreshed after uninstalling; the caller has to start a new
            // listing to see the change.
            mTORVATRAOperations.StartUninstallUserDriver(elementsToUninstall, elementsToDependencyCheck);
            mListLocation = DataModelListLocation.None;
        }
        #endregion

        #region CreateUserDriverTemplate

        public void StartCreateDMsTemplateUserDriver(List<IModelFile> elementsToSaveAsTemplate, SourceData sourceData)
        {
            // Set before the start call, unlike most other Start methods, where it is set after.
            mListLocation = DataModelListLocation.None;
            mTORVATRAOperations.StartCreateDMsTemplateUserDriver(elementsToSaveAsTemplate, sourceData);
        }
        #endregion

        #region InstallFromTemplateUserDriver

        public void StartInstallDataModelsFromTemplate(string templateName, out TORVATRAWizardPresenter.TORVATRAOperation actualOperation, out TORVATRAWizardPresenter.TORVATRAOperation nextOperation)
        {

            // The template's stored credentials decide the path. A null result or an empty path
            // skips any check and installs at once.
            RemoteCredential remoteCredentials = mTORVATRAOperations.GetRemoteCredentialsForTemplate(templateName);
            mListLocation = DataModelListLocation.None;
            if (remoteCredentials != null && !string.IsNullOrEmpty(remoteCredentials.Path))
            {
                CompareInfo compareInfo = CultureInfo.InvariantCulture.CompareInfo;

                if (compareInfo.IsPrefix(remoteCredentials.Path, "http://") ||
                    compareInfo.IsPrefix(remoteCredentials.Path, "ftp://") ||
                    compareInfo.IsPrefix(remoteCredentials.Path, "https://"))
                {

                    actualOperation = TORVATRAWizardPresenter.TORVATRAOperation.CheckAccess;
                    nextOperation = TORVATRAWizardPresenter.TORVATRAOperation.Install;

                    // The template's own credentials are used, not the shared TORVATRAAuth object.
                    mTORVATRAOperations.CheckAccessToRemotePath(remoteCredentials.Path, remoteCredentials.AuthObject);
                    return;
                }
                else if (TORVATRA.Driver.Common.Pathing.CheckIfRemotePath(remoteCredentials.Path))
                {
                    // Network template paths are checked at their root UNC path without the
                    // template's auth object.
                    actualOperation = TORVATRAWizardPresenter.TORVATRAOperation.CheckAccess;
                    nextOperation = TORVATRAWizardPresenter.TORVATRAOperation.Install;

                    string rootPath = TORVATRA.Driver.Common.Pathing.GetRootUNCPath(remoteCredentials.Path);
                    mTORVATRAOperations.CheckAccessToRemotePath(rootPath);
                    return;
                }
                else
                {
                    // A local template path installs directly with no follow-up operation.
                    actualOperation = TORVATRAWizardPresenter.TORVATRAOperation.Install;
                    nextOperation = TORVATRAWizardPresenter.TORVATRAOperation.None;

                    StartInstallDataModelsFromTemplate(templateName);
                    return;
                }
            }
            else
            {
                actualOperation = TORVATRAWizardPresenter.TORVATRAOperation.Install;
                nextOperation = TORVATRAWizardPresenter.TORVATRAOperation.None;

                StartInstallDataModelsFromTemplate(templateName);
                return;
            }
        }

        /// <summary>
        /// Second step after a successful check, or the only step for local templates; it leaves
        /// the lists unchanged at completion.
        /// </summary>
        public void StartInstallDataModelsFromTemplate(string templateName)
        {
            mTORVATRAOperations.StartInstallDataModelsFromTemplate(templateName);
            mListLocation = DataModelListLocation.None;
        }

        /// <summary>
        /// Passes straight through to the operations object.
        /// </summary>
        public string GetDMsTemplatePhisicalName()
        {
            return mTORVATRAOperations.GetDMsTemplatePhisicalName();
        }
        #endregion

        #region InstallFolderDriver        
        public void StartInstallFolderDriver(List<IModelFile> elementsToInstall, string mcdFileName)
        {
            // A null or empty mcdFileName skips the remote test and is passed unchanged; remote
            // names are converted to their UNC form.
            if (!string.IsNullOrEmpty(mcdFileName) && TORVATRA.Driver.Common.Pathing.CheckIfRemotePath(mcdFileName))
                mTORVATRAOperations.StartInstallFolderDriver(elementsToInstall, TORVATRA.Driver.Common.Pathing.GetUNCPath(mcdFileName));
            else
                mTORVATRAOperations.StartInstallFolderDriver(elementsToInstall, mcdFileName);
            mListLocation = DataModelListLocation.None;
        }
        #endregion

        #region CreateCDMTemplate

        /// <summary>
        /// Same check-then-continue pattern: for a remote target with checkAccess set, only the
        /// root UNC path is checked, and CreateCDM is reported as the next step.
        /// </summary>
        public void StartCreateCDMUserDriver(List<IModelFile> elements, string CDMFilePath, bool compatibleWithV32, bool checkAccess, out TORVATRAWizardPresenter.TORVATRAOperation mActualOperation, out TORVATRAWizardPresenter.TORVATRAOperation mNextOperation)
        {
            mListLocation = DataModelListLocation.None;
            if (checkAccess && TORVATRA.Driver.Common.Pathing.CheckIfRemotePath(CDMFilePath))
            {
                mActualOperation = TORVATRAWizardPresenter.TORVATRAOperation.CheckAccess;
                mNextOperation = TORVATRAWizardPresenter.TORVATRAOperation.CreateCDM;
                string rootUNCPath = TORVATRA.Driver.Common.Pathing.GetRootUNCPath(CDMFilePath);
                mTORVATRAOperations.CheckAccessToRemotePath(rootUNCPath);
                return;
            }
            else
            {
                // Local targets, or any target when checkAccess is false, create the CDM at once.
                mActualOperation = TORVATRAWizardPresenter.TORVATRAOperation.CreateCDM;
                mNextOperation = TORVATRAWizardPresenter.TORVATRAOperation.None;
                StartCreateCDMUserDriver(elements, CDMFilePath, compatibleWithV32);
                mListLocation = DataModelListLocation.None;
            }
        }

        public void StartCreateCDMUserDriver(List<IModelFile> elements, string CDMFilePath, bool compatibleWithV32)
        {
            // Null or empty paths skip the remote test and go through unchanged; remote paths are
            // converted with GetUNCPath.
            if (!string.IsNullOrEmpty(CDMFilePath) && TORVATRA.Driver.Common.Pathing.CheckIfRemotePath(CDMFilePath))
                mTORVATRAOperations.StartCreateCDMUserDriver(elements, TORVATRA.Driver.Common.Pathing.GetUNCPath(CDMFilePath), compatibleWithV32);
            else
                mTORVATRAOperations.StartCreateCDMUserDriver(elements, CDMFilePath, compatibleWithV32);
            mListLocation = DataModelListLocation.None;
        }
        #endregion

        #region ReadCDMTemplate
        /// <summary>
        /// For remote files with checkAccess set, only the root UNC path is checked now, with
        /// ReadCDM reported as next; otherwise the read starts directly.
        /// </summary>
        public void StartReadCDMFolderDriver(string CDMFilePath, bool checkAccess, out TORVATRAWizardPresenter.TORVATRAOperation mActualOperation, out TORVATRAWizardPresenter.TORVATRAOperation mNextOperation)
        {
            mListLocation = DataModelListLocation.None;
            if (checkAccess && TORVATRA.Driver.Common.Pathing.CheckIfRemotePath(CDMFilePath))
            {
                mActualOperation = TORVATRAWizardPresenter.TORVATRAOperation.CheckAccess;
                mNextOperation = TORVATRAWizardPresenter.TORVATRAOperation.ReadCDM;
                string rootUNCPath = TORVATRA.Driver.Common.Pathing.GetRootUNCPath(CDMFilePath);
                mTORVATRAOperations.CheckAccessToRemotePath(rootUNCPath);
                return;
            }
            else
            {
                mActualOperation = TORVATRAWizardPresenter.TORVATRAOperation.ReadCDM;
                mNextOperation = TORVATRAWizardPresenter.TORVATRAOperation.None;

                StartReadCDMFolderDriver(CDMFilePath);
                return;
            }
        }

        public void StartReadCDMFolderDriver(string CDMFilePath)
        {
            // Unlike StartCreateCDMUserDriver, this tests the path without first checking for null
            // or empty.
            if (TORVATRA.Driver.Common.Pathing.CheckIfRemotePath(CDMFilePath))
                mTORVATRAOperations.StartReadCDMFolderDriver(TORVATRA.Driver.Common.Pathing.GetUNCPath(CDMFilePath));
            else
                mTORVATRAOperations.StartReadCDMFolderDriver(CDMFilePath);
            // Import makes the completion store the index version in the folder initializer, fill
            // ImportList and empty SourceList.
            mListLocation = DataModelListLocation.Import;
        }

        /// <summary>
        /// Returns nothing: it copies the operations object's current comment into the initializer,
        /// where FolderDriverUserComment reads it.
        /// </summary>
        public void GetCurrentFolderDriverUserComment()
        {
            mFolderDriverInitializer.UserComment = mTORVATRAOperations.GetCurrentFolderDriverUserComment();
        }

        /// <summary>
        /// Same pattern for the description version read by FolderDriverDescriptionVersion.
        /// </summary>
        public void GetCurrentFolderDriverDescriptionVersion()
        {
            mFolderDriverInitializer.DescriptionVersion = mTORVATRAOperations.GetCurrentFolderDriverDescriptionVersion();
        }

        /// <summary>
        /// Gives the result the operations object holds for its access check, which tells the
        /// caller whether to go on to the next operation.
        /// </summary>
        public bool GetAccessResultByOperationId()
        {
            return mTORVATRAOperations.GetAccessResultByOperationId();
        }

        #endregion
        #region Common

        /// <summary>
        /// URLs are registered under their full path, and any other path under its root UNC path.
        /// These are the same forms the access checks in this class pass for http, ftp and https
        /// URLs and for network paths.
        /// </summary>
        public void StartSetServiceCredentials(RemoteCredential credential, string path)
        {
            CompareInfo compareInfo = CultureInfo.InvariantCulture.CompareInfo;

            if (compareInfo.IsPrefix(path, "http://") ||
                compareInfo.IsPrefix(path, "ftp://") ||
                compareInfo.IsPrefix(path, "https://"))
            {
                mTORVATRAOperations.StartSetServiceCredentials(credential, path);

                return;
            }
            else
            {
                string rootUNCPath = TORVATRA.Driver.Common.Pathing.GetRootUNCPath(path);
                mTORVATRAOperations.StartSetServiceCredentials(credential, rootUNCPath);
            }            
        }
       
        /// <summary>
        /// Same split as StartSetServiceCredentials, applied to the folder driver's LocalPath.
        /// </summary>
        public void StartSetServiceCredentialsForListing(RemoteCredential credential)
        {
            CompareInfo compareInfo = CultureInfo.InvariantCulture.CompareInfo;

            if (compareInfo.IsPrefix(mFolderDriverInitializer.LocalPath, "http://") ||
                compareInfo.IsPrefix(mFolderDriverInitializer.LocalPath, "ftp://") ||
                compareInfo.IsPrefix(mFolderDriverInitializer.LocalPath, "https://"))
            {
                mTORVATRAOperations.StartSetServiceCredentials(credential, mFolderDriverInitializer.LocalPath);

                return;
            }
            else
            {
                string rootUNCPath = TORVATRA.Driver.Common.Pathing.GetRootUNCPath(mFolderDriverInitializer.LocalPath);
                mTORVATRAOperations.StartSetServiceCredentials(credential, rootUNCPath);
            }
        }

        /// <summary>
        /// Indexing credentials are always keyed by the root UNC path of the indexer location,
        /// matching the indexing access check.
        /// </summary>
        public void StartSetServiceCredentialsForIndexing(RemoteCredential credential)
        {
            string rootUNCPath = TORVATRA.Driver.Common.Pathing.GetRootUNCPath(mFileIndexerInitializer.Location);
            mTORVATRAOperations.StartSetServiceCredentials(credential, rootUNCPath);
        }

        /// <summary>
        /// Returns null when the operations object reports no running operation id; otherwise
        /// returns the type of that operation.
        /// </summary>
        public OperationType? GetRunningOperationType()
        {
            string opId = mTORVATRAOperations.GetRunningOperationId();
            if (opId != null)
                return mTORVATRAOperations.GetOperationType(opId);
            else
                return null;
            
        }

        public string GetRunningOperationId()
        {
            return mTORVATRAOperations.GetRunningOperationId();
        }

        public string GetRunningOperationTypeMessage(string operationId)
        {
            return mTORVATRAOperations.GetOperationTypeMessage(operationId);
        }

        /// <summary>
        /// Progress is looked up by operation id, so a caller usually gets the id from
        /// GetRunningOperationId first.
        /// </summary>
        public int GetRunningOperationProgress(string opId)
        {
            return mTORVATRAOperations.GetRunningOperationProgress(opId);
        }

        /// <summary>
        /// Forwards the cancel request; the lists change only if a completion event follows.
        /// </summary>
        public void Cancel()
        {
            mTORVATRAOperations.Cancel();
        }
        #endregion

        #region Control completion of synchronous operations UI control
        /// <summary>
        /// UpdateFinished, InstallationFinished and UninstallationFinished all return the same
        /// value: true whenever no operation of any kind is running.
        /// </summary>
        public bool UpdateFinished
        {
            get
            {
                return !mTORVATRAOperations.IsOperationRunning();
            }
        }

        public bool InstallationFinished
        {
            get
            {
                return !mTORVATRAOperations.IsOperationRunning();
            }
        }

        public bool UninstallationFinished
        {
            get
            {
                return !mTORVATRAOperations.IsOperationRunning();
            }
        }

        /// <summary>
        /// Install and uninstall state both return the same GetOperationState value, whatever the
        /// operation is.
        /// </summary>
        public OperationState? InstallWorkerOperationState
        {
            get
            {
                return mTORVATRAOperations.GetOperationState();
            }
        }

        public OperationState? UninstallWorkerOperationState
        {
            get
            {
                return mTORVATRAOperations.GetOperationState();
            }
        }
        #endregion

        #region Common methods
        private void OnProgressChangedEventHandler(object sender, ProgressChangedEventArgs e)
        {
            // Progress reports with no UserState are dropped; neither event is raised.
            if (e.UserState != null)
            {
                ServiceMessage messageSetProgressMax = e.UserState as ServiceMessage;
                // A message whose ObjectType is int carries the new maximum as text. For example,
                // Message "250" raises ProgressMaxChanged with 250.
                if (messageSetProgressMax.ObjectType == typeof(int))
                {
                    ProgressMaxChanged(this, new EventArg<int>(int.Parse(messageSetProgressMax.Message)));
                }
                else
                {
                    // Any other message is forwarded with the original arguments, but only when
                    // both events have handlers.
                    if ((ProgressMaxChanged != null) && (ProgressChanged != null))
                        ProgressChanged(this, e);
                }
            }
        }

        private void OnOperationEndEventHandler(object sender, OperationCompletedEventArgs e)
        {
            // mListLocation picks the list to fill. None, which is set by access checks, indexing,
            // installs, uninstalls and template creation, updates nothing.
            switch (mListLocation)
            {
                case DataModelListLocation.Import:
                    // The index version is read together with the imported models so that both
                    // come from the same completed read.
                    mFolderDriverInitializer.IndexVersion = mTORVATRAOperations.GetIndexVersion();                        
                    ImportList = mTORVATRAOperations.GetModelsList();
                    SourceList = new List<IElement>();
                    break;

                case DataModelListLocation.Local:
                    // Replaces the user list with the fresh local list that UserList then returns.
                    mUserList = mTORVATRAOperations.GetLocalModelList();
                    break;

                case DataModelListLocation.Source:
                    SourceList = mTORVATRAOperations.GetModelsList();
                    ImportList = new List<IElement>();
                    break;
            }

            // Raised only after the lists are updated, so OperationEnd subscribers read the new
            // results.
            if (OperationEnd != null)
                OperationEnd(this, e);
        }
        #endregion

        #region IDispsable
        /// <summary>
        /// Dispose(bool) does nothing, and mInstance is not cleared, so Instance keeps returning
        /// this same object after Dispose.
        /// </summary>
        public void Dispose()
        {
            Dispose(true);
            GC.SuppressFinalize(this);
        }

        private void Dispose(bool diposing)
        {
        }
        #endregion
    }
}
