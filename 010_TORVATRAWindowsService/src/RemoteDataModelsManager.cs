/*
 * Exposes the data model service to remote clients as a single MarshalByRefObject whose lease
 * never expires, and starts long-running driver operations through a shared DriverWrapper. Most
 * start methods follow one pattern: take the mutex for up to TIME_TO_WAIT ms, refuse if the
 * OperationStatusMonitor reports any running operation, switch the UI language, create an
 * operation id, write per-call values into the static DriverServiceSettings, then hand off to the
 * wrapper. The returned id is what clients pass to the monitor-backed query methods to poll
 * progress, messages, state and results. The remote server and remote index cache path live in an
 * IndexCachingConfiguration that is loaded in the constructor and saved encrypted whenever either
 * is changed.
 */
using System;
using System.Collections.Generic;
using System.Runtime.Remoting.Lifetime;
using Melrovex.Common;
using Melrovex.Common.ServiceObjects;
using Melrovex.Globalization;
using TORVATRA.Driver.Common;
using TORVATRA.Driver.Drivers;
using TORVATRA.Driver.Interface;
using TORVATRA.Driver.ServiceClasses;
using TORVATRA.Driver.DataFacade;
using TORVATRA.Driver.ServiceSharedClasses;
using System.Threading;

namespace TORVATRA.WindowsService
{
    /// <summary>Windows Service main class that implements interface <see cref="IDataModelsManager"/>.</summary>
    public class RemoteDataModelsManager : MarshalByRefObject, IDataModelsManager
    {
        #region objects and variables

        /// <summary>
        /// Culture registered as the default of the language set and used by SetLanguge whenever a
        /// requested culture is not among the available languages.
        /// </summary>
        private const string DEFAULT_CULTURE = "en-GB";

        // Time to wait for service pending request  
        private const int TIME_TO_WAIT = 2000;

        // manager used to monitor any operation status
        private OperationStatusMonitor mOperationStatusMonitor;

        // mutex to prevent executing new operation if one or more is already running
        private Mutex mServiceMutex = new Mutex();

        // wrapper that runs the driver operations
        private DriverWrapper mDriverWrapper;

        // Caching info like index version and some remote server properties
        private IndexCachingConfiguration mCachingConfiguration;

        #endregion
        #region constructor

        /// <summary>
        /// Constructor.
        /// </summary>
        public RemoteDataModelsManager()
        {
            // The monitor must exist before the wrapper because the wrapper is built around it,
            // and both the wrapper and this class read and write operation state through this one
            // instance.
            mOperationStatusMonitor = new OperationStatusMonitor();

            mDriverWrapper = new DriverWrapper( mOperationStatusMonitor );

            // Registers the language set before anything below reads LanguageResources.Language,
            // including the SetRemoteServer call a few lines down.
            SetupLanguageParams();

            // A null result means the saved configuration could not be loaded. The next check
            // replaces it with a fresh instance so every later member can use
            // mCachingConfiguration without null checks.
            mCachingConfiguration = IndexCachingConfiguration.LoadWithDecrypt(IndexCachingConfiguration.DefaultSavePath);

            // failed load, use a new configuration
            if (mCachingConfiguration == null) 
                mCachingConfiguration = new IndexCachingConfiguration( );

            // if there is not a current remote data source in the driver_caching_info.xml change it for the default value
            if (DefaultConfiguration.ObsoleteDefaultFTPServerId.Equals(mCachingConfiguration.RemoteServerData.Id))
            {
                // Replaces a server entry that still carries the obsolete default id with the
                // DataFacade default. Because SetRemoteServer also saves, the file on disk is
                // rewritten at construction time.
                SetRemoteServer( LanguageResources.Language, DataFacade.Instance.GetDefaultServerData() );
            }

            // if there is not a current remote cache value change it for the default value
            if( string.IsNullOrEmpty( mCachingConfiguration.RemoteIndexCachePath ) )
            {
                // Only the in-memory value changes here. The encrypted file keeps its empty path
                // until a later SetRemoteServer or SetRemoteIndexCachePath saves it.
                mCachingConfiguration.RemoteIndexCachePath = DriverSettings.DefaultRemoteIndexCachePath;
            }

            // Copies the path into the static service settings so driver code reads the same cache
            // location that this configuration holds.
            DriverServiceSettings.RemoteIndexCachePath = mCachingConfiguration.RemoteIndexCachePath;
        }

        #endregion

        #region private methods

        /// <summary>
        /// Registers the set named TORVATRA with LanguageResources, using the service's base
        /// directory as the folder to load from and DEFAULT_CULTURE as its default culture.
        /// </summary>
        private void SetupLanguageParams( )
        {
            // Base directory of the current AppDomain, i.e. the folder the service runs from, not
            // the process working directory.
            string driversPath = AppDomain.CurrentDomain.BaseDirectory;

            LanguageResources.AddLanguageSetInfo(new LanguageSetInfo("TORVATRA", driversPath, "TORVATRA.ui", DEFAULT_CULTURE, 0, null));
        }

        /// <summary>
        /// Switch to the specified language
        /// </summary>
        /// <param name="language">The language to switch to.</param>
        private void SetLanguge( string language )
        {
            // For example, "fr-FR" is kept only if LanguageResources.AvailableLanguages has that
            // key. Otherwise the culture becomes "en-GB". This switches the global language for
            // every later call, not just the current one.
            string culture = language;

            if(!LanguageResources.AvailableLanguages.ContainsKey(culture))
                culture = DEFAULT_CULTURE;

            LanguageResources.Language = culture;
        }

        #endregion
        #region overrided methods


        /// <summary>
        /// To live until server dies
        /// </summary>
        /// <returns>the lease</returns>
        public override object InitializeLifetimeService( )
        {
            // don't expires
            return null;
        }

        #endregion

        #region IDataModelsManager Members

        /// <summary>
        /// Returns its argument unchanged, so a client can confirm that a call round-trips through
        /// the remoting channel.
        /// </summary>
        public string Echo(string message)
        {
            return message;
        }

        public string GetFileSupplier(string language, string filePath)
        {            
            return null;
        }

        /// <summary>
        /// Starts a download of the remote index from path. The check-index flag, retry count and
        /// temp folder are stored in the static DriverServiceSettings, which the driver reads while
        /// the operation runs. The result is an operation id, or an empty string when the service
        /// is busy.
        /// </summary>
        public string GetRemoteIndex(string language, string path, AuthData data, string downloadTempPath, int tryCount, bool checkIndex)
        {
            // Waits at most 2000 ms for another caller to leave its start sequence. A timeout
            // returns an empty string without creating an operation, so callers must treat empty
            // as busy.
            if (!mServiceMutex.WaitOne(TIME_TO_WAIT, false))
                return string.Empty;

            // Stays empty if anything before CreateOperation throws. In that case the catch block
            // works with an empty id and the caller receives an empty string.
            string operationId = string.Empty;

            try
            {
                // The mutex only guards the short start sequence, so this check is what keeps a
                // second driver operation from starting while one is still running. Returning here
                // still runs the finally block, which releases the mutex.
                if ( mOperationStatusMonitor.IsAnyOperationRunning( ) == true )
                    return string.Empty;

                SetLanguge( language );

                // The id is created before the settings are written and the wrapper is called, so
                // the wrapper can report progress and results under it.
                operationId = mOperationStatusMonitor.CreateOperation(OperationType.GetRemoteIndex);

                // These static settings are shared by every operation. They are written while the
                // mutex is held and after the running-operation check, so they cannot overwrite
                // values in use by another operation.
                DriverServiceSettings.CheckIndexVersion = checkIndex;
                DriverServiceSettings.TryNumber = tryCount;
                DriverServiceSettings.DownloadTempPath = downloadTempPath;

                mDriverWrapper.GetRemoteIndex(operationId, path, data);
            }
            catch
            {
                // Any exception from the start sequence marks the operation Canceled instead of
                // reaching the remote caller. The id is still returned, so the client sees the
                // Canceled state when it polls.
                mOperationStatusMonitor.SetOperationState(operationId, OperationState.Canceled);
            }
            finally
            {
                // Runs on every path out of the try block, early returns included, so a failed or
                // refused call never leaves the mutex held.
                mServiceMutex.ReleaseMutex();
            }

            return operationId;
        }

        /// <summary>
        /// Starts loading the local index in the requested language and returns its operation id,
        /// or an empty string when the service is busy.
        /// </summary>
        public string GetLocalIndex(string language)
        {
            if (!mServiceMutex.WaitOne(TIME_TO_WAIT, false))
                return string.Empty;

            string operationId = string.Empty;

            try
            {
                if ( mOperationStatusMonitor.IsAnyOperationRunning( ) == true )
                    return string.Empty;


                // Computed before SetLanguge changes the language. It is true only when a language
                // was already set and differs from the request: current "en-GB" with request
                // "es-ES" gives true, while an empty current language or the same "en-GB" gives
                // false. The raw request string is compared, not the culture SetLanguge falls back
                // to.
                bool mustReloadIndex = ( !string.IsNullOrEmpty( LanguageResources.Language )
                                         && !LanguageResources.Language.Equals( language, StringComparison.InvariantCulture ) ) ;

                SetLanguge( language );

                operationId = mOperationStatusMonitor.CreateOperation(OperationType.GetLocalIndex);

                // The flag tells the wrapper whether an index loaded under the previous language
                // has to be reloaded.
                mDriverWrapper.GetLocalIndex( operationId, mustReloadIndex );
            }
            catch
            {
                mOperationStatusMonitor.SetOperationState( operationId, OperationState.Canceled );
            }
            finally
            {
                mServiceMutex.ReleaseMutex();
            }

            return operationId;
        }


        /// <summary>
        /// Returns the configuration's server object directly. The language argument is not read.
        /// </summary>
        public TORVATRA.Driver.ServiceClasses.SourceData GetRemoteServer(string language)
        {
            return mCachingConfiguration.RemoteServerData;
        }

        /// <summary>
        /// Replaces the remote server and immediately saves the whole configuration encrypted to
        /// the default path, so the change survives a service restart.
        /// </summary>
        public void SetRemoteServer(string language, TORVATRA.Driver.ServiceClasses.SourceData sd)
        {
            mCachingConfiguration.RemoteServerData = sd;
            // Encrypt content and save to new file
            mCachingConfiguration.SaveWithEncrypt(IndexCachingConfiguration.DefaultSavePath);

        }

        /// <summary>
        /// Writes the proxy settings into the static DriverSettings and persists them with Save.
        /// Unlike the operation methods, this takes no mutex and does not check for a running
        /// operation.
        /// </summary>
        public void SetProxyAuthenticationSettings(string language, bool useProxyAuthentication, string login, string password)
        {
            DriverSettings.UseProxyAuthentication = useProxyAuthentication;
            DriverSettings.ProxyLogin = login;
            DriverSettings.ProxyPassword = password;
            DriverSettings.Save();
        }

        /// <summary>
        /// Returns the configured cache path. After construction this is never empty, because the
        /// constructor fills an empty value with the driver default.
        /// </summary>
        public string GetRemoteIndexCachePath(string language)
        {
            return mCachingConfiguration.RemoteIndexCachePath;
        }

        /// <summary>
        /// The path is updated in three places in this order: the configuration object, the static
        /// service settings the driver reads, and the encrypted file on disk.
        /// </summary>
        public void SetRemoteIndexCachePath(string language, string remoteIndexCachePath)
        {
            mCachingConfiguration.RemoteIndexCachePath = remoteIndexCachePath;

            // update path into service
            DriverServiceSettings.RemoteIndexCachePath = remoteIndexCachePath;

            // Encrypt content and save to new file
            mCachingConfiguration.SaveWithEncrypt(IndexCachingConfiguration.DefaultSavePath);
        }

        public string GetDefaultRemoteIndexCachePath(string language)
        {
            return DriverSettings.DefaultRemoteIndexCachePath;
        }

        /// <summary>
        /// Starts an export of the given model files to path. The compatibility flag is passed
        /// through to the wrapper unchanged.
        /// </summary>
        public string ExportDataModels(string language, List<TORVATRA.Driver.Interface.IModelFile> devices, string path,bool isCompatibleWithV32)
        {
            if (!mServiceMutex.WaitOne(TIME_TO_WAIT, false))
                return string.Empty;

            string operationId = string.Empty;

            try
            {
                if ( mOperationStatusMonitor.IsAnyOperationRunning( ) == true )
                    return string.Empty;

                SetLanguge( language );

                operationId = mOperationStatusMonitor.CreateOperation(OperationType.ExportDataModels);

                mDriverWrapper.ExportDataModels( operationId, devices, path, isCompatibleWithV32 );
            }
            catch
            {
                mOperationStatusMonitor.SetOperationState( operationId, OperationState.Canceled );
            }
            finally
            {
                mServiceMutex.ReleaseMutex();
            }

            return operationId;
        }

        /// <summary>
        /// Returns the result list the monitor stores for this operation id. The value is only
        /// meaningful once the operation has produced its result.
        /// </summary>
        public List<IElement> GetModelsList(string operationId)
        {
            return mOperationStatusMonitor.GetResultList(operationId);
        }        

        /// <summary>
        /// Reads the wrapper's current local list directly. It is not tied to any operation id and
        /// takes no mutex.
        /// </summary>
        public List<IElement> GetLocalModelsList()
        {
            return mDriverWrapper.LocalList;
        }

        public string GetIndexVersion(string operationId)
        {
            return mOperationStatusMonitor.GetIndexVersion(operationId);
        }

        /// <summary>
        /// Starts installing the chosen model files. The download folder, retry count and parallel
        /// connection limit go into the static DriverServiceSettings before the wrapper is called.
        /// downloadByTemplate is always false here, which separates this path from
        /// InstallDataModelsFromTemplate.
        /// </summary>
        public string InstallDataModels(string language, List<IModelFile> elementsToInstall, string mcdFileName, List<string> selectedLanguages, string downloadTempPath, int tryCount, int maxParallelDownloadConnections)
        {
            if (!mServiceMutex.WaitOne(TIME_TO_WAIT, false))
                return string.Empty;

            string operationId = string.Empty;

            try
            {
                if (mOperationStatusMonitor.IsAnyOperationRunning() == true)
                    return string.Empty;

                SetLanguge( language );

                operationId = mOperationStatusMonitor.CreateOperation(OperationType.Install);

                DriverServiceSettings.DownloadTempPath = downloadTempPath;
                DriverServiceSettings.TryNumber = tryCount;
                DriverServiceSettings.MaxParallelDownloadConnections = maxParallelDownloadConnections;

                mDriverWrapper.InstallDataModels(operationId, elementsToInstall, mcdFileName, selectedLanguages, downloadByTemplate: false);
            }
            catch
            {
                mOperationStatusMonitor.SetOperationState( operationId, OperationState.Canceled );
            }
            finally
            {
                mServiceMutex.ReleaseMutex();
            }

            return operationId;
        }

        /// <summary>
        /// Uses the same OperationType.Install as InstallDataModels and the same download settings,
        /// but the wrapper resolves what to install from templateName instead of an explicit file
        /// list.
        /// </summary>
        public string InstallDataModelsFromTemplate(string language, string templateName, string downloadTempPath, int tryCount, int maxParallelDownloadConnections)
        {
            if (!mServiceMutex.WaitOne(TIME_TO_WAIT, false))
                return string.Empty;

            string operationId = string.Empty;

            try
            {
                if (mOperationStatusMonitor.IsAnyOperationRunning() == true)
                    return string.Empty;

                SetLanguge( language );

                operationId = mOperationStatusMonitor.CreateOperation(OperationType.Install);

                DriverServiceSettings.DownloadTempPath = downloadTempPath;
                DriverServiceSettings.TryNumber = tryCount;
                DriverServiceSettings.MaxParallelDownloadConnections = maxParallelDownloadConnections;

                mDriverWrapper.InstallDataModelsFromTemplate(operationId, templateName);
            }
            catch
            {
                mOperationStatusMonitor.SetOperationState(operationId, OperationState.Canceled);
            }
            finally
            {
                mServiceMutex.ReleaseMutex();
            }

            return operationId;
        }

        /// <summary>
        /// Starts removal of the given files. The second list is handed to the wrapper as the set
        /// of dependencies to check.
        /// </summary>
        public string RemoveDataModels(string language, List<IModelFile> fileToUnistall, List<IModelFile> dependeciesToCheck)
        {
            if (!mServiceMutex.WaitOne(TIME_TO_WAIT, false))
                return string.Empty;

            string operationId = string.Empty;

            try
            {
                if (mOperationStatusMonitor.IsAnyOperationRunning() == true)
                    return string.Empty;

                SetLanguge( language );

                operationId = mOperationStatusMonitor.CreateOperation(OperationType.Remove);

                mDriverWrapper.RemoveDataModels(operationId, fileToUnistall, dependeciesToCheck);
            }
            catch
            {
                mOperationStatusMonitor.SetOperationState( operationId, OperationState.Canceled );
            }
            finally
            {
                mServiceMutex.ReleaseMutex();
            }
            return operationId;
        }

        /// <summary>
        /// Starts an import of a model list from path. Only the download temp folder is taken from
        /// the caller.
        /// </summary>
        public string ImportDataModelsList(string language, string path, string downloadTempPath)
        {
            if (!mServiceMutex.WaitOne(TIME_TO_WAIT, false))
                return string.Empty;

            string operationId = string.Empty;

            try
            {
                if ( mOperationStatusMonitor.IsAnyOperationRunning( ) == true )
                    return string.Empty;

                SetLanguge( language );

                operationId = mOperationStatusMonitor.CreateOperation(OperationType.ImportDataModelsList);

                DriverServiceSettings.DownloadTempPath = downloadTempPath;

                mDriverWrapper.ImportDataModelsList( operationId, path );
            }
            catch
            {
                mOperationStatusMonitor.SetOperationState( operationId, OperationState.Canceled );
            }
            finally
            {
                mServiceMutex.ReleaseMutex();
            }

            return operationId;
        }

        /// <summary>
        /// Passes straight through to the wrapper with no mutex, language switch or operation id.
        /// </summary>
        public string GetCurrentFolderDriverUserComment()
        {
            return mDriverWrapper.GetCurrentFolderDriverUserComment();
        }

        public string GetCurrentFolderDriverDescriptionVersion()
        {
            return mDriverWrapper.GetCurrentFolderDriverDescriptionVersion();
        }


        /// <summary>
        /// Starts creating a template from the given devices and source data and returns the
        /// operation id, or an empty string when busy.
        /// </summary>
        public string CreateDMsTemplate(string language, List<IModelFile> devices, TORVATRA.Driver.ServiceClasses.SourceData sourceData)
        {
            if (!mServiceMutex.WaitOne(TIME_TO_WAIT, false))
                return string.Empty;

            string operationId = string.Empty;

            try
            {
                if (mOperationStatusMonitor.IsAnyOperationRunning() == true)
                    return string.Empty;

                SetLanguge( language );

                operationId = mOperationStatusMonitor.CreateOperation(OperationType.ExportDataModelTemplate);

                // A fresh GUID string serves as the template's stored name, so two templates
                // created from the same devices never share a name.
                string templatePhisicalName = Guid.NewGuid().ToString();

                mDriverWrapper.CreateDMsTemplate(operationId, devices, sourceData, templatePhisicalName);

                // Recorded only after the wrapper call returns without throwing. Until then, or if
                // the call throws, GetDMsTemplatePhisicalNameByOperationId has nothing stored for
                // this id.
                mOperationStatusMonitor.SetTemplatePhisicalName(operationId, templatePhisicalName);
            }
            catch
            {
                mOperationStatusMonitor.SetOperationState(operationId, OperationState.Canceled);
            }
            finally
            {
                mServiceMutex.ReleaseMutex();
            }
            return operationId;
        }

        public string GetDMsTemplatePhisicalNameByOperationId(string operationId)
        {
            return mOperationStatusMonitor.GetTemplatePhisicalName(operationId);
        }

        /// <summary>
        /// Starts indexing of the local data models. The operation needs no input beyond its id.
        /// </summary>
        public string IndexDataModels(string language)
        {
            if (!mServiceMutex.WaitOne(TIME_TO_WAIT, false))
                return string.Empty;

            string operationId = string.Empty;

            try
            {
                if ( mOperationStatusMonitor.IsAnyOperationRunning( ) == true )
                    return string.Empty;

                SetLanguge( language );

                operationId = mOperationStatusMonitor.CreateOperation(OperationType.IndexingLocalDMs);

                mDriverWrapper.IndexLocalDataModels(operationId);
            }
            catch
            {
                mOperationStatusMonitor.SetOperationState(operationId, OperationState.Canceled);
            }
            finally
            {
                mServiceMutex.ReleaseMutex();
            }

            return operationId;
        }

        /// <summary>
        /// Starts indexing of the data models found under the given remote path.
        /// </summary>
        public string IndexRemoteDataModels(string language,string path)
        {
            if (!mServiceMutex.WaitOne(TIME_TO_WAIT, false))
                return string.Empty;

            string operationId = string.Empty;

            try
            {
                if ( mOperationStatusMonitor.IsAnyOperationRunning( ) == true )
                    return string.Empty;

                SetLanguge( language );

                operationId = mOperationStatusMonitor.CreateOperation(OperationType.IndexingRemoteDMs);

                mDriverWrapper.IndexRemoteDataModels(operationId, path);
            }
            catch
            {
                mOperationStatusMonitor.SetOperationState(operationId, OperationState.Canceled);
            }
            finally
            {
                mServiceMutex.ReleaseMutex();
            }

            return operationId;
        }

        /// <summary>
        /// Starts validation of a server URL over the given protocol. Here the retry count is
        /// stored before the operation id is created; that order does not matter because the mutex
        /// is held for the whole sequence.
        /// </summary>
        public string ValidateServer( string language,
                                      string protocol,
                                      string urlToValidate,
                                      int tryCount,
                                      AuthData authData,
                                      bool askForCredentials
                                    )
        {
            if (!mServiceMutex.WaitOne(TIME_TO_WAIT, false))
                return string.Empty;

            string operationId = string.Empty;

            try
            {
                if(mOperationStatusMonitor.IsAnyOperationRunning() == true)
                    return string.Empty;

                SetLanguge(language);

                DriverServiceSettings.TryNumber = tryCount;

                operationId = mOperationStatusMonitor.CreateOperation(OperationType.ValidateRemoteServer);

                mDriverWrapper.ValidateServer(operationId, protocol, urlToValidate, authData, askForCredentials);
            }
            catch
            {
                mOperationStatusMonitor.SetOperationState(operationId, OperationState.Canceled);
            }
            finally
            {
                mServiceMutex.ReleaseMutex();
            }

            return operationId;
        }

        /// <summary>
        /// Same start sequence as ValidateServer, with one extra value: the folder for temporary
        /// report data is stored in the static settings for the driver to use.
        /// </summary>
        public string CheckServerIndex( string language,
                                        string protocol,
                                        string urlToValidate,
                                        int tryCount,
                                        AuthData authData,
                                        bool askForCredentials,
                                        string tempReportsDataPath
                                      )
        {
            if (!mServiceMutex.WaitOne(TIME_TO_WAIT, false))
                return string.Empty;

            string operationId = string.Empty;

            try
            {
                if(mOperationStatusMonitor.IsAnyOperationRunning() == true)
                    return string.Empty;

                SetLanguge(language);

                operationId = mOperationStatusMonitor.CreateOperation(OperationType.CheckServerIndex);

                DriverServiceSettings.TryNumber = tryCount;
                DriverServiceSettings.TempReportsDataPath = tempReportsDataPath;

                mDriverWrapper.CheckServerIndex(operationId, protocol, urlToValidate, authData, askForCredentials);
            }
            catch
            {
                mOperationStatusMonitor.SetOperationState(operationId, OperationState.Canceled);
            }
            finally
            {
                mServiceMutex.ReleaseMutex();
            }

            return operationId;
        }

        /// <summary>
        /// Starts an export of the studio devices described by devicesInfo to path.
        /// </summary>
        public string ExportStudioDataModels(string language, List<DeviceInfoObject> devicesInfo, string path)
        {
            if (!mServiceMutex.WaitOne(TIME_TO_WAIT, false))
                return string.Empty;

            string operationId = string.Empty;

            try
            {
                if (mOperationStatusMonitor.IsAnyOperationRunning() == true)
                    return string.Empty;

                SetLanguge(language);

                operationId = mOperationStatusMonitor.CreateOperation(OperationType.ExportStudioDataModels);

                mDriverWrapper.ExportStudioDataModels(operationId, devicesInfo, path);
            }
            catch
            {
                mOperationStatusMonitor.SetOperationState(operationId, OperationState.Canceled);
            }
            finally
            {
                mServiceMutex.ReleaseMutex();
            }

            return operationId;
        }

        /// <summary>
        /// Starts an import of studio data models from path.
        /// </summary>
        public string ImportStudioDataModels( string language, string path )
        {
            if( !mServiceMutex.WaitOne( TIME_TO_WAIT, false ) )
                return string.Empty;

            string operationId = string.Empty;

            try
            {
                if( mOperationStatusMonitor.IsAnyOperationRunning() == true )
                    return string.Empty;

                SetLanguge( language );


                // The caller supplies no temp folder here, so downloads go to the driver's default
                // remote index cache path rather than a value left over from an earlier call.
                DriverServiceSettings.DownloadTempPath = DriverSettings.DefaultRemoteIndexCachePath;
                operationId = mOperationStatusMonitor.CreateOperation( OperationType.ImportStudioDataModels );

                mDriverWrapper.ImportStudioDataModelsList( operationId, path );
            }
            catch
            {
                mOperationStatusMonitor.SetOperationState( operationId, OperationState.Canceled );
            }
            finally
            {
                mServiceMutex.ReleaseMutex();
            }

            return operationId;
        }

        /// <summary>
        /// Starts an update of the given studio devices against the configured remote server.
        /// </summary>
        public string UpdateStudioDataModels(string language, List<DeviceInfoObject> devicesInfo)
        {
            if (!mServiceMutex.WaitOne(TIME_TO_WAIT, false))
                return string.Empty;

            string operationId = string.Empty;

            try
            {
                if (mOperationStatusMonitor.IsAnyOperationRunning() == true)
                    return string.Empty;

                SetLanguge(language);

                operationId = mOperationStatusMonitor.CreateOperation(OperationType.UpdateStudioDataModels);

                // The source path and credentials come from the configured server rather than from
                // the caller. DataFacade turns the server data into the path the wrapper works on.
                SourceData sd = GetRemoteServer(language);
                string path = DataFacade.Instance.GetPathFromServerAddressAndAnalizeIndex(sd);

                mDriverWrapper.UpdateStudioDataModels(operationId, devicesInfo, path,sd.AuthObject);
            }
            catch
            {
                mOperationStatusMonitor.SetOperationState(operationId, OperationState.Canceled);
            }
            finally
            {
                mServiceMutex.ReleaseMutex();
            }

            return operationId;
        }

        /// <summary>
        /// Returns the messages the monitor holds for this operation. Clients poll this together
        /// with GetOperationProgress while the operation runs.
        /// </summary>
        public List<ServiceMessage> GetOperationMessages(string operationId)
        {
            return mOperationStatusMonitor.GetMessages(operationId);
        }

        public int GetOperationProgress(string operationId)
        {
            return mOperationStatusMonitor.GetProgress(operationId);
        }

        /// <summary>
        /// Sent to the wrapper rather than the monitor, and without the mutex, so a cancel request
        /// can arrive while an operation is still running.
        /// </summary>
        public void CancelOperation(string operationId)
        {
            mDriverWrapper.CancelOperation(operationId);
        }

        /// <summary>
        /// Lets a client that lost its id find the operation currently running, as reported by the
        /// monitor.
        /// </summary>
        public string GetIdOfRunningOperation()
        {
            return mOperationStatusMonitor.GetIdOfRunningOperation();
        }

        /// <summary>
        /// The nullable return lets the monitor answer null for an id it does not know.
        /// </summary>
        public OperationType? GetOperationType(string operationId)
        {
            return mOperationStatusMonitor.GetOperationType(operationId);
        }

        public bool IsOperationRunning(string operationId)
        {
            return mOperationStatusMonitor.IsOperationRunning(operationId);
        }

        public OperationState? GetOperationState(string operationId)
        {
            return mOperationStatusMonitor.GetOperationState(operationId);
        }

        /// <summary>
        /// Starts an access check on remotePath with no credentials supplied.
        /// </summary>
        public string CheckAccessToRemotePath(string language, string remotePath)
        {
            if (!mServiceMutex.WaitOne(TIME_TO_WAIT, false))
                return string.Empty;

            string operationId = string.Empty;

            try
            {
                if (mOperationStatusMonitor.IsAnyOperationRunning() == true)
                    return string.Empty;

                SetLanguge(language);

                operationId = mOperationStatusMonitor.CreateOperation(OperationType.CheckAccessToRemotePath);

                mDriverWrapper.CheckAccessToRemotePath(operationId, remotePath);
            }
            catch (Exception)
            {
                mOperationStatusMonitor.SetOperationState(operationId, OperationState.Canceled);
            }
            finally
            {
                mServiceMutex.ReleaseMutex();
            }

            return operationId;
        }

        /// <summary>
        /// Overload that passes explicit credentials to the wrapper. CheckAccessToAutoRemoteServer
        /// uses it with the configured server's credentials.
        /// </summary>
        public string CheckAccessToRemotePath(string language, string path, AuthData authData)
        {
            if (!mServiceMutex.WaitOne(TIME_TO_WAIT, false))
                return string.Empty;

            string operationId = string.Empty;

            try
            {
                if (mOperationStatusMonitor.IsAnyOperationRunning() == true)
                    return string.Empty;

                SetLanguge(language);

                operationId = mOperationStatusMonitor.CreateOperation(OperationType.CheckAccessToRemotePath);

                mDriverWrapper.CheckAccessToRemotePath(operationId, path, authData);
            }
            catch (Exception)
            {
                mOperationStatusMonitor.SetOperationState(operationId, OperationState.Canceled);
            }
            finally
            {
                mServiceMutex.ReleaseMutex();
            }

            return operationId;
        }

        /// <param name="remotePath">The remote path linked to credential. If it is default source we can left it null, 
        ///                          credential must be previously set by <see cref="GetRemoteCredentialsForTemplate"/></param>
        public string SetServiceCredentials(string language, RemoteCredential credential, string remotePath)
        {
            // Same busy handling as the other start methods. An empty string means the mutex timed
            // out or another operation is running.
            if (!mServiceMutex.WaitOne(TIME_TO_WAIT, false))
                return string.Empty;

            string operationId = string.Empty;

            try
            {
                if (mOperationStatusMonitor.IsAnyOperationRunning() == true)
                    return string.Empty;

                SetLanguge(language);

                // A null path means the configured default server. Its path is resolved through
                // DataFacade, so credentials are attached to the same location
                // UpdateStudioDataModels uses.
                if (remotePath == null)
                {
                    SourceData sourceData = GetRemoteServer(language);
                    remotePath = DataFacade.Instance.GetPathFromServerAddressAndAnalizeIndex(sourceData);
                }

                operationId = mOperationStatusMonitor.CreateOperation(OperationType.ServiceCredentials);

                // operation thread
                mDriverWrapper.SetServiceCredentials(operationId, credential, remotePath);
            }
            catch (Exception)
            {
                mOperationStatusMonitor.SetOperationState(operationId, OperationState.Canceled);
            }
            finally
            {
                mServiceMutex.ReleaseMutex();
            }

            return operationId;
        }

        /// <summary>
        /// Checks access to the configured remote server. It returns null when no server is
        /// configured or when an exception escapes, and an empty string when another operation is
        /// running.
        /// </summary>
        public string CheckAccessToAutoRemoteServer(string language)
        {
            SourceData data = GetRemoteServer(language);

            if (data != null)
            {
                string operationId = string.Empty;

                try
                {
                    // This method takes no mutex of its own. The overload called below takes it
                    // for the actual start, so this check only answers early when the service is
                    // already busy.
                    if (mOperationStatusMonitor.IsAnyOperationRunning() == true)
                        return string.Empty;

                    SetLanguge(language);
                    SourceData sd = GetRemoteServer(language);
                    string path = DataFacade.Instance.GetPathFromServerAddressAndAnalizeIndex(sd);

                    // call to resolve credentials and other parameters and validated source with new configuration
                    operationId = CheckAccessToRemotePath(language, path, sd.AuthObject);

                    // Stores the server's name against the returned id so
                    // GetCheckingSourceNameOrPath can tell the client which source was checked.
                    mOperationStatusMonitor.SetCheckedAccessSource(operationId, sd.Name);

                    return operationId;
                }
                catch
                {
                    return null;
                }
            }
            else
                return null;
        }

        public string GetCheckingSourceNameOrPath(string operationId)
        {
            return mOperationStatusMonitor.GetCheckedAccessSource(operationId);
        }

        /// <summary>
        /// Removes the network connection to path. The code treats a return value of 0 as success.
        /// Any other value or any exception yields false, so false covers both "was not connected"
        /// and "could not disconnect".
        /// </summary>
        public bool DisconnectFromRemote(string path)
        {
            try
            {
                // clean connection with path and user credentials
                return (PinvokeWindowsNetworking.DisconnectRemote(path) == 0);
            }
            catch
            {
                // not connected or error cleaning connection
                return false;
            }
        }

        /// <summary>
        /// Returns the access result the monitor recorded for an access-check operation.
        /// </summary>
        public bool GetAccessResultByOperationId(string operationId)
        {
            return mOperationStatusMonitor.GetAccessRights(operationId);
        }

        /// <summary>
        /// Hands the lookup to the wrapper. SetServiceCredentials relies on credentials obtained
        /// this way when its path argument is null.
        /// </summary>
        public RemoteCredential GetRemoteCredentialsForTemplate(string templateName)
        {
            return mDriverWrapper.GetRemoteCredentialsForTemplate(templateName);
        }

        #endregion
    }
}
