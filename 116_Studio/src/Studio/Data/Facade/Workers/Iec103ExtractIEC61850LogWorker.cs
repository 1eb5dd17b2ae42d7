/*
 * Downloads a device's data-map log over a client connection and files it into a studio folder.
 * OnDoWork resolves the device's Ethernet address from its default-port connection proxy, checks
 * the connection, picks a local name, downloads the remote file into a temp directory, converts
 * its line endings and hands it to AddFileToSystem. AddFileToSystem copies the file into the
 * folder and registers a DataFile, calling GetNewFileName when the name is already taken.
 * GetLogFileName asks the device for its SCL details to build the local file name. Progress and
 * failure are reported through the base worker's ChangeMessage and Succeeded.
 */
using System;
using System.IO;
using System.ComponentModel;
using System.Collections.Generic;
using System.Linq;

using Studio.Data.Facade.StorageManager;
using Studio.Data.Library;
using Studio.Data.Model;
using Studio.Data.Model.Configuration;
using Melrovex.Globalization;
using Studio.Data.Library.Device.Connection;
using Studio.Data.Model.Configuration.Connection;
using System.Diagnostics;
using Studio.Data.Driver.Command.Iec103;
using Studio.Logger;
using Studio.View.Module.IEC103;

namespace Studio.Data.Facade.Workers
{
    /// <summary>
    /// Worker background that allows to extract IEC61850 log files dumped by IEC103 devices
    /// </summary>
    public class Iec103ExtractIEC61850LogWorker : ExtractIEC61850LogWorker
    {
        #region private const

        /// <summary>
        /// Fixed remote path that is always downloaded, whatever local name is chosen.
        /// </summary>
        private const String DEVICE_LOG_PATH = "/ram0/datamapout.cfg";
        private const String LOG_FILE_EXTENSION = ".log";
        /// <summary>
        /// Local name used when the device gives no usable name.
        /// </summary>
        private const String DEFAULT_LOG_FILE_NAME = "datamapout.log";
        #endregion

        #region constructor & destructor

        /// <summary>
        /// IEC 61850 log worker.
        /// </summary>
        /// <param name="facade">Data facade</param>
        /// <param name="device">IEC61850 device</param>
        /// <param name="folderProxy">Folder destination in studio data base</param>
        public Iec103ExtractIEC61850LogWorker(IDataFacade facade, DataDevice device, IFileFolderProxy folderProxy)
            : base(facade, device, folderProxy)
        {
        }
        #endregion

        #region overrides

        /// <summary>
        /// Downloads the log file from the device and adds it to the destination folder
        /// </summary>
        /// <param name="e">Work event</param>
        protected override void OnDoWork(DoWorkEventArgs e)
        {
            // The base work runs before any of this worker's own steps.
            base.OnDoWork(e);

            var client = new P30SftpClient();
            try
            {
                var sAddress = String.Empty;

                // The proxy is stored in ConnectionProxy before TestConnection is called further
                // down, and GetLogFileName also uses it.
                IConnectionProxy connProxy = Data.Facade.Toolbox.GetDefaultConnectionProxy(Device.DefaultPort, DataFacade);
                if (connProxy != null)
                {
                    DataEthernetConnection dataConnection = connProxy.Data as DataEthernetConnection;
                    if (dataConnection != null)
                    {
                        sAddress = dataConnection.EthernetAddress;
                    }
                    ConnectionProxy = connProxy;
                }

                // An empty address results when there is no proxy or its data is not a
                // DataEthernetConnection, and the work then ends here as failed.
                if (String.IsNullOrEmpty(sAddress))
                {
                    base.ChangeMessage(LanguageResources.GetString("CouldNotFindAddress"));
                    base.Succeeded = false;
                    return;
                }
                bool result = true;
                string errorMessage = String.Empty;

                String remoteLogFilePath = DEVICE_LOG_PATH;

                String tempPath = Path.Combine(Path.Combine(Path.GetTempPath(), "Zallanex Electric"), "FennoZa S1 Studio");
                if (!Directory.Exists(tempPath))
                {
                    Directory.CreateDirectory(tempPath);
                }

                if (!TestConnection())
                {
                    base.ChangeMessage(LanguageResources.GetString("ConnectionFail"));
                    base.Succeeded = false;
                    return;
                }

                string fileName = GetLogFileName(connProxy);
                // A name containing characters that are invalid in a file name, such as a slash,
                // is replaced by the default so that the Path.Combine below stays inside the temp
                // directory.
                if (String.IsNullOrEmpty(fileName) || fileName.IndexOfAny(Path.GetInvalidFileNameChars()) >= 0)
                {
                    fileName = DEFAULT_LOG_FILE_NAME;
                }

                string tempFileName = Path.Combine(tempPath, fileName);
                // An earlier download of the same name is removed so that the existence check
                // after the download reflects this run only.
                if (System.IO.File.Exists(tempFileName))
                {
                    System.IO.File.Delete(tempFileName);
                }

                base.ChangeMessage(String.Format("{0}...", LanguageResources.GetString("ExtractingLog")));
                if (!client.IsConnected)
                {
                    result = client.Connect(sAddress, out errorMessage);
                }

                if (result)
                {
                    try
                    {
                        result = client.DownloadFromDevice(remoteLogFilePath, tempFileName, out errorMessage);

                        // Nothing is added if the user canceled during the download, and Succeeded
                        // is left as it was.
                        if (result && System.IO.File.Exists(tempFileName) && !base.Canceled)
                        {
                            // Each LF becomes CRLF, so a file with lines "a\nb" is rewritten as
                            // "a\r\nb".
                            System.IO.File.WriteAllText(tempFileName, System.IO.File.ReadAllText(tempFileName).Replace("\n", "\r\n"));

                            if (AddFileToSystem(tempFileName))
                            {
                                base.Succeeded = true;
                            }
                        }
                    }
                    catch (Exception)
                    {
                    }
                    // Every path past a successful connect returns here, so the message below is
                    // shown only when the connection could not be opened.
                    return;
                }
                base.ChangeMessage(LanguageResources.GetString("OpeningConnectionFailed"));
                base.Succeeded = false;

            }
            catch (Exception)
            {
            }
            finally
            {
                // The client is disconnected on every exit path, including the early returns.
                if (client.IsConnected)
                {
                    client.Disconnect();
                }
            }
        }
        #endregion

        #region Private Method

        /// <summary>
        /// Add the extracted log file to folder in studio
        /// </summary>
        /// <param name="sourceFilePath">Path of the extracted log file</param>
        private bool AddFileToSystem(String sourceFilePath)
        {
            // Returns true only when both the copy and the insertion into the main container
            // complete.
            bool added = false;
            String initialName = Path.GetFileName(sourceFilePath);
            String fileName = initialName;
            String destinationFilePath = Path.Combine(FileUtilities.GetFullPath(FolderProxy.Data), fileName);

            base.ChangeMessage(string.Format("{0}: {1}...", LanguageResources.GetString("AddingAFile"), initialName));
            // When the folder already has an element with this name, a new one is requested, and
            // an empty result stops the add before anything is copied.
            if (StorageUtils.ContainsName(initialName, FolderProxy.TypedData.Elements))
            {
                base.ChangeMessage(string.Format("{0}: {1}...", LanguageResources.GetString("ElementAlreadyExist"), fileName));
                base.ChangeMessage(string.Format("{0}: {1}...", LanguageResources.GetString("Renaming"), fileName));
                fileName = GetNewFileName(fileName);
                if (String.IsNullOrEmpty(fileName))
                {
                    return false;
                }
                base.ChangeMessage(string.Format("{0}: {1}.", LanguageResources.GetString("FileRenamed"), fileName));
                destinationFilePath = Path.Combine(FileUtilities.GetFullPath(FolderProxy.Data), fileName);
            }

            try
            {
                // Copying overwrites any file left on disk with the same name in the folder
                // directory.
                System.IO.File.Copy(sourceFilePath, destinationFilePath, true);
                DataFacade.MainContainer.Insert(new DataFile(-1, fileName, FolderProxy.Data), FolderProxy.Data);
                added = true;
            }
            catch (Exception ex)
            {
                String message = string.Format("{0} {1}...", LanguageResources.GetString("CannotImportThisItem"), initialName);
                base.ChangeMessage(message);
                Trace.WriteLine(ex.ToString(), "Iec103ExtractIEC61850LogWorker AddFileToSystem exception");
                EventLogger.Instance.WriteException(ex);
            }
            return added;
        }

        /// <summary>
        /// Give new name for log file
        /// </summary>
        /// <returns>New file name</returns>
        private String GetNewFileName(String oldFileName)
        {
            // Path.GetExtension keeps the leading dot, e.g. ".log", and the dot is stripped
            // because GetNextFileName is given the bare extension.
            var extension = Path.GetExtension(oldFileName);
            var nextNumber = 0;
            var newPath = string.Empty;
            var exist = false;

            if (extension.StartsWith("."))
            {
                extension = extension.Remove(0, 1);
            }
            // Find something to rename
            do
            {
                exist = false;
                newPath = FileUtilities.GetNextFileName(FolderProxy.Path, Path.GetFileNameWithoutExtension(oldFileName), extension.ToString(), nextNumber, out nextNumber, true);
                var newName = Path.GetFileName(newPath);
                // The new file must not exist in the folder
                foreach (DataFile valuesFile in FolderProxy.TypedData.Elements)
                {
                    // Names are compared case-insensitively, so "Datamapout.log" counts as taken
                    // when "datamapout.log" exists.
                    if (valuesFile.Name.Equals(newName, StringComparison.OrdinalIgnoreCase))
                    {
                        exist = true;
                        break;
                    }
                }
            } while (exist);

            // Only the name part is returned, and the caller combines it with the folder's full
            // path.
            return Path.GetFileName(newPath);
        }
        /// <summary>
        /// Builds the local log name from the first SCL detail value, e.g. " bay1 " becomes
        /// "bay1.log". Returns an empty string when the details fail to load, are empty, or the
        /// first value is null or empty, and OnDoWork then falls back to the default name.
        /// </summary>
        private string GetLogFileName(Studio.Data.Library.Device.Connection.IConnectionProxy connProxy)
        {
            string result = String.Empty;
            AIec103CommandControl cmdControl = new AIec103CommandControl(connProxy);
            if (cmdControl.LoadSclDetails() && cmdControl.SclDetails.Count > 0)
            {
                string fileName = cmdControl.SclDetails.First().Value;
                if (!string.IsNullOrEmpty(fileName))
                {
                    result = fileName.Trim() + LOG_FILE_EXTENSION;
                }
            }
            // The command control is disposed once the name has been read.
            cmdControl.Dispose();
            return result;
        }
        #endregion
    }
}
