using System;
using System.IO;

namespace JaldeMex.SesuBrick
{
    /// <summary>
    /// Fixed values shared by the update agent and its library.
    /// </summary>
    public static class Constants
    {
        /// <summary>
        /// Product code under which the update agent itself is known to the servers.
        /// </summary>
        public static readonly Guid ProductCodeSesu = new Guid("6C1D3A52-7E0B-4F8A-9B61-2D5C8E4F7A13");

        /// <summary>
        /// Registry key (below HKEY_CURRENT_USER) of the agent's own settings.
        /// </summary>
        public const string RegistryPath = @"Software\JaldeMex\SoftwareUpdate";

        /// <summary>
        /// Per-user data folder: update histories and downloaded updates.
        /// </summary>
        public static string SesuLocalAppDataDirectory
        {
            get { return Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData), "JaldeMex", "SoftwareUpdate"); }
        }
    }
}
