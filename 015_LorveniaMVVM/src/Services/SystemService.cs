/*
 * Opens Windows Explorer on the folder containing a path, with that item selected, using
 * Explorer's /select switch.
 */
using System.Diagnostics;
using System.IO;
using Lorvenia.MVVM.Interface.Services;

namespace Lorvenia.MVVM.Services
{
    public class SystemService : ISystemService
    {
        private const string ExplorerExe = "explorer.exe";
        private static string ExplorerOpenFileParams = "/select,\"{0}\"";

        public void OpenAndShowInFolder(string path)
        {
            // FileInfo expands a relative path against the current directory, and the quotes
            // around it keep a path with spaces or commas as one item.
            FileInfo fi = new FileInfo(path);
            string args = string.Format(ExplorerOpenFileParams, fi.FullName);
            Process.Start(ExplorerExe, args);
        }
    }
}
