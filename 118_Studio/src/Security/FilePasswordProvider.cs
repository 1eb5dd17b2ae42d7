/*
 * Stores one password hash in a text file in a directory given to the constructor, by default the
 * common application data folder. A saved file may start with a "Version:2.0" line followed by the
 * hash, or hold only the hash, and both read methods accept either layout. A newly created file is
 * also given read access for the built-in Users group.
 */
using System;
using System.Windows.Forms;
using System.IO;
using System.Security.AccessControl;
using System.Security.Principal;
using Melrovex.Common;

namespace Studio.Security
{
    public class FilePasswordProvider : IPasswordProvider
    {
        /// <summary>
        /// Despite the .bin extension, the file is written and read as text lines.
        /// </summary>
        private const string PasswordFileName = "Configuration.bin";

        private const string VersionString = "Version:";
        private const string VersionNumber = "2.0";

        /// <summary>
        /// Chains to the path constructor using the application's company, product name and version
        /// to locate the directory.
        /// </summary>
        public FilePasswordProvider()
            : this(
                AppData.CommonAppDataPath(Application.CompanyName, Application.ProductName,
                    Application.ProductVersion))
        {
           
        }

        private string mPasswordFilePath = string.Empty;

        public FilePasswordProvider(string directoryPath)
        {
            mPasswordFilePath = Path.Combine(directoryPath, PasswordFileName);
        }
       

        public bool PasswordHashStorageIsValid
        {
            get
            {
                var passwordFile = new FileInfo(mPasswordFilePath);
                // A missing or zero-length file counts as invalid storage.
                return (passwordFile.Exists && (passwordFile.Length > 0));
            }
        }

        public string ReadPasswordHash()
        {
            try
            {
                using (var streamReader = new StreamReader(mPasswordFilePath))
                {
                    string passwordHash = string.Empty;

                    // Empty lines are dropped, so for "Version:2.0", a newline and "ABC" the
                    // content is ["Version:2.0", "ABC"], and "ABC" is returned.
                    var content = streamReader.ReadToEnd().Split(new[] {Environment.NewLine}, StringSplitOptions.RemoveEmptyEntries);
                    if (content.Length > 1 && content[0].StartsWith(VersionString))
                    {
                        passwordHash = content[1];
                    }
                    else
                    {
                        // A file without the version prefix yields its first line; an empty file
                        // makes content[0] throw, which is wrapped below.
                        passwordHash = content[0];
                    }

                    return passwordHash;
                }
            }
            catch (Exception e)
            {
                throw new FilePasswordProviderException("ReadPasswordHash failed", e);
            }
        }

        public string ReadVersion()
        {
            try
            {
                using (var streamReader = new StreamReader(mPasswordFilePath))
                {
                    string version = string.Empty;

                    var content = streamReader.ReadToEnd().Split(new[] { Environment.NewLine }, StringSplitOptions.RemoveEmptyEntries);
                    if (content.Length > 1 && content[0].StartsWith(VersionString))
                    {
                        // Returns the whole first line, prefix included, for example
                        // "Version:2.0"; the result stays empty when there is no version line or
                        // no hash line after it.
                        version = content[0];
                    }
                    return version;
                }
            }
            catch (Exception e)
            {
                throw new FilePasswordProviderException("ReadVersion failed", e);
            }
        }

        public void SavePasswordHash(string hash, bool withVersion)
        {
            // Creates the folder first, since StreamWriter cannot create missing directories.
            if (!Directory.Exists(Path.GetDirectoryName(mPasswordFilePath)))
                Directory.CreateDirectory(Path.GetDirectoryName(mPasswordFilePath));
            bool passwordFileDidNotExist = false;

            if (!File.Exists(mPasswordFilePath))
            {
                passwordFileDidNotExist = true;
            }
            try
            {
                // StreamWriter overwrites any existing file rather than appending, so each save
                // replaces the previous hash.
                using (var streamWriter = new StreamWriter(mPasswordFilePath))
                {
                    if (withVersion)
                    {
                        // With withVersion, "ABC" is written as "Version:2.0", a newline, then
                        // "ABC", the layout ReadPasswordHash and ReadVersion recognise.
                        hash = string.Format("{0}{1}{2}{3}", VersionString, VersionNumber, Environment.NewLine, hash);
                    }
                    streamWriter.Write(hash);
                }

                // Access rules are added only when this call created the file, and any failure
                // doing so is ignored.
                if (passwordFileDidNotExist)
                {
                    try
                    {
                        var everyone = new SecurityIdentifier(WellKnownSidType.BuiltinUsersSid, null).Translate(typeof(NTAccount)).ToString();
                        var fileSecurity = File.GetAccessControl(mPasswordFilePath);

                        fileSecurity.AddAccessRule(new FileSystemAccessRule(everyone, FileSystemRights.Read, AccessControlType.Allow));

                        File.SetAccessControl(mPasswordFilePath, fileSecurity);
                    }
                    catch { }
                }
            }
            catch (Exception e)
            {
                throw new FilePasswordProviderException("SavePasswordHash failed", e);
            }
        }

        public bool CheckIfPasswordStorageIsAccessedForTheFirstTime()
        {
            DateTime appTimestamp = File.GetLastWriteTime(Application.ExecutablePath);
            DateTime passwordFileTimestamp = File.GetLastWriteTime(mPasswordFilePath);
            // True only when the executable's last write time and the password file's equal each
            // other exactly; File.GetLastWriteTime returns a fixed default time instead of
            // throwing when the file is missing.
            return (appTimestamp.CompareTo(passwordFileTimestamp) == 0);
        }

    }
}
