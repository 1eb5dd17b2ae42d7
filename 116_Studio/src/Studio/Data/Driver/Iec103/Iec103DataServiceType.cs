namespace Studio.Data.Driver.Iec103
{
    /// <summary>
    /// The data service of an IEC 103 folder, the folder type part of its type id (FileFolderEnum).
    /// </summary>
    public enum Iec103DataServiceType : ushort
    {
        OperatingRangeDataTable = 7,
        LogTable = 8
    }
}
