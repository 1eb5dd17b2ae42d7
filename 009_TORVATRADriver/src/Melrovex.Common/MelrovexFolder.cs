namespace Melrovex.Common
{
    /// <summary>
    /// The folders of the installed product that the data-model manager reads and writes.
    /// </summary>
    public enum MelrovexFolder
    {
        Common,
        CommonApplicationData,
        Data,
        MelrovexTools,
        Models,
        ProgramData,
        RegistryKey_IEDModels,
        Store_CommonApplicationData,
        UserDataModel,
        UserLocal
    }
}
