/*
 * Declares the contract that clients call on the data-model manager over the service's IPC
 * remoting channel. It covers reading local and remote indexes, installing, exporting and removing
 * data models, templates, server checks, and queries about long-running operations keyed by an
 * operation id string. WinService gets a proxy typed as this interface for the
 * RemoteDataModelsManager singleton it publishes, then calls GetLocalIndex and IsOperationRunning
 * through it at startup. Arguments and results cross the channel through the binary formatter at
 * TypeFilterLevel.Low, so any type added to a signature must be remotable at that level.
 */
namespace TORVATRA.WindowsService
{
    using Melrovex.Common.ServiceObjects;
    using TORVATRA.Driver.Common;
    using TORVATRA.Driver.Interface;
    using TORVATRA.Driver.ServiceClasses;
    using TORVATRA.Driver.ServiceSharedClasses;
    using Melrovex.Common;
    using System;
    using System.Collections.Generic;

    public interface IDataModelsManager
    {
        #region Common methods

        string Echo(string message);

        #region Index

        string GetFileSupplier(string language, string filePath);
        string GetRemoteIndex(string language, string path, AuthData authData, string downloadTempPath, int tryCount, bool checkIndex);
        /// <summary>
        /// Service startup treats the returned string as an operation id and polls
        /// IsOperationRunning with it. A null or empty result means startup does not wait for
        /// anything.
        /// </summary>
        string GetLocalIndex(string language);
        /// <summary>
        /// The methods taking an operationId look up state by that id, which the caller gets back
        /// from an earlier call on this interface.
        /// </summary>
        List<IElement> GetModelsList(string operationId);
        List<IElement> GetLocalModelsList();
        string GetIndexVersion(string operationId);

        #endregion

        #region Install/Export/Uninstall

        string ExportDataModels(string language, List<IModelFile> devices, string path, bool isCompatibleWithV32);
        string InstallDataModels(string language, List<IModelFile> devices, string mcdFileName, List<string> selectedLanguages, string downloadTempPath, int tryCount, int maxParallelDownloadConnections);
        string InstallDataModelsFromTemplate(string language, string templatename, string downloadTempPath, int tryCount, int maxParallelDownloadConnections);
        string ImportDataModelsList(string language, string path, string downloadTempPath);
        string GetCurrentFolderDriverUserComment();
        string GetCurrentFolderDriverDescriptionVersion();
        string RemoveDataModels(string language, List<IModelFile> fileToUnistall, List<IModelFile> dependenciesToCheck);

        #endregion

        #region Templates

        string CreateDMsTemplate(string language, List<IModelFile> devices, SourceData sourceData);
        string GetDMsTemplatePhisicalNameByOperationId(string operationId);

        #endregion

        #region Index

        string IndexDataModels(string language);
        string IndexRemoteDataModels(string language, string path);

        #endregion

        #endregion

        #region MDC Server methods

        #region Test server

        string ValidateServer(string language, string protocol, string urlToValidate, int tryCount, AuthData authData, bool askForCredentials);
        string CheckServerIndex(string language, string protocol, string urlToValidate, int tryCount, AuthData authData, bool askForCredentials, string tempReportsDataPath);

        #endregion

        #endregion

        #region PATH Source methods

        /// <summary>
        /// These operation queries are the polling side of the contract: callers start work with
        /// one call, then ask for messages, progress, type or state by id.
        /// </summary>
        List<ServiceMessage> GetOperationMessages(string operationId);
        int GetOperationProgress(string operationId);
        void CancelOperation(string operationId);
        string GetIdOfRunningOperation();
        /// <summary>
        /// The nullable return type lets the implementation return no value instead of an
        /// OperationType.
        /// </summary>
        OperationType? GetOperationType(string operationId);
        /// <summary>
        /// The startup wait loop in WinService ends only when this returns false or the remote call
        /// throws.
        /// </summary>
        bool IsOperationRunning(string operationId);
        OperationState? GetOperationState(string operationId);

        #region Index

        SourceData GetRemoteServer(string language);
        void SetRemoteServer(string language, SourceData sd);
        void SetProxyAuthenticationSettings(string language, bool useProxyAuthentication, string login, string password);
        string GetRemoteIndexCachePath(string language);
        void SetRemoteIndexCachePath(string language, string tempDownloadPath);
        string GetDefaultRemoteIndexCachePath(string language);
        string CheckAccessToRemotePath(string language, string remotePath);
        string CheckAccessToAutoRemoteServer(string language);
        string GetCheckingSourceNameOrPath(string operationId);
        string SetServiceCredentials(string language, RemoteCredential credential, string remotePath);
        bool DisconnectFromRemote(string remotePath);
        bool GetAccessResultByOperationId(string operationId);
        /// <summary>
        /// This overloads the two-argument CheckAccessToRemotePath above by adding explicit
        /// AuthData.
        /// </summary>
        string CheckAccessToRemotePath(string language, string path, AuthData authData);
        RemoteCredential GetRemoteCredentialsForTemplate(string templateName);

        #endregion

        #region Install/Export/Uninstall

        string ExportStudioDataModels(string language, List<DeviceInfoObject> devicesInfo, string path);
        string ImportStudioDataModels(string language, string path);

        #endregion

        #region Update

        string UpdateStudioDataModels(string language, List<DeviceInfoObject> devicesInfo);

        #endregion

        #endregion
    }
}
