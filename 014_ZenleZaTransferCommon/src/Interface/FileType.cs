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
        Cid,
        /// <summary>
        /// MCL file
        /// </summary>
        Mcl
    };
}
