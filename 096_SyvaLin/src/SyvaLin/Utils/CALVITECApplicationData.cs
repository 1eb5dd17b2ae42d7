using System;
using System.IO;
using System.Linq;
using Microsoft.Win32;

/*  Class creating and saving data for all communication between modules and tools - special case for tsl wich is not compatible with UTF-8 char path  */
namespace SyvaLin.Utils
{
    /// <summary>
    /// All state is static and shared by every caller in the process; the created flags record
    /// which folders this session made so only those are removed.
    /// </summary>
    public class CalvitecApplicationData
    {
        /*  flags for removing  */
        private static bool createdTemp = false;
        private static bool createdCalvitec = false;
        private static string tempPath = "";
        private static string defaultPath = "";

        /*  get a path   */
        public static string Get()
        {
            try
            {
                defaultPath = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), "Zallanex Electric", "SyvaLin");
                // Any character outside printable ASCII (32 to 126) sends the session to
                // C:\temp\SyvaLin instead of the machine-wide folder.
                if (defaultPath.Any(c => c < 32 || c > 126))
                {
                    defaultPath = GetPrivateAnsiCharDirectory();
                }
                else if (Directory.Exists(defaultPath) == false)
                {
                    Directory.CreateDirectory(defaultPath);
                    createdCalvitec = true;
                }
            }
            catch (Exception)
            {
                defaultPath = GetPrivateAnsiCharDirectory();
            }
            return defaultPath;  
        }
        /*  used only for tool to copy a file into default path. If the default path holds non-ASCII chars, it uses c: / temp / SyvaLin  */
        internal static string CopyToDefaultPath(string oriFileOrPath)
        {
            try
            {
                defaultPath = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), "Zallanex Electric", "SyvaLin");
                if (defaultPath.Any(c => c < 32 || c > 126))
                {
                    defaultPath = GetPrivateAnsiCharDirectory();
                }
                else if (Directory.Exists(defaultPath) == false)
                {
                    Directory.CreateDirectory(defaultPath);
                    createdCalvitec = true;
                }
                if (IsDiretory(oriFileOrPath))
                {
                    CopyFolder(oriFileOrPath, defaultPath);
                }
                else
                {
                    var fileToSave = new FileInfo(oriFileOrPath);
                    var newPath = Path.Combine(defaultPath, fileToSave.Name);
                    File.Copy(oriFileOrPath, newPath);
                    // defaultPath keeps pointing at the folder, so a later
                    // DeleteDefaultDirectory targets the folder it created.
                    return newPath;
                }
            }
            catch (Exception)
            {
                // On any failure, including a file that already exists at the destination, the
                // caller gets the fallback folder instead of the copied item.
                defaultPath = GetPrivateAnsiCharDirectory();
            }
            return defaultPath;
        }
        public static bool IsAscii(string file)
        {
            bool isUTF8 = false;
            // True only when every character is printable ASCII; an empty string also returns
            // true.
            if (file.All(c => c >= 32 && c <= 126))
            {
                isUTF8 = true;
            }
            return isUTF8;
        }
        /*  while using tool, dispose about default path used during app session  */
        public static bool DeleteDefaultDirectory(out string error)
        {
            bool result = false;
            error = "";
            try
            {
                if (createdTemp)
                {
                    if (tempPath.Trim() != "")
                    {
                        // Directory.Delete without recursion only succeeds on an empty folder, so
                        // the inner SyvaLin folder must be gone before C:\temp can be
                        // removed.
                        Directory.Delete(tempPath);
                    }
                    tempPath = "";
                }
                if (createdCalvitec)
                {
                    if (defaultPath.Trim() != "" && Directory.Exists(defaultPath))
                    {
                        Directory.Delete(defaultPath);
                    }                           
                    defaultPath = "";
                }
                result = true;
            }
            catch (Exception e)
            {
                result = false;
                error = e.Message;
            }
            return result;
        }
        /*  delete a file or a path  */
        public static bool Delete(string defaultFile, out string error)
        {
            bool result = false;
            error = "";
            try
            {
                if (IsDiretory(defaultFile))
                {
                    Directory.Delete(defaultFile);
                }
                else
                {
                    File.Delete(defaultFile);
                }
                // Removing the item also tries to remove the session folders; a failure there
                // makes the whole call return false even though the item was deleted.
                result = DeleteDefaultDirectory(out error);
            }
            catch (Exception e)
            {
                result = false;
                error = e.Message;
            }
            return result;
        }
        /*  get a path with ANSI char  */
        private static string GetPrivateAnsiCharDirectory()
        {
            // Creation is tracked per level, so C:\temp is flagged for removal only when this call
            // made it.
            tempPath = Path.Combine(@"C:\", "temp");
            if (Directory.Exists(tempPath) == false)
            {
                Directory.CreateDirectory(tempPath);
                createdTemp = true;
            }
            tempPath = Path.Combine(tempPath, "SyvaLin");
            if (Directory.Exists(tempPath) == false)
            {
                Directory.CreateDirectory(tempPath);
                createdCalvitec = true;
            }
            return tempPath;
        }
        /*  To find oit if a path is a folder or not  */
        private static bool IsDiretory(string s)
        {
            // File.GetAttributes throws when the path does not exist, so callers rely on their own
            // catch blocks.
            if ((File.GetAttributes(s) & FileAttributes.Directory) == FileAttributes.Directory)
                return true;

            return false;
        }
        /*  Copy a folder content  */
        public static void CopyFolder(string sourceFolder, string destFolder)
        {
            if (!Directory.Exists(destFolder))
                Directory.CreateDirectory(destFolder);
            string[] files = Directory.GetFiles(sourceFolder);
            foreach (string file in files)
            {
                string name = Path.GetFileName(file);
                string dest = Path.Combine(destFolder, name);
                // File.Copy without overwrite throws if a same-named file is already at the
                // destination, leaving a partial copy.
                File.Copy(file, dest);
            }
            string[] folders = Directory.GetDirectories(sourceFolder);
            foreach (string folder in folders)
            {
                string name = Path.GetFileName(folder);
                string dest = Path.Combine(destFolder, name);
                CopyFolder(folder, dest);
            }
        }
    }
}
