/*
 * Builds the shared temp-storage path under the system temp path without creating it.
 */
using System.IO;

namespace VelraBex.Common.Common.Utils
{
    public static class DirectoryHelper
    {
        public static string GetTemporaryStorageDirectory()
        {
            return Path.Combine(Path.GetTempPath(), "eSetup VelraBex");
        }
    }
}
