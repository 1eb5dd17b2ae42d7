/*
 * A COM-visible facade that forwards every call to a data-models manager living in another
 * process, reached through a .NET Remoting proxy over an IPC channel. The constructor obtains the
 * proxy once and stores it in the only instance field. Each method then checks that field and
 * either returns a fixed default or passes its arguments through unchanged and returns the remote
 * result. Several methods take an operationId string, so the remote side tracks operations by id
 * and this class only relays those ids.
 */
using System;
using System.Collections.Generic;
using System.Security.Principal;
using TORVATRA.Driver.ServiceClasses;
using System.Runtime.InteropServices;
using TORVATRA.Driver.Interface;
using TORVATRA.Driver.Common;
using TORVATRA.WindowsService;
using TORVATRA.Driver.ServiceSharedClasses;

namespace TORVATRA.EnterpriseServices
{
    /// <summary>
    /// ComVisible exposes the class to COM clients, the Guid is its CLSID and the ProgId is the
    /// name clients use to create it. Changing either breaks clients that were registered against
    /// the current values.
    /// </summary>
    [ComVisible(true), GuidAttribute("E11C1C64-BF15-4FC3-A95E-0106AC2588DD"), ProgId("TORVATRA.EnterpriseServices.IndexReaderCOMService.SE")]

    public class DataModelsManagerCOMService
    {
        #region Variables
        /// <summary>
        /// Remoting proxy to the manager; null when proxy creation threw in the constructor. Every
        /// public method tests it before use, so this class itself never calls through a null
        /// reference.
        /// </summary>
        private IDataModelsManager remoteSupplierInfoProvider;
        /// <summary>
        /// Resolves the localized name of the built-in Everyone group, for example "Everyone" on an
        /// English system. It works by translating the well-known World SID instead of hard-coding
        /// text that varies with the OS language.
        /// </summary>
        private static string EveryoneAccountName
        {
            get
            {
                // Translate can throw IdentityNotMappedException if the SID cannot be mapped. The
                // `as` cast gives null rather than throwing, and ToString on null would then throw
                // NullReferenceException.
                NTAccount ntAccount = new SecurityIdentifier(WellKnownSidType.WorldSid, null).Translate(typeof(NTAccount)) as NTAccount;
                return ntAccount.ToString();
            }
        }
        #endregion
        #region Constructor
        /// <summary>
        /// COM activation needs a public parameterless constructor. This one connects the instance
        /// to the remote manager, so each COM-created instance holds its own proxy.
        /// </summary>
        public DataModelsManagerCOMService()
        {
            try
            {
                // Activator.GetObject only builds a transparent proxy for the ipc URL and does not
                // contact the server. A server that is not listening therefore shows up as an
                // exception on the first forwarded call, not here, and these methods do not catch
                // it.
                remoteSupplierInfoProvider = (IDataModelsManager)Activator.GetObject(typeof(IDataModelsManager), "ipc://SEDMMRemotingChannel/RemoteDataModelsManager");
            }
            catch
            {
                // Any exception during proxy creation is swallowed so COM activation still
                // succeeds. The object then works in a degraded mode where every method returns
                // its default.
                remoteSupplierInfoProvider = null;
            }
        }
        #endregion
        #region Methods
        /// <summary>
        /// Round-trip call, useful for checking that the remoting channel actually reaches the
        /// server. Returns null without a proxy.
        /// </summary>
        public string Echo(string message)
        {
            // The guard repeats in every method. String and object results become null, the two
            // cache-path getters return string.Empty, bools return false, progress returns 0, and
            // void methods simply return.
            if (remoteSupplierInfoProvider == null)
            {
                return null;
            }
            return remoteSupplierInfoProvider.Echo(message);
        }
        public string GetFileSupplier(string language, String filePath)
        {
            if (remoteSupplierInfoProvider == null)
            {
                return null;
            }

            return remoteSupplierInfoProvider.GetFileSupplier(language, filePath);
        }
        
        /// <summary>
        /// Arguments such as AuthData cross a process boundary. For remoting, their types must be
        /// serializable or derive from MarshalByRefObject.
        /// </summary>
        public string GetRemoteIndex(string language, string path, AuthData authData, String downloadTempPath, Int32 tryCount, Boolean checkIndex)
        {
            if (remoteSupplierInfoProvider == null)
            {
                return null;
            }
            return remoteSupplierInfoProvider.GetRemoteIndex(language, path, authData, downloadTempPath, tryCount, checkIndex);
        }
        public string GetLocalIndex(string language)
        {
            if (remoteSupplierInfoProvider == null)
            {
                return null;
            }

            return remoteSupplierInfoProvider.GetLocalIndex(language);
        }
        /// <summary>
        /// The list of IModelFile and the isCompatibleWithV32 flag go to the remote export
        /// unchanged. Any validation of the path or the device list happens on the server, not
        /// here.
        /// </summary>
        public string ExportDataModels(string language, List<IModelFile> devices, string path, bool isCompatibleWithV32)
        {
            if (remoteSupplierInfoProvider == null)
            {
                return null;
            }
            return remoteSupplierInfoProvider.ExportDataModels(language, devices, path, isCompatibleWithV32);
        }
        public string CreateDMsTemplate(string language, List<IModelFile> devices, SourceData sourceData)
        {
            if (remoteSupplierInfoProvider == null)
            {
                return null;
            }
            return remoteSupplierInfoProvider.CreateDMsTemplate(language, devices, sourceData);
        }
        /// <summary>
        /// Looks up the template name the server recorded for the given operation id. Without a
        /// proxy it returns null, the same value as an unknown id might give.
        /// </summary>
        public string GetDMsTemplatePhisicalNameByOperationId(string operationId)
        {
            if (remoteSupplierInfoProvider == null)
            {
                return null;
            }
            return remoteSupplierInfoProvider.GetDMsTemplatePhisicalNameByOperationId(operationId);
        }
        /// <summary>
        /// Returns the model elements tied to an operation id. Without a proxy the result is null,
        /// not an empty list, so callers must check for null before iterating.
        /// </summary>
        public List<IElement> GetModelsList(string operationId)
        {
            if (remoteSupplierInfoProvider == null)
            {
                return null;
            }

            return remoteSupplierInfoProvider.GetModelsList(operationId);
        }

        public List<IElement> GetLocalModelsList()
        {
            if (remoteSupplierInfoProvider == null)
            {
                return null;
            }

            return remoteSupplierInfoProvider.GetLocalModelsList();
        }

        public string GetIndexVersion(string operationId)
        {
            if (remoteSupplierInfoProvider == null)
            {
                return null;
            }
            return remoteSupplierInfoProvider.GetIndexVersion(operationId);
        }
        /// <summary>
        /// Forwards all seven install arguments in the same order. tryCount and
        /// maxParallelDownloadConnections are passed through without range checks.
        /// </summary>
        public string InstallDataModels(string language, List<IModelFile> elementsToInstall, string mcdFileName, List<String> selectedLanguages, String downloadTempPath, Int32 tryCount, Int32 maxParallelDownloadConnections)
        {
            if (remoteSupplierInfoProvider == null)
            {
                return null;
            }

            return remoteSupplierInfoProvider.InstallDataModels(language, elementsToInstall, mcdFileName, selectedLanguages, downloadTempPath, tryCount, maxParallelDownloadConnections);
        }
        public string InstallDataModelsFromTemplate(string language, String templateName, String downloadTempPath, Int32 tryCount, Int32 maxParallelDownloadConnections)
        {
            if (remoteSupplierInfoProvider == null)
            {
                return null;
            }
            return remoteSupplierInfoProvider.InstallDataModelsFromTemplate(language, templateName, downloadTempPath, tryCount, maxParallelDownloadConnections);
        }
        /// <summary>
        /// Passes both the files to uninstall and the dependency list to check. Any dependency
        /// logic runs remotely.
        /// </summary>
        public string RemoveDataModels(string language, List<IModelFile> fileToUnistall, List<IModelFile> dependenciesToCheck)
        {
            if (remoteSupplierInfoProvider == null)
            {
                return null;
            }
            return remoteSupplierInfoProvider.RemoveDataModels(language, fileToUnistall, dependenciesToCheck);
        }
        public string ImportDataModelsList(string language, string path, string downloadTempPath)
        {
            if (remoteSupplierInfoProvider == null)
            {
                return null;
            }

            return remoteSupplierInfoProvider.ImportDataModelsList(language, path, downloadTempPath);
        }
        public string GetCurrentFolderDriverUserComment()
        {
            if (remoteSupplierInfoProvider == null)
            {
                return null;
            }
            return remoteSupplierInfoProvider.GetCurrentFolderDriverUserComment();
        }
        public string GetCurrentFolderDriverDescriptionVersion()
        {
            if (remoteSupplierInfoProvider == null)
            {
                return null;
            }
            return remoteSupplierInfoProvider.GetCurrentFolderDriverDescriptionVersion();
        }
        /// <summary>
        /// Starts or performs indexing of local data models for the given language, as implemented
        /// remotely.
        /// </summary>
        public string IndexDataModels(string language)
        {
            if (remoteSupplierInfoProvider == null)
            {
                return null;
            }
            return remoteSupplierInfoProvider.IndexDataModels(language);
        }
        public string IndexRemoteDataModels(string language, string path)
        {
            if (remoteSupplierInfoProvider == null)
            {
                return null;
            }
            return remoteSupplierInfoProvider.IndexRemoteDataModels(language, path);
        }
        /// <summary>
        /// ValidateServer and CheckServerIndex share the same leading arguments. CheckServerIndex
        /// also takes a folder path for temporary report data.
        /// </summary>
        public string ValidateServer(string language, string protocol, string urlToValidate, Int32 tryCount, AuthData authData, Boolean askForCredentials)
        {
            if (remoteSupplierInfoProvider == null)
            {
                return null;
            }
            return remoteSupplierInfoProvider.ValidateServer(language, protocol, urlToValidate, tryCount, authData, askForCredentials);
        }
        public string CheckServerIndex(string language, string protocol, string urlToValidate, Int32 tryCount, AuthData authdata, Boolean askForCredentials, string tempReportsDataPath)
        {
            if (remoteSupplierInfoProvider == null)
            {
                return null;
            }
            return remoteSupplierInfoProvider.CheckServerIndex(language, protocol, urlToValidate, tryCount, authdata, askForCredentials, tempReportsDataPath);
        }
        /// <summary>
        /// Returns the remote server's SourceData, or null when there is no proxy.
        /// </summary>
        public SourceData GetRemoteServer(string language)
        {
            if (remoteSupplierInfoProvider == null)
            {
                return null;
            }

            return remoteSupplierInfoProvider.GetRemoteServer(language);
        }
        /// <summary>
        /// Void setters such as this one silently do nothing without a proxy. A caller gets no
        /// signal that the setting was not stored.
        /// </summary>
        public void SetRemoteServer(string language, SourceData sd)
        {
            if (remoteSupplierInfoProvider == null)
            {
                return;
            }
            remoteSupplierInfoProvider.SetRemoteServer(language, sd);
        }
        /// <summary>
        /// The proxy login and password are forwarded as plain strings in the call arguments.
        /// </summary>
        public void SetProxyAuthenticationSettings(string language, bool useProxyAuthentication, string login, string password)
        {
            if (remoteSupplierInfoProvider == null)
            {
                return;
            }
            remoteSupplierInfoProvider.SetProxyAuthenticationSettings(language, useProxyAuthentication, login, password);
        }
        /// <summary>
        /// Unlike most getters here, this returns string.Empty rather than null when there is no
        /// proxy. Callers testing only for null will treat that case as a valid empty path.
        /// </summary>
        public string GetRemoteIndexCachePath(string language)
        {
            if (remoteSupplierInfoProvider == null)
            {
                return string.Empty;
            }

            return remoteSupplierInfoProvider.GetRemoteIndexCachePath(language);
        }
        public void SetRemoteIndexCachePath(string language, string tempDownloadPath)
        {
            if (remoteSupplierInfoProvider == null)
            {
                return;
            }
            remoteSupplierInfoProvider.SetRemoteIndexCachePath(language, tempDownloadPath);
        }
        /// <summary>
        /// Same empty-string default as GetRemoteIndexCachePath.
        /// </summary>
        public string GetDefaultRemoteIndexCachePath(string language)
        {
            if (remoteSupplierInfoProvider == null)
            {
                return string.Empty;
            }
            return remoteSupplierInfoProvider.GetDefaultRemoteIndexCachePath(language);
        }
        /// <summary>
        /// Returns the messages accumulated for an operation, or null without a proxy.
        /// </summary>
        public List<Melrovex.Common.ServiceMessage> GetOperationMessages(string operationId)
        {
            if (remoteSupplierInfoProvider == null)
            {
                return null;
            }

            return remoteSupplierInfoProvider.GetOperationMessages(operationId);
        }
        /// <summary>
        /// Returns 0 without a proxy, which looks the same as an operation that has not progressed
        /// yet.
        /// </summary>
        public int GetOperationProgress(string operationId)
        {
            if (remoteSupplierInfoProvider == null)
            {
                return 0;
            }
            return remoteSupplierInfoProvider.GetOperationProgress(operationId);
        }
        /// <summary>
        /// Cancellation request for an operation id. It is a no-op without a proxy.
        /// </summary>
        public void CancelOperation(string operationId)
        {
            if (remoteSupplierInfoProvider == null)
            {
                return;
            }
            remoteSupplierInfoProvider.CancelOperation(operationId);
        }
        /// <summary>
        /// Returns the id of the operation currently running on the server, or null without a
        /// proxy.
        /// </summary>
        public string GetIdOfRunningOperation()
        {
            if (remoteSupplierInfoProvider == null)
            {
                return null;
            }
            return remoteSupplierInfoProvider.GetIdOfRunningOperation();
        }
        /// <summary>
        /// The nullable return type allows null both for a missing proxy and for whatever the
        /// server returns for an unknown id.
        /// </summary>
        public Melrovex.Common.OperationType? GetOperationType(string operationId)
        {
            if (remoteSupplierInfoProvider == null)
            {
                return null;
            }

            return remoteSupplierInfoProvider.GetOperationType(operationId);
        }
        /// <summary>
        /// Returns false without a proxy, the same as an operation that is not running.
        /// </summary>
        public bool IsOperationRunning(string operationId)
        {
            if (remoteSupplierInfoProvider == null)
            {
                return false;
            }

            return remoteSupplierInfoProvider.IsOperationRunning(operationId);
        }
        /// <summary>
        /// Nullable state for the same reason as GetOperationType.
        /// </summary>
        public Melrovex.Common.OperationState? GetOperationState(string operationId)
        {
            if (remoteSupplierInfoProvider == null)
            {
                return null;
            }

            return remoteSupplierInfoProvider.GetOperationState(operationId);
        }
        /// <summary>
        /// Studio export, import and update take DeviceInfoObject lists or a path and forward them
        /// as they are.
        /// </summary>
        public string ExportStudioDataModels(string language, List<Melrovex.Common.ServiceObjects.DeviceInfoObject> modelNumbers, string path)
        {
            if (remoteSupplierInfoProvider == null)
            {
                return null;
            }
            return remoteSupplierInfoProvider.ExportStudioDataModels(language, modelNumbers, path);
        }
        public string ImportStudioDataModels(string language, string path)
        {
            if (remoteSupplierInfoProvider == null)
            {
                return null;
            }
            return remoteSupplierInfoProvider.ImportStudioDataModels(language, path);
        }
        public string UpdateStudioDataModels(string language, List<Melrovex.Common.ServiceObjects.DeviceInfoObject> modelNumbers)
        {
            if (remoteSupplierInfoProvider == null)
            {
                return null;
            }
            return remoteSupplierInfoProvider.UpdateStudioDataModels(language, modelNumbers);
        }

        /// <summary>
        /// Forwards to the overload of CheckAccessToRemotePath that takes no credentials.
        /// </summary>
        public string CheckAccessToRemotePath(string language, string path)
        {
            if (remoteSupplierInfoProvider == null)
            {
                return null;
            }
            return remoteSupplierInfoProvider.CheckAccessToRemotePath(language, path);
        }

        /// <summary>
        /// Calls the CheckAccessToRemotePath overload that takes AuthData. The separate method name
        /// gives COM clients a distinct entry point for that overload.
        /// </summary>
        public string CheckAccessToRemotePathWithCredentials(string language, String path, AuthData authData)
        {
            if (remoteSupplierInfoProvider == null)
            {
                return null;
            }
            return remoteSupplierInfoProvider.CheckAccessToRemotePath(language, path, authData);
        }


        /// <summary>
        /// Returns the stored RemoteCredential for a template name, or null without a proxy.
        /// </summary>
        public RemoteCredential GetRemoteCredentialsForTemplate(String templateName)
        {
            if (remoteSupplierInfoProvider == null)
            {
                return null;
            }
            return remoteSupplierInfoProvider.GetRemoteCredentialsForTemplate(templateName);
        }
        public string SetServiceCredentials(string language, RemoteCredential credential, string path)
        {
            if (remoteSupplierInfoProvider == null)
            {
                return null;
            }
            return remoteSupplierInfoProvider.SetServiceCredentials(language, credential, path);
        }
        /// <summary>
        /// Builds a RemoteCredential whose AuthObject is a StdAuthData made from the username and
        /// password. It then calls the same remote SetServiceCredentials as the method above, so
        /// COM clients can pass two strings instead of building a credential object.
        /// </summary>
        public string SetServiceUsernameAndPassword(string language, string username, string password, string path)
        {
            if (remoteSupplierInfoProvider == null)
            {
                return null;
            }
            return remoteSupplierInfoProvider.SetServiceCredentials(language, new RemoteCredential { AuthObject = new StdAuthData(username, password) }, path);
        }

        /// <summary>
        /// Returns false without a proxy, which cannot be told apart from a remote result of access
        /// denied.
        /// </summary>
        public bool GetAccessResultByOperationId(string operationId)
        {
            if (remoteSupplierInfoProvider == null)
            {
                return false;
            }
            return remoteSupplierInfoProvider.GetAccessResultByOperationId(operationId);
        }
        /// <summary>
        /// Asks the server to disconnect from the given remote path. Returns false without a proxy.
        /// </summary>
        public bool DisconnectFromRemote(string path)
        {
            if (remoteSupplierInfoProvider == null)
            {
                return false;
            }
            return remoteSupplierInfoProvider.DisconnectFromRemote(path);
        }

        /// <summary>
        /// Checks access to the server chosen automatically for the language. The result string
        /// comes from the remote side.
        /// </summary>
        public string CheckAccessToAutoRemoteServer(string language)
        {
            if (remoteSupplierInfoProvider == null)
            {
                return null;
            }
            return remoteSupplierInfoProvider.CheckAccessToAutoRemoteServer(language);
        }
        /// <summary>
        /// Returns the name or path of the source that the given operation is checking, or null
        /// without a proxy.
        /// </summary>
        public string GetCheckingSourceNameOrPath(string operationId)
        {
            if (remoteSupplierInfoProvider == null)
            {
                return null;
            }
            return remoteSupplierInfoProvider.GetCheckingSourceNameOrPath(operationId);
        }

        #endregion
    }
}
