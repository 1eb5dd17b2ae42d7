namespace DataModel.SmartSetup
{
    /// <summary>
    /// Dependencies can be recursive, they overlap up to 2 levels, this class determines if they are AND or OR
    /// </summary>
    public enum DependenciesOperator
    {
        /// <summary>
        /// The default value, left when no AND or OR has been set.
        /// </summary>
        Undefinied,
        Or,
        And,
    }
}
