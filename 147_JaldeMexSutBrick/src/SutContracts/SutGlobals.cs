using System;
using System.IO;

namespace JaldeMex.SutContracts
{
    public static class SutGlobals
    {
        /// <summary>
        /// Registry key (below HKEY_CURRENT_USER) whose value ServerUrl names the usage server.
        /// </summary>
        public const string RegistryPath = @"Software\JaldeMex\Sut";

        public const string ServerUrlValueName = "ServerUrl";

        /// <summary>
        /// Folder holding one sub-folder per client of the usage server.
        /// </summary>
        public static string FncStorageFolder
        {
            get { return Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData), "JaldeMex", "Sut"); }
        }
    }
}
