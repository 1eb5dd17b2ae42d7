/*
 * Opens an SFTP session to a device, checks for and downloads single files from it, and closes the
 * session again, all through one SSH.NET SftpClient kept in a field. Connect reads an encoded
 * connection string from the application settings and decodes it with TextHandler, using the two
 * constants joined as the key text. It then splits the decoded text on underscores and hands two
 * of the pieces to _Connect, which builds the client and stores it. DownloadFromDevice and
 * IsFileAvailable only work on that stored client, so a successful Connect must come first.
 * Disconnect ends the session.
 */
using System;
using System.IO;
using System.Threading;
using Renci.SshNet;
using Renci.SshNet.Common;
using Renci.SshNet.Sftp;
using Studio.Settings.Properties;

namespace Studio.View.Module.IEC103
{
    using Settings = Studio.Settings.Properties.Settings;

    public class P30SftpClient
    {
        /// <summary>
        /// The two constants are joined as FILE_OPEN + FILE_CLOSE to form the key text passed to
        /// TextHandler.GetText.
        /// </summary>
        public const string FILE_OPEN = "KEY_PART_1";
        public const string FILE_CLOSE = "KEY_PART_2";

        /// <summary>
        /// Null until _Connect runs; after that it holds the latest client, including one whose
        /// connect attempt failed.
        /// </summary>
        SftpClient sftpClient;

        public bool Connect(string host, out string error)
        {
            string connectionPort = "";
            string password = "";
            bool success = false;
            // Preset so that when a session is already open the method returns false with this
            // message and makes no new attempt.
            error = "Error: SFTP client is already connected";

            // A new client is built only when none exists yet or the previous one is no longer
            // connected.
            if (sftpClient == null || sftpClient.IsConnected == false)
            {
                string secretString = Settings.Default.P30SftpClientConnectionString;
                string crypto = "";
                
                TextHandler asTextHandler = new TextHandler();
                success = asTextHandler.GetText(FILE_OPEN + FILE_CLOSE, secretString, out crypto);
                // The decoded text is read as underscore-separated fields, for example
                // "f0_f1_f2_f3" yields "f1" at index 1 and "f3" at index 3. Text with fewer than
                // four fields throws IndexOutOfRangeException, which this method does not catch.
                string[] substrings = crypto.Split('_');

                // Cleared here, so a failed decode returns false with an empty error string.
                error = "";
                if (success == true)
                {
                    connectionPort = substrings[1];
                    password = substrings[3];

                    success = _Connect(host, connectionPort, password, out error);
                }
            }

            return success;
        }

        /// <summary>
        /// Creates a new SftpClient, replacing any earlier one, and connects it. Exceptions are
        /// turned into the error text, so the caller always gets a bool and never an exception.
        /// </summary>
        private bool _Connect(string host, string port, string accesss, out string error)
        {
            var success = false;
            error = "";
            string errorSftpClient = "";

            try
            {
                ConnectionInfo connectionInfo = new PasswordConnectionInfo(host, port, accesss);
                connectionInfo.Timeout = TimeSpan.FromSeconds(30);

                sftpClient = new SftpClient(host, port, accesss);
                // The handler writes into the local errorSftpClient, which is captured by the
                // closure.
                sftpClient.ErrorOccurred += delegate (object obj, ExceptionEventArgs eventArgs)
                {
                    errorSftpClient = "Error: " + eventArgs.Exception?.ToString();
                };

                error = errorSftpClient;
                sftpClient.Connect();
                // Success is true only when error is still empty; when Connect throws, control
                // skips straight to the catch and success stays false.
                success = String.IsNullOrEmpty(error);

            }
            catch (Exception e)
            {
                // Some exceptions have an empty message, so a fallback text naming the host is
                // used for them.
                if (String.IsNullOrEmpty(e.Message))
                {
                    error = "Exception: SFTP can not connect to" + host;
                }
                else
                {
                    error = e.Message;
                }
            }

            return success;
        }

        public bool IsConnected
        {
            // Reports false when no connect attempt has been made yet, so it is safe to call
            // before Connect.
            get { return (sftpClient == null ? false : sftpClient.IsConnected); }
        }

        /// <summary>
        /// Returns an empty string on success and the exception message otherwise. Called before
        /// any Connect, the null field raises an exception that is caught, so its message is
        /// returned.
        /// </summary>
        public string Disconnect()
        {

            string _error = "";

            try
            {
                if (sftpClient.IsConnected)
                {
                    sftpClient.Disconnect();
                }
            }
            catch (Exception e)
            {
                _error = e.Message;
            }

            return _error;
        }

        public bool DownloadFromDevice(string devicePath, string pcDestination, out string error)
        {
            bool success = false;
            Stream fileStream = null;
            error = "Error: SFTP client is not connected";

            if (sftpClient != null && sftpClient.IsConnected == true)
            {
                error = "";
                try
                {
                    // Splits the device path at its last slash, for example "/data/log.txt" gives
                    // the directory "/data" and the name "log.txt". A path with no slash makes
                    // Substring throw, and the catch below reports the error.
                    int pos = devicePath.LastIndexOf('/');
                    string fileSystemName = devicePath.Substring(0, pos);
                    string fileName = devicePath.Substring(pos + 1);
                    success = IsFileAvailable(fileSystemName, fileName);

                    if (success == true)
                    {
                        if (File.Exists(pcDestination) && ((File.GetAttributes(pcDestination) & FileAttributes.Directory) == FileAttributes.Directory))
                        {
                            error = "Error: provided path is a directory, not a file";
                            success = false;
                        }

                        if (success == true)
                        {
                            // File.Create overwrites an existing file at the destination, and the
                            // SFTP content is written into that stream.
                            fileStream = File.Create(pcDestination);
                            sftpClient.DownloadFile(devicePath, fileStream, null);
                            fileStream.Close();
                        }
                    }
                    else
                    {
                        error = "File not available, file = " + devicePath;
                    }
                }
                catch (Exception e)
                {
                    if (String.IsNullOrEmpty(e.Message))
                    {
                        error = "Exception: SFTP can not execute command DownloadFile() from destination = " + devicePath;
                    }
                    else
                    {
                        error = e.Message;
                    }

                    // On any failure the partly written local file is closed and then deleted, so
                    // the caller does not get a half-downloaded file.
                    if (fileStream != null)
                    {
                        fileStream.Close();
                    }

                    if (File.Exists(pcDestination))
                    {
                        File.Delete(pcDestination);
                    }

                    success = false;
                }
            }

            return success;
        }

        /// <summary>
        /// Lists the remote directory and compares each entry name with the trimmed file name,
        /// which is an exact, case-sensitive match. Any error while listing, such as a missing
        /// directory, yields false.
        /// </summary>
        public bool IsFileAvailable(string fileSystemName, string fileName)
        {
            var success = false;

            try
            {
                var files = sftpClient.ListDirectory(fileSystemName);
                foreach (var file in files)
                {
                    if (file.Name.Equals(fileName.Trim()))
                    {
                        success = true;
                    }
                }
            }
            catch (Exception)
            {
            }

            return success;
        }
    }
}
