namespace Melrovex.Registry
{
    /// <summary>
    /// Defines the branches of the application's registry.
    /// </summary>
    public enum AppRegistryEnum
    {
        /// <summary>
        /// Opens a subkey from the Local Machine branch.
        /// </summary>
        LocalMachine = 0,
        /// <summary>
        /// Opens a subkey from the current user's branch.
        /// </summary>
        CurrentUser = 1
    }
}
