namespace Studio.View.Module.Systems.TLV
{
    /// <summary>
    /// Enumeration of trees which configuration is synchronizing.
    /// </summary>
    public enum SyncTree
    {
        /// <summary>
        /// No explicit values; members number from zero in declared order.
        /// </summary>
        MainSystem,
        ComparedSystem,
        StatusTree,
    }
}
