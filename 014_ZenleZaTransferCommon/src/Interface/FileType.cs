namespace ZenleZa.Transfer.Common.Interface
{
    /// <summary>
    /// Type of file.
    /// </summary>
    public enum FileType
    {
        /// <summary>
        /// CID file.
        /// </summary>
        CID,
        /// <summary>
        /// MCL file
        /// </summary>
        MCL
    };
}
