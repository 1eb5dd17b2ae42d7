/*
 * Background workers for extended-platform connections: one sends a list of files to the device,
 * one sends a single firmware file, and one converts a file from a device folder and imports the
 * result. The two send workers take the same path. OnDoWork calls the base and stores the status
 * from a private method that checks the connection type and the communication lock, tests the
 * connection, registers a progress callback, calls SendAndTransferFile, and unregisters the
 * callback in a finally block. The conversion worker copies its source into a temporary folder and
 * runs the converter's initialize, convert and finalize steps. It then copies the output into the
 * device folder and adds it to the model when the file is new.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.ComponentModel;
using System.Windows.Forms;

using Melrovex.Globalization;
using MindFusion.Common;

using Studio.Logger;
using Studio.Data.Model;
using Studio.Data.Driver.Iec103;
using Studio.Data.Driver.Iec103.ExtendedPlatform;

namespace Studio.View.Module.IEC103.Workers.ExtendedPlatform
{
    public class ExtPlatformSendFilesWorker : Studio.Data.Facade.Workers.ExtendedPlatform.AbstractExtPlatformWorker
    {
        /// <summary>
        /// Local paths to send. A path ending in .mtd is treated as a model file and sent under a
        /// name built from the device. A null or empty list makes SendFiles return Error at once.
        /// </summary>
        protected List<string> mFilesToSend;
        /// <summary>
        /// Read only for model files, where it supplies Type, Model and Language for the model file
        /// name.
        /// </summary>
        protected Studio.Data.Model.Configuration.DataDevice mDataDevice;

        public ExtPlatformSendFilesWorker(Studio.Data.Library.Device.Connection.IConnectionProxy conn, Studio.Data.Model.Configuration.DataDevice dataDevice, Studio.Data.Facade.IDataFacade facade, List<string> filesToSend)
            : base(conn, facade)
        {
            this.mFilesToSend = filesToSend;
            mDataDevice = dataDevice;
        }

        protected override void OnDoWork(DoWorkEventArgs e)
        {
            base.OnDoWork(e);
            Status = SendFiles();
        }

        /// <summary>
        /// Returns Error for an empty list, a non-extended-platform connection, a held
        /// communication lock, a failed connection test, a cancel, or when no file was sent.
        /// Returns Success when every file was sent and SuccessWithWarning when only some were.
        /// Example: with three files where one returns a negative code, operationSucceeded and
        /// hasErrors both end true, giving SuccessWithWarning.
        /// </summary>
        private Studio.Data.Facade.BackgroundOperationStatus SendFiles()
        {
            if (mFilesToSend == null || mFilesToSend.Count <= 0)
                return Studio.Data.Facade.BackgroundOperationStatus.Error;

            if (!this.ConnectionProxy.IsExtPlatformConnection)
            {
                this.ChangeMessage(LanguageResources.GetString("FunctionalityAvailableForPx30ExtendedPlatformConnectionsOnly"));
                return Studio.Data.Facade.BackgroundOperationStatus.Error;
            }

            // A true result stops the worker with an error message before the message list is
            // cleared or the connection is used.
            if (this.CheckCommunicationLock())
            {
                ChangeMessage(LanguageResources.GetString("OnlyOneOnlineOppAtTime"));
                return Studio.Data.Facade.BackgroundOperationStatus.Error;
            }

            // Clearing the message list first means LogExtPlatformMessages reports only messages
            // produced by this run.
            Iec103ExtPlatform.ClearMsgList();
            // Starts empty so the finally block's Directory.Exists check is false when an early
            // return happens before the path is built.
            string tempFolder = string.Empty;
            try
            {
                // The connection is tested before the progress callback is registered. On failure
                // both logging helpers are called and StatusErrorId is set before returning Error.
                if (!TestConnection())
                {
                    LogExtPlatformMessages(true);
                    LogTestConnection(this.ConnectionProxy, false);
                    StatusErrorId = "ConnectionFail";
                    return Studio.Data.Facade.BackgroundOperationStatus.Error;
                }

                // From here on, the finally block unregisters the callback whichever return path
                // is taken.
                Iec103ExtPlatform.RegisterProgressCallback(progressCallback);
                this.ConnectionProxy.ResetCancel();
                if (Canceled)
                    return Studio.Data.Facade.BackgroundOperationStatus.Error;

                // Only the path is built here; the directory is created on demand by the first
                // model file.
                tempFolder = Path.Combine(System.IO.Path.GetTempPath(), Path.GetRandomFileName());
                
                ChangeMessage(LanguageResources.GetString("SendingFiles"));
                bool operationSucceeded = false;
                bool hasErrors = false;

                // Files are sent one after another and independently. A failed file sets hasErrors
                // and the loop moves on, but a cancel between files returns Error even if earlier
                // files were sent.
                foreach (string fileToSend in mFilesToSend)
                {
                    string f = fileToSend;
                    string tmpFileName = string.Empty;
                    bool isModelFile = false;
                    string modelFileNameToSend = Path.GetFileName(f);
                    // The extension test ignores case, so a name ending in .MTD is also handled as
                    // a model file.
                    if (string.Equals(Path.GetExtension(modelFileNameToSend), ".mtd", StringComparison.InvariantCultureIgnoreCase))
                    {
                        isModelFile = true;
                        // The device receives the model file under this computed name rather than
                        // its local name, so the local file is first copied into the temporary
                        // folder under that name.
                        modelFileNameToSend = IEC103DotNetDriver.Bridge.AIec103DotNetFileDll.Iec103GetModelFileName(mDataDevice.Type, mDataDevice.Model, mDataDevice.Language);
                        if (!Directory.Exists(tempFolder))
                        {
                            Directory.CreateDirectory(tempFolder);
                        }
                        tmpFileName = Path.Combine(tempFolder, modelFileNameToSend);
                        File.Copy(f, tmpFileName);
                    }
                    if (Canceled)
                        return Studio.Data.Facade.BackgroundOperationStatus.Error;

                    //Clear log messages
                    Iec103ExtPlatform.ClearMsgList();
                    try
                    {
                        ChangeMessage(string.Format("{0}: {1}", LanguageResources.GetString("SendingFile"), f));
                        if (isModelFile)
                        {
                            // The path is swapped after the message above, so the user sees the
                            // original file path while the temporary copy is what gets sent.
                            f = tmpFileName;
                        }
                        // A negative result is a failure code that is turned into a localized
                        // message; zero or above counts as sent.
                        int result = this.ConnectionProxy.ExtPlatformConnProxyCommonTasks.SendAndTransferFile(f);
                        if (result < 0)
                        {
                            hasErrors = true;
                            LogExtPlatformMessages(true);
                            ChangeMessage(Studio.Data.Facade.Toolbox.GetExtPlatformLocalizedMessage(result));
                            ChangeMessage(LanguageResources.GetString("OperationFail"));
                        }
                        else
                        {
                            operationSucceeded = true;
                            ChangeMessage(LanguageResources.GetString("OperationSuccess"));
                        }
                    }
                    catch (Exception ex)
                    {
                        // An exception from one file is logged and counted like a failed send, so
                        // the remaining files are still processed.
                        hasErrors = true;
                        EventLogger.Instance.WriteException(ex);
                        LogExtPlatformMessages(true);
                        ChangeMessage(string.Format("{0}: {1}", LanguageResources.GetString("Exception"), ex.Message));
                        ChangeMessage(LanguageResources.GetString("OperationFail"));
                    }
                }

                // operationSucceeded is set only when at least one file returned a non-negative
                // result; otherwise execution falls through to the final Error return.
                if (operationSucceeded)
                {
                    Studio.Data.Facade.BackgroundOperationStatus retStatus = Studio.Data.Facade.BackgroundOperationStatus.Success;
                    if (hasErrors)
                        retStatus = Studio.Data.Facade.BackgroundOperationStatus.SuccessWithWarning;
                    return retStatus;
                }
            }
            finally
            {
                // Folder removal has its own try so that a failed delete neither replaces the
                // returned status nor skips unregistering the callback.
                try
                {
                    if (Directory.Exists(tempFolder))
                    {
                        Directory.Delete(tempFolder, true);
                    }
                }
                catch (Exception)
                {
                    //Ignore
                }

                Iec103ExtPlatform.UnregisterProgressCallback();
            }

            return Studio.Data.Facade.BackgroundOperationStatus.Error;
        }

    }

    public class ExtPlatformSendFirmwareWorker : Studio.Data.Facade.Workers.ExtendedPlatform.AbstractExtPlatformWorker
    {
        protected string mFileToSend;
        /// <summary>
        /// Set by Authorization to the outcome of the last check or login attempt.
        /// </summary>
        private bool mAuthorizationSuccess;

        public ExtPlatformSendFirmwareWorker(Studio.Data.Library.Device.Connection.IConnectionProxy conn, Studio.Data.Facade.IDataFacade facade, string fileToSend)
            : base(conn, facade)
        {
            this.mFileToSend = fileToSend;
        }

        /// <summary>
        /// Returns false on a non-extended-platform connection. An authorization the connection
        /// already holds is accepted without using the credentials. Otherwise both username and
        /// password must be non-empty and SetAuthorizationData must succeed.
        /// </summary>
        public bool Authorization(string username, string password)
        {
            if (!this.ConnectionProxy.IsExtPlatformConnection)
                return false;

            mAuthorizationSuccess = this.ConnectionProxy.ExtPlatformConnProxyCommonTasks.IsUserAuthorizationValid();
            if (!mAuthorizationSuccess)
            {
                if (string.IsNullOrEmpty(password) || string.IsNullOrEmpty(username))
                    return false;

                mAuthorizationSuccess = this.ConnectionProxy.ExtPlatformConnProxyCommonTasks.SetAuthorizationData(username, password);
                if (!mAuthorizationSuccess)
                    return false;
            }
            return true;
        }
        protected override void OnDoWork(DoWorkEventArgs e)
        {
            base.OnDoWork(e);

            Status = SendFirmware(e);
        }

        /// <summary>
        /// Follows the same steps as SendFiles for one file, without a model-file rename or a
        /// temporary folder. With a single send the two flags never both end true, so the result is
        /// Success when the send returns a non-negative code and Error otherwise.
        /// </summary>
        private Studio.Data.Facade.BackgroundOperationStatus SendFirmware(DoWorkEventArgs e)
        {
            if (string.IsNullOrEmpty(mFileToSend))
                return Studio.Data.Facade.BackgroundOperationStatus.Error;

            if (!this.ConnectionProxy.IsExtPlatformConnection)
            {
                this.ChangeMessage(LanguageResources.GetString("FunctionalityAvailableForPx30ExtendedPlatformConnectionsOnly"));
                return Studio.Data.Facade.BackgroundOperationStatus.Error;
            }

            if (this.CheckCommunicationLock())
            {
                ChangeMessage(LanguageResources.GetString("OnlyOneOnlineOppAtTime"));
                return Studio.Data.Facade.BackgroundOperationStatus.Error;
            }

            Iec103ExtPlatform.ClearMsgList();
            try
            {
                // Here the callback is registered before the connection test, so the finally
                // block's unregister also covers the test.
                Iec103ExtPlatform.RegisterProgressCallback(progressCallback);
                if (!TestConnection())
                {
                    LogExtPlatformMessages(true);
                    LogTestConnection(this.ConnectionProxy, false);
                    StatusErrorId = "ConnectionFail";
                    return Studio.Data.Facade.BackgroundOperationStatus.Error;
                }

                Iec103ExtPlatform.RegisterProgressCallback(progressCallback);
                this.ConnectionProxy.ResetCancel();
                if (Canceled)
                    return Studio.Data.Facade.BackgroundOperationStatus.Error;

                ChangeMessage(LanguageResources.GetString("SendingFiles"));
                bool operationSucceeded = false;
                bool hasErrors = false;

                if (Canceled)
                    return Studio.Data.Facade.BackgroundOperationStatus.Error;

                Iec103ExtPlatform.ClearMsgList();
                try
                {
                    ChangeMessage(string.Format("{0}: {1}", LanguageResources.GetString("SendingFile"), mFileToSend));
                    int result = this.ConnectionProxy.ExtPlatformConnProxyCommonTasks.SendAndTransferFile(mFileToSend);
                    if (result < 0)
                    {
                        hasErrors = true;
                        LogExtPlatformMessages(true);
                        ChangeMessage(Studio.Data.Facade.Toolbox.GetExtPlatformLocalizedMessage(result));
                        ChangeMessage(LanguageResources.GetString("OperationFail"));
                    }
                    else
                    {
                        operationSucceeded = true;
                        ChangeMessage(LanguageResources.GetString("OperationSuccess"));
                    }
                }
                catch (Exception ex)
                {
                    hasErrors = true;
                    EventLogger.Instance.WriteException(ex);
                    LogExtPlatformMessages(true);
                    ChangeMessage(string.Format("{0}: {1}", LanguageResources.GetString("Exception"), ex.Message));
                    ChangeMessage(LanguageResources.GetString("OperationFail"));
                }
                if (operationSucceeded)
                {
                    Studio.Data.Facade.BackgroundOperationStatus retStatus = Studio.Data.Facade.BackgroundOperationStatus.Success;
                    if (hasErrors)
                        retStatus = Studio.Data.Facade.BackgroundOperationStatus.SuccessWithWarning;

                    return retStatus;
                }
            }
            finally
            {
                Iec103ExtPlatform.UnregisterProgressCallback();
            }
            return Studio.Data.Facade.BackgroundOperationStatus.Error;
        }
    }

    public class ExtPlatformBTCConversionWorker : Studio.Data.Facade.Workers.ExtPlatform.AbstractExtPlatformConversionWorker
    {
        /// <summary>
        /// Resolved once in the constructor from the folder proxy. It stays null when the proxy
        /// data is not a DataFileFolder, and OnDoWork then stops.
        /// </summary>
        protected Studio.Data.Model.Configuration.DataFileFolder dataFileFolder = null;
        /// <summary>
        /// Owning device of the folder, named in the overwrite prompt; a null value also stops
        /// OnDoWork.
        /// </summary>
        protected Studio.Data.Model.Configuration.DataDevice dataDevice = null;
        /// <summary>
        /// Stays null when no converter is passed, in which case OnDoWork returns with Succeeded
        /// false and no message to the user.
        /// </summary>
        private Studio.Data.Model.Interface.IFileConverter mFileConverter;

        public ExtPlatformBTCConversionWorker(Studio.Data.Facade.IDataFacade facade, Studio.Data.Library.IFileFolderProxy folderProxy, Studio.Data.Library.IFileProxy fileProxy, Studio.Data.Model.Interface.IFileConverter fc)
            :base(facade, folderProxy, fileProxy)
        {
            if (fc != null)
            {
                mFileConverter = fc;
            }

            //get the device
            if (folderProxy != null && folderProxy.Data != null)
            {
                dataFileFolder = folderProxy.Data as Studio.Data.Model.Configuration.DataFileFolder;
                if (dataFileFolder != null)
                {
                    dataDevice = dataFileFolder.GetFirstParentByType<Studio.Data.Model.Configuration.DataDevice>();
                }
            }
        }

        /// <summary>
        /// Forwards every pending converter message to the worker and then clears the converter's
        /// list, so the next call does not repeat them.
        /// </summary>
        private void LogConversionExtPlatformMessages(Studio.Data.Model.Interface.IFileConverter ifc)
        {
            foreach (string s in ifc.GetConversionMessagesList())
            {
                this.ChangeMessage(s);
            }
            ifc.ClearConversionMessagesList();
        }

        protected override void OnDoWork(DoWorkEventArgs e)
        {
            base.OnDoWork(e);

            // Succeeded is cleared first so that every early return below reports failure.
            this.Succeeded = false;

            //Validations
            if (mFileProxy == null || mFileProxy.Data == null)
            {
                EventLogger.Instance.WriteError("mFileProxy or mFileProxy is null");
                return;
            }

            if (dataFileFolder == null)
            {
                EventLogger.Instance.WriteError("dataFileFolder is null");
                return;
            }

            if (dataDevice == null)
            {
                EventLogger.Instance.WriteError("dataDevice is null");
                return;
            }

            if (mFileConverter == null)
                return;

            string sourceFilePath = Studio.Data.Library.FileUtilities.GetFullPath(mFileProxy.Data);
            if (File.Exists(sourceFilePath) == false)
            {
                this.ChangeMessage(string.Format("{0}.", LanguageResources.GetString("FileDoesNotExist")));
                this.ChangeMessage(string.Format("{0}.", LanguageResources.GetString("OperationFail")));
                return;
            }

            //This is the path of the file after conversion
            string outputFilePath = string.Empty;
            string fileName = Path.GetFileName(sourceFilePath);
            // A new GUID folder for each run keeps the working copy apart from other runs; the
            // converter works on this copy and never on the source file.
            string tmpFolderPath = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString());
            string tmpFilePath = string.Empty;

            //Process the file
            if (Canceled)
            {
                Succeeded = false;
                return;
            }

            try
            {
                if (Canceled)
                    return;

                if (!Directory.Exists(tmpFolderPath))
                {
                    Directory.CreateDirectory(tmpFolderPath);
                }
                tmpFilePath = Path.Combine(tmpFolderPath, fileName);
                File.Copy(sourceFilePath, tmpFilePath);

                // If initialization does not succeed, Convert is skipped and Succeeded stays
                // false, though FinalizeConversion still runs in the finally block.
                Studio.Data.Model.Interface.ConversionStatus convStatus = mFileConverter.InitializeConversion();
                LogConversionExtPlatformMessages(mFileConverter);
                if (convStatus == Studio.Data.Model.Interface.ConversionStatus.Success)
                {
                    this.ChangeMessage(mFileConverter.ConversionMessage);
                    // Convert fills outputFilePath through the ref parameter; the output's file
                    // name later becomes the name stored in the device folder.
                    Studio.Data.Model.Interface.ConversionStatus result = mFileConverter.Convert(tmpFilePath, ref outputFilePath);
                    LogConversionExtPlatformMessages(mFileConverter);

                    if (result == Studio.Data.Model.Interface.ConversionStatus.Success)
                    {
                        this.Succeeded = true;
                    }
                }

                if (Canceled)
                    return;
            }
            catch (Exception ex)
            {
                //Log
                EventLogger.Instance.WriteException(ex);
                this.Succeeded = false;
            }
            finally
            {
                // FinalizeConversion runs after success, failure, exception or cancel; a
                // non-success result turns an otherwise successful conversion into a failure.
                if (mFileConverter.FinalizeConversion() != Studio.Data.Model.Interface.ConversionStatus.Success)
                {
                    this.Succeeded = false;
                }
            }

            try
            {
                // A run that succeeded but was canceled neither copies the output nor shows a
                // result message.
                if (Succeeded == true && Canceled == false)
                {
                    string destinationFileName = Path.GetFileName(outputFilePath);
                    string destinationFilePath = Path.Combine(Studio.Data.Library.FileUtilities.GetFullPath(dataFileFolder), destinationFileName);
                    // Compared case-insensitively against the folder's elements, so 'A.txt'
                    // matches an existing 'a.txt'.
                    bool fileExists = IfFileExists(dataFileFolder, destinationFileName);
                    if (fileExists)
                    {
                        System.Windows.Forms.DialogResult dr = this.WaitForUserChoice(string.Format(LanguageResources.GetString("AFileOfTheSameNameAlreadyExistsForDevice"), this.dataDevice.Name, destinationFilePath), Studio.Data.Facade.BackgroundChoiceButtons.YesNo, false);
                        // Answering No marks the worker canceled and leaves the existing file
                        // untouched; the finally block still removes the temporary folder.
                        if(dr == DialogResult.No)
                        {
                            this.Canceled = true;
                            return;
                        }
                    }
                    File.Copy(outputFilePath, destinationFilePath, true);

                    // An overwritten file keeps its existing model element. Only a new name gets a
                    // DataFile inserted under the folder and recorded as the result element.
                    if (!fileExists)
                    {
                        Studio.Data.Model.Configuration.DataFile mDataFile = new Studio.Data.Model.Configuration.DataFile(-1, Path.GetFileName(outputFilePath), mFolderProxy.Data);
                        mResultElement = mDataFile;
                        this.DataFacade.MainContainer.Insert(mDataFile, mFolderProxy.Data);
                    }
                    this.ChangeMessage(string.Format("{0}.", LanguageResources.GetString("OperationSuccess")));
                }
                else if (Succeeded == false)
                {
                    this.ChangeMessage(string.Format("{0}.", LanguageResources.GetString("OperationFail")));
                }

            }
            catch (Exception ex)
            {
                //Log
                EventLogger.Instance.WriteException(ex);
                this.Succeeded = false;
                this.ChangeMessage(string.Format("{0}.", LanguageResources.GetString("OperationFail")));
            }
            finally
            {
                try
                {
                    Directory.Delete(tmpFolderPath, true);
                }
                catch (Exception ex)
                {
                    EventLogger.Instance.WriteException(ex);
                }
            }
        }

        /// <summary>
        /// Returns false for a null folder. Names are compared after lowercasing both sides. Each
        /// element is cast to DataFile and its Name is read directly, so the folder is expected to
        /// hold only DataFile elements.
        /// </summary>
        private bool IfFileExists(Studio.Data.Model.Configuration.DataFileFolder folder, string filename)
        {
            if (folder == null)
                return false;

            foreach (Studio.Data.Model.IElement el in folder.Elements)
            {
                if ((el as Studio.Data.Model.Configuration.DataFile).Name.ToLower().Equals(filename.ToLower()))
                {
                    return true;
                }
            }

            return false;
        }
    }
}
