using System.IO;
using System.Reflection;

namespace CommonsLib
{
    /// <summary>
    /// Temporary folders of the running program: one folder per program under the system temp folder, which the
    /// program deletes as a whole when it closes.
    /// </summary>
    public static class PathUtils
    {
        /// <summary>
        /// The program's temp folder, created when missing.
        /// </summary>
        public static string GetAppTempFolder()
        {
            Assembly entry = Assembly.GetEntryAssembly();
            string folder = Path.Combine(Path.GetTempPath(), entry != null ? entry.GetName().Name : "CommonsLib");
            Directory.CreateDirectory(folder);
            return folder;
        }

        /// <summary>
        /// A new folder name inside the program's temp folder; the folder itself is not created.
        /// </summary>
        public static string GetUniqueTempFolder()
        {
            string folder;
            do
            {
                folder = Path.Combine(GetAppTempFolder(), Path.GetRandomFileName());
            }
            while (Directory.Exists(folder) || File.Exists(folder));
            return folder;
        }
    }
}
