namespace Studio.Infrastructure
{
    #region IModule

    /// <summary>
    /// Implemented by all modules
    /// </summary>
    public interface IModule
    {
        string Name { get; }

        bool Installed{get;}

        /// <summary>
        /// Install and Uninstall return a bool to report success; Installed exposes the resulting
        /// state.
        /// </summary>
        bool Install();
        
        bool Uninstall();
    }

    #endregion // IModule
}
