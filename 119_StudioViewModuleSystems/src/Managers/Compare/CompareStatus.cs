namespace Studio.View.Module.Systems.Managers.Compare
{
    /// <summary>
    /// Status of compare tree.
    /// </summary>
    public enum CompareStatus
    {
        /// <summary>
        /// In default not processed yet.
        /// </summary>
        Unknown = 0,

        /// <summary>
        /// Identical nodes compared with some files version.
        /// </summary>
        UpToDate = 1,

        /// <summary>
        /// Nodes compared with some files version.
        /// </summary>
        Diff = 2,

        /// <summary>
        /// Difference in nested files.
        /// </summary>
        NestedDiff = 3,

        /// <summary>
        /// File or folder exists only in compared system.
        /// </summary>
        MainMissing = 4,

        /// <summary>
        /// File or folder exists only in main system.
        /// </summary>
        ComparedMissing = 5
    }
}
