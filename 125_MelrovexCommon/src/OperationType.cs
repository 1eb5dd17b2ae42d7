namespace Melrovex.Common
{
    /// <summary>
    /// Kind of long operation run by the data-model service.
    /// </summary>
    public enum OperationType
    {
        CheckAccessToRemotePath,
        CheckServerIndex,
        ClearTemporaryStorage,
        CreateDMsTemplate,
        CreateDataModelsTemplate,
        ExportDataModelTemplate,
        ExportDataModels,
        ExportStudioDataModels,
        GetLocalIndex,
        GetLocalServerIndex,
        GetRemoteIndex,
        GetRemoteServerIndex,
        ImportDataModels,
        ImportDataModelsList,
        ImportStudioDataModels,
        IndexingLocalDMs,
        IndexingRemoteDMs,
        Install,
        InstallBundleDataModels,
        InstallDataModels,
        LocalIndex,
        LocalStorageIndexing,
        ReadLocalData,
        ReadRemoteData,
        RemoteIndex,
        RemoteStorageIndexing,
        Remove,
        RemoveBundleDataModels,
        ServiceCredentials,
        UninstallDataModels,
        UpdateStudioDataModels,
        ValidateRemoteServer,
        ValidateServer
    }
}
