using System;
using System.Collections.Generic;
using Jet.OleDb;
using Melrovex.Common;
using TORVATRA.Driver.Common;
using TORVATRA.Driver.Interface;
using TORVATRA.Driver.ServiceClasses;
using TORVATRA.Driver.ServiceSharedClasses;

namespace TORVATRA
{
    /// <summary>
    /// The wizard's way to the data-model service: the service's COM object (ProgId
    /// TORVATRA.EnterpriseServices.IndexReaderCOMService.SE), created as CreateObject does and called late-bound.
    /// </summary>
    public class TORVATRAServiceProxy
    {
        private const string ServiceProgId = "TORVATRA.EnterpriseServices.IndexReaderCOMService.SE";

        private static readonly TORVATRAServiceProxy mInstance = new TORVATRAServiceProxy();

        private readonly Type mServiceType;

        private dynamic mService;

        private TORVATRAServiceProxy()
        {
            mServiceType = ComActivation.GetTypeFromProgID(ServiceProgId);
        }

        public static TORVATRAServiceProxy Instance
        {
            get { return mInstance; }
        }

        /// <summary>
        /// True when the COM object of the service can be created.
        /// </summary>
        public bool IsComServiceAvailable
        {
            get { return mServiceType != null; }
        }

        private dynamic Service
        {
            get { return mService ?? (mService = Activator.CreateInstance(mServiceType)); }
        }

        /// <summary>
        /// True when the service answers.
        /// </summary>
        public bool IsTorvatraServiceRunning()
        {
            try
            {
                return IsComServiceAvailable && Service.Echo("SEDMMWinService") == "SEDMMWinService";
            }
            catch (Exception)
            {
                return false;
            }
        }

        public string GetLocalIndex(string language) { return Service.GetLocalIndex(language); }

        public string GetRemoteIndex(string language, string path, AuthData authData, string downloadTempPath, int tryCount, bool checkIndex) { return Service.GetRemoteIndex(language, path, authData, downloadTempPath, tryCount, checkIndex); }

        public string IndexRemoteDataModels(string language, string path) { return Service.IndexRemoteDataModels(language, path); }

        public string IndexDataModels(string language) { return Service.IndexDataModels(language); }

        public string RemoveDataModels(string language, List<IModelFile> elementsToUninstall, List<IModelFile> elementsToDependencyCheck) { return Service.RemoveDataModels(language, elementsToUninstall, elementsToDependencyCheck); }

        public string InstallDataModels(string language, List<IModelFile> elementsToInstall, string mcdFileName, List<string> selectedLanguages, string downloadTempPath, int tryCount, int maxParallelDownloadConnections) { return Service.InstallDataModels(language, elementsToInstall, mcdFileName, selectedLanguages, downloadTempPath, tryCount, maxParallelDownloadConnections); }

        public string InstallDataModelsFromTemplate(string language, string templateName, string downloadTempPath, int tryCount, int maxParallelDownloadConnections) { return Service.InstallDataModelsFromTemplate(language, templateName, downloadTempPath, tryCount, maxParallelDownloadConnections); }

        public string ExportDataModels(string language, List<IModelFile> elements, string path, bool compatibleWithV32) { return Service.ExportDataModels(language, elements, path, compatibleWithV32); }

        public string ImportDataModelsList(string language, string path, string downloadTempPath) { return Service.ImportDataModelsList(language, path, downloadTempPath); }

        public string GetCurrentFolderDriverUserComment() { return Service.GetCurrentFolderDriverUserComment(); }

        public string GetCurrentFolderDriverDescriptionVersion() { return Service.GetCurrentFolderDriverDescriptionVersion(); }

        public string CheckAccessToRemotePath(string language, string remotePath) { return Service.CheckAccessToRemotePath(language, remotePath); }

        public string CheckAccessToRemotePath(string language, string path, AuthData authData) { return Service.CheckAccessToRemotePathWithCredentials(language, path, authData); }

        public RemoteCredential GetRemoteCredentialsForTemplate(string templateName) { return Service.GetRemoteCredentialsForTemplate(templateName); }

        public bool GetAccessResultByOperationId(string operationId) { return Service.GetAccessResultByOperationId(operationId); }

        public string SetServiceCredentials(string language, RemoteCredential credential, string path) { return Service.SetServiceCredentials(language, credential, path); }

        public string CreateDMsTemplate(string language, List<IModelFile> devices, SourceData sourceData) { return Service.CreateDMsTemplate(language, devices, sourceData); }

        public string GetDMsTemplatePhisicalNameByOperationId(string operationId) { return Service.GetDMsTemplatePhisicalNameByOperationId(operationId); }

        public bool IsOperationRunning(string operationId) { return Service.IsOperationRunning(operationId); }

        public OperationState? GetOperationState(string operationId) { return Service.GetOperationState(operationId); }

        public OperationType? GetOperationType(string operationId) { return Service.GetOperationType(operationId); }

        public int GetOperationProgress(string operationId) { return Service.GetOperationProgress(operationId); }

        public List<ServiceMessage> GetOperationMessages(string operationId) { return Service.GetOperationMessages(operationId); }

        public void CancelOperation(string operationId) { Service.CancelOperation(operationId); }

        public List<IElement> GetModelsList(string operationId) { return Service.GetModelsList(operationId); }

        public List<IElement> GetLocalModelsList() { return Service.GetLocalModelsList(); }

        public string GetIndexVersion(string operationId) { return Service.GetIndexVersion(operationId); }

        public string GetIdOfRunningOperation() { return Service.GetIdOfRunningOperation(); }

        public string ValidateServer(string language, string protocol, string urlToValidate, int tryCount, AuthData authData, bool askForCredentials) { return Service.ValidateServer(language, protocol, urlToValidate, tryCount, authData, askForCredentials); }

        public string CheckServerIndex(string language, string protocol, string urlToValidate, int tryCount, AuthData authData, bool askForCredentials, string tempReportsDataPath) { return Service.CheckServerIndex(language, protocol, urlToValidate, tryCount, authData, askForCredentials, tempReportsDataPath); }

        public SourceData GetRemoteServer(string language) { return Service.GetRemoteServer(language); }

        public void SetRemoteServer(string language, SourceData sourceData) { Service.SetRemoteServer(language, sourceData); }

        public void SetProxyAuthenticationSettings(string language, bool useProxyAuthentication, string login, string password) { Service.SetProxyAuthenticationSettings(language, useProxyAuthentication, login, password); }

        public string GetRemoteIndexCachePath(string language) { return Service.GetRemoteIndexCachePath(language); }

        public void SetRemoteIndexCachePath(string language, string path) { Service.SetRemoteIndexCachePath(language, path); }

        public string GetDefaultRemoteIndexCachePath(string language) { return Service.GetDefaultRemoteIndexCachePath(language); }
    }
}
