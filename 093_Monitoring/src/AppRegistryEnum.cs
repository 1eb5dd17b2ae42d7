namespace Monitoring
{
    /// <summary>
    /// Enum class to specify the desired location op the application registry key
    /// </summary>
    internal enum AppRegistryEnum
    {
        /// <summary>
        /// Inside the local machine
        /// </summary>
        LocalMachine = 0,
        /// <summary>
        /// Inside the current user
        /// </summary>
        CurrentUser = 1,
    }
}
