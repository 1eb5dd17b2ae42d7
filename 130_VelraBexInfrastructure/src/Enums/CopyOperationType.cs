namespace VelraBex.Infrastructure.Enums
{
    /// <summary>
    /// The order matters: the copy code compares with &lt;= Defineval to pick the file-to-file kinds.
    /// </summary>
    public enum CopyOperationType
    {
        Analysis,
        Convert,
        Import,
        Export,
        Defineval,
        Device,
        DeviceLogicConvert,
        SynchronizeDeviceToFile,
        SynchronizeFileToDevice
    }
}
