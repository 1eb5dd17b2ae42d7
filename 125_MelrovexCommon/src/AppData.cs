using System;
using System.IO;

namespace Melrovex.Common
{
    /// <summary>
    /// Application data folders of a company's product: &lt;root&gt;\Company\Product\Version.
    /// </summary>
    public static class AppData
    {
        /// <summary>
        /// The per-user (roaming) application data folder; created when missing.
        /// </summary>
        public static string UserAppDataPath(string company, string product, string version)
        {
            return GetPath(Environment.SpecialFolder.ApplicationData, company, product, version);
        }

        /// <summary>
        /// The application data folder shared by all users; created when missing.
        /// </summary>
        public static string CommonAppDataPath(string company, string product, string version)
        {
            return GetPath(Environment.SpecialFolder.CommonApplicationData, company, product, version);
        }

        private static string GetPath(Environment.SpecialFolder root, string company, string product, string version)
        {
            string path = Path.Combine(Path.Combine(Path.Combine(Environment.GetFolderPath(root), company), product), version);
            Directory.CreateDirectory(path);
            return path;
        }
    }
}
