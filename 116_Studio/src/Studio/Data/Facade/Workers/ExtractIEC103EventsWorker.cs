/*
 * Downloads IEC 103 event logs from a device into ResultPath as files and registers each file it
 * writes as a DataFile result. A run first resolves the folder's port, device and default
 * connection, tests the link, picks the file extension from the folder's extension list and names
 * the file from the prefix and the current time. ExtractLogFilesList stops after fetching the
 * device's log list and leaves the log file prepared and subscribed, so callers can set an index,
 * name and comment through the public setters before ExtractFile downloads it. ExtractAllFiles
 * downloads every listed log in one run. mDownloadResult carries the outcome code from the work to
 * OnRunWorkerCompleted, which turns it into a status text id.
 */
#region USINGS
using System;
using System.ComponentModel;
using System.IO;
using System.Text;
using Melrovex;
using Melrovex.Globalization;
using Studio.Data.Driver;
using Studio.Data.Driver.File;
using Studio.Data.Driver.File.Iec103;
using Studio.Data.Driver.Iec103;
using Studio.Data.Facade.Connection;
using Studio.Data.Library;
using Studio.Data.Model;
using Studio.Data.Model.Configuration;
using Studio.Logger;
using Studio.View.Module.Device;
#endregion USINGS

namespace Studio.Data.Facade.Workers
{
    /// <summary>
    /// AsyncOperation, chosen at construction or set later, decides which extraction OnDoWork
    /// performs.
    /// </summary>
    public class ExtractIEC103EventsWorker : AbstractExtractWorker
    {
        #region CONSTANTS

        #endregion CONSTANTS

        #region ENUMERATIONS
        /// <summary>
        /// ExtractFile performs no start checks and uses mFile and ConnectionProxy exactly as they
        /// already are.
        /// </summary>
        public enum OperationType
        {
            ExtractLogFilesList,
            ExtractFile,
            ExtractAllFiles
        }
        #endregion ENUMERATIONS

        #region PRIVATE VARIABLES

        /// <summary>
        /// Log file manipulated during that work
        /// </summary>
        private AIec103LogFile mFile;

        /// <summary>
        /// Supplies the extension list, the device tree used to find port, device and connection,
        /// and the source for the error list wrapper.
        /// </summary>
        private IFileFolderProxy mFolderProxy;

        /// <summary>
        /// Outcome code read by OnRunWorkerCompleted: 0 is success, 1 no data, 2 connection failure
        /// and 3 aborted. Any other value, including the -1 each run starts with, means the events
        /// could not be extracted.
        /// </summary>
        private int mDownloadResult;

        /// <summary>
        /// Prefix of every generated file name; the value "DGR" also forces the first entry of the
        /// extension list.
        /// </summary>
        private string mFileNamePrecessor;

        /// <summary>
        /// Stays empty until a run picks an extension, so names built by CreateFileName before that
        /// have no extension.
        /// </summary>
        private string mFileExtension;

        #endregion PRIVATE VARIABLES

        #region CONSTRUCTORS
        /// <summary>
        /// Defaults to listing the device's logs. The telegram directory is copied to an unmanaged
        /// ANSI string for the native call and freed right after it.
        /// </summary>
        public ExtractIEC103EventsWorker(string resultPath, IDataFacade facade, IFileFolderProxy folderProxy, AIec103LogFile iec103LogFile, string fileNamePrecedessor, string telegramDirectory)
            : base(resultPath, facade)
        {
            mFile = iec103LogFile;
            IntPtr telegramDirectoryAnsi = System.Runtime.InteropServices.Marshal.StringToHGlobalAnsi(telegramDirectory);
            unsafe { Studio.Data.Driver.IEC103DllWrapper.AIec103FileDll.Iec103SetIEDTelegramDirectory((sbyte*)telegramDirectoryAnsi); }
            System.Runtime.InteropServices.Marshal.FreeHGlobal(telegramDirectoryAnsi);
            mFolderProxy = folderProxy;
            mFileNamePrecessor = fileNamePrecedessor;
            mFileExtension = string.Empty;
            AsyncOperation = OperationType.ExtractLogFilesList;
            InitErrorListWrapper(mFolderProxy, AErrorListWrapper.ErrorListSource.Download);
        }

        /// <summary>
        /// Same setup as the other constructor, except that the caller chooses the operation.
        /// </summary>
        public ExtractIEC103EventsWorker(string resultPath, IDataFacade facade, IFileFolderProxy folderProxy, AIec103LogFile iec103LogFile, string fileNamePrecedessor, OperationType operType, string telegramDirectory)
            : base(resultPath, facade)
        {
            mFile = iec103LogFile;

            IntPtr telegramDirectoryAnsi = System.Runtime.InteropServices.Marshal.StringToHGlobalAnsi(telegramDirectory);
            unsafe { Studio.Data.Driver.IEC103DllWrapper.AIec103FileDll.Iec103SetIEDTelegramDirectory((sbyte*)telegramDirectoryAnsi); }
            System.Runtime.InteropServices.Marshal.FreeHGlobal(telegramDirectoryAnsi);

            mFolderProxy = folderProxy;
            mFileNamePrecessor = fileNamePrecedessor;
            mFileExtension = string.Empty;

            AsyncOperation = operType;

            InitErrorListWrapper(mFolderProxy, AErrorListWrapper.ErrorListSource.Download);
        }

        #endregion CONSTRUCTORS

        #region PUBLIC METHODS


        public OperationType AsyncOperation
        {
            get;
            set;
        }

        /// <summary>
        /// Selects which entry of the downloaded log list the next Download fetches. It does
        /// nothing once a run has released mFile.
        /// </summary>
        public void SetLogFileIndexToDownload(int logFileIndex)
        {
            if (mFile != null)
            {
                mFile.LogIndexToDownload = logFileIndex;
            }
        }

        /// <summary>
        /// Builds a unique file name for one log in ResultPath by appending a three-digit counter.
        /// Colons in the log text become dots, because Windows file names cannot contain colons.
        /// path1 keeps a {0} placeholder for the counter, and the counter rises until no file with
        /// that name exists. For example, with prefix P, log "10:15" and extension ".x", an
        /// existing "P 10.15.000.x" leads to "P 10.15.001.x".
        /// </summary>
        public void CreateFileName(string logFileName)
        {
            if (mFile != null)
            {
                string tempLogFileName = logFileName.Replace(':', '.');

                string path1 = Path.Combine(ResultPath, string.Format("{0} {1}", mFileNamePrecessor, tempLogFileName)) + "{0}" + mFileExtension;
                int i = 0;
                while (System.IO.File.Exists(string.Format(path1, GetFileSufix(i))))
                {
                    i++;
                };

                // Only the bare name is stored; the directory stays in mFile.FilePath.
                mFile.FileName = string.Format("{0} {1}{2}{3}", mFileNamePrecessor, tempLogFileName, GetFileSufix(i), mFileExtension);
            }
        }

        /// <summary>
        /// The stored comment replaces the timestamp comment set when the run prepared the file.
        /// </summary>
        public void SetUserComment(string comment)
        {
            if (mFile != null)
            {
                mFile.UserComment = comment;
            }
        }

        /// <summary>
        /// Null-guarded like the other setters, so it has no effect after a run has released the
        /// file.
        /// </summary>
        public void FinishFileExtractionProgress()
        {
            if (mFile != null)
            {
                mFile.FinishProgress();
            }
        }
        #endregion PUBLIC METHODS

        #region PROTECTED METHODS
        /// <summary>
        /// Maps the outcome code to a status text id; code 1 also sets SuppressOperationComplete.
        /// The base handler runs in finally, so completion still goes through if the mapping
        /// throws.
        /// </summary>
        protected override void OnRunWorkerCompleted(RunWorkerCompletedEventArgs e)
        {
            try
            {
                switch (mDownloadResult)
                {
                    case 0:
                        StatusSuccessId = "OperationSuccess";
                        break;

                    case 1:
                        StatusErrorId = "NoDataAvailable";
                        SuppressOperationComplete = true;
                        break;

                    case 2:
                        StatusErrorId = "ConnectionFail";
                        break;

                    case 3:
                        StatusErrorId = "OperationAborted";
                        break;

                    default:
                        StatusErrorId = "CannotExtractEvents";
                        break;
                }
            }
            finally
            {
                base.OnRunWorkerCompleted(e);
            }
        }

        /// <summary>
        /// Passes the cancellation to the log file while one is still held; the base cancel
        /// handling runs in finally regardless.
        /// </summary>
        protected override void OnRunWorkerCanceled()
        {
            try
            {
                if (mFile != null)
                {
                    mFile.ActionCanceled(this, new EventArgs());
                }
            }
            finally
            {
                base.OnRunWorkerCanceled();
            }
        }

        /// <summary>
        /// Releases the log file only on explicit disposal. Any run that ends by nulling mFile
        /// leaves nothing to dispose here.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing)
            {
                if (mFile != null)
                {
                    mFile.Dispose();
                    mFile = null;
                }
            }
            
            base.Dispose(disposing);
        }

        /// <summary>
        /// ExtractFile is the only branch that skips base.OnDoWork. An unknown value does nothing.
        /// </summary>
        protected override void OnDoWork(DoWorkEventArgs e)
        {
            switch (AsyncOperation)
            {
                case OperationType.ExtractLogFilesList:
                    base.OnDoWork(e);
                    this.ExtractLogFilesList();
                    break;
                case OperationType.ExtractFile:
                    this.ExtractFile();
                    break;
                case OperationType.ExtractAllFiles:
                    base.OnDoWork(e);
                    this.ExtractAllFiles();
                    break;
                default:
                    break;
            }
        }

        #endregion PROTECTED METHODS

        #region PRIVATE METHODS

        /// <summary>
        /// Downloads every log of the device in one run. It first prepares mFile the same way
        /// ExtractLogFilesList does. When the device needs a log selection, it loops over the list,
        /// naming each file, asking for a comment and downloading it. Otherwise it downloads one
        /// file under the timestamp name.
        /// </summary>
        private void ExtractAllFiles()
        {
            // Starts pessimistic, so any early return reports failure with code -1 unless a later
            // step sets a specific code.
            Succeeded = false;
            mDownloadResult = -1;
            string devName = string.Empty;

            if (!CheckStartConditions())
            {
                return;
            }

            // CheckStartConditions has just assigned ConnectionProxy, which is what
            // LogTestConnection receives below.
            bool connectionStatus = TestConnection();

            if (connectionStatus == false)
            {
                LogTestConnection(ConnectionProxy, connectionStatus);
                mDownloadResult = 2;
                return;
            }
            
            // Extensions is a ';'-separated pattern list. "*.a;*.b" yields ".b" here unless the
            // prefix is "DGR", and a single "*.a" yields ".a". An empty list ends the run without
            // setting a code.
            string[] ext = mFolderProxy.Extensions.Split(new char[] { ';' }, StringSplitOptions.RemoveEmptyEntries);
            if (ext == null || ext.Length == 0)
            {
                return;
            }

            mFileExtension = (ext.Length == 1 || mFileNamePrecessor.Equals("DGR")) ? ext[0].Replace("*", string.Empty) : ext[1].Replace("*", string.Empty);
            ChangeMessage(string.Format("{0}...", LanguageResources.GetString("ExtractingLogRecordsFromDevice")));

            try
            {
                // Dots instead of colons keep the timestamp usable inside a file name; the same
                // text also serves as the default user comment.
                string currentDate = DateTime.Now.ToString("yyyy-MM-dd HH.mm.ss");
                mFile.UserComment = currentDate;
                mFile.FilePath = ResultPath;
                mFile.FileName = string.Format("{0} {1}{2}", mFileNamePrecessor, currentDate, mFileExtension);
                // Serial and name come from the first DataDevice above the folder. The name is
                // used only in the path text shown by the comment dialog.
                mFile.DeviceSerialNumber = mFolderProxy.Data.GetFirstParentByType<DataDevice>().Serial;
                devName = mFolderProxy.Data.GetFirstParentByType<DataDevice>().Name;

                // File progress is relayed through OnFileProgressChanged. Every exit after this
                // point unsubscribes and releases mFile, either in the catch below or in the final
                // finally.
                mFile.ProgressChanged += OnFileProgressChanged;

                int downloadState = 0;

                // Devices that need a selection first deliver a log list. A list that downloads
                // successfully but is empty becomes code 1, which is reported as NoDataAvailable.
                if (mFile.IsSelectionNecessary)
                {
                    downloadState = mFile.DownloadLogsList();
                    if (downloadState == 0 && mFile.LogsCount <= 0)
                    {
                        downloadState = -1;
                        mDownloadResult = 1;
                    }
                }

                // Reflects only the preparation; the download phase below runs whatever this value
                // is.
                Succeeded = downloadState == 0;
            }
            catch (Exception exp)
            {
                EventLogger.Instance.WriteException(exp);
                Succeeded = false;
                    
                if (mFile != null)
                {
                    mFile.ProgressChanged -= OnFileProgressChanged;
                    mFile = null;
                }

                return;
            }

            try
            {
                // Per-log loop: each log gets its own index, unique name, comment and download.
                if (mFile.IsSelectionNecessary)
                {
                    bool anyDownload = false;
                    bool anyDownloadFail = false;

                    int logsCount = mFile.LogsCount;
                    for (int i = 0; i < logsCount; i++)
                    {
                        // A cancel between logs counts as success, and files already written stay
                        // in the results.
                        if (Canceled)
                        {
                            Succeeded = true;
                            return;
                        }

                        try
                        {
                            mDownloadResult = -1;
                            SetLogFileIndexToDownload(i);

                            // GetLogInfo(i) supplies the text that CreateFileName turns into the
                            // file name, which also updates mFile.FileName for every later step of
                            // this iteration.
                            CreateFileName(mFile.GetLogInfo(i));

                            // ask for the file description
                            // it must be here because the file name could have changed above
                            using (UserCommentDialog userCommentDlg = new UserCommentDialog(true, UserCommentDialog.FileType.UserFile,
                                String.Format("{0}\\{1}\\{2}", devName, LanguageResources.GetString("LogRecords"), mFile.FileName)))
                            {
                                // Closing the dialog any other way keeps whatever comment mFile
                                // already holds.
                                if (userCommentDlg.ShowDialog() == System.Windows.Forms.DialogResult.OK)
                                {
                                    SetUserComment(userCommentDlg.UserComment);
                                }
                            }

                            ChangeMessage(string.Format(LanguageResources.GetString("ExtractingToFile"), mFile.FileName));
                            
                            mDownloadResult = mFile.Download();

                            // anyDownload accumulates across iterations, while anyDownloadFail
                            // reflects only the latest download.
                            anyDownload = (mDownloadResult == 0) || anyDownload;
                            anyDownloadFail = mDownloadResult != 0;

                            // The finally below still runs before this return, so the failed file
                            // is deleted. The status assignment after the loop is skipped.
                            if (mDownloadResult != 0)
                            {
                                // an error occured
                                return;
                            }

                        }
                        catch (Exception exp)
                        {
                            EventLogger.Instance.WriteException(exp);
                        }
                        finally
                        {
                            // A successful, uncancelled download whose file exists becomes a new
                            // DataFile with id -1 under the folder. Any other case removes
                            // whatever was written.
                            if (mDownloadResult == 0 && !Canceled)
                            {
                                if (System.IO.File.Exists(Path.Combine(ResultPath, mFile.FileName)))
                                {
                                    DataFile importedFile = new DataFile(-1L, mFile.FileName, mFolderProxy.Data);
                                    mResultElements.Add(importedFile);
                                }
                            }
                            else
                            {
                                if (mDownloadResult != 0)
                                {
                                    ChangeMessage(string.Format("{0} {1} : {2}",
                                        LanguageResources.GetString("Extracting"),
                                        mFile.FileName,
                                        LanguageResources.GetString("OperationFail")));
                                }

                                // A failed delete is only logged, so the file's cleanup never
                                // throws out of the loop.
                                string path = Path.Combine(ResultPath, mFile.FileName);
                                if (System.IO.File.Exists(path))
                                {
                                    try
                                    {
                                        System.IO.File.Delete(path);
                                    }
                                    catch (Exception exp)
                                    {
                                        EventLogger.Instance.WriteException(exp);
                                    }
                                }
                            }
                        }
                    }

                    // The flags yield Success when no failure is recorded, SuccessWithWarning when
                    // some logs were written, and Error when none were.
                    if (anyDownloadFail)
                    {
                        

                        if (anyDownload)
                        {
                            Status = BackgroundOperationStatus.SuccessWithWarning;
                        }
                        else
                        {
                            Status = BackgroundOperationStatus.Error;
                        }
                    }
                    else
                    {
                        Status = BackgroundOperationStatus.Success;
                    }
                }
                else
                {
                    // Single-file case: the timestamp name from the preparation is used unchanged.
                    try
                    {
                        ChangeMessage(string.Format(LanguageResources.GetString("ExtractingToFile"), mFile.FileName));

                        // ask for the file description
                        using (UserCommentDialog userCommentDlg = new UserCommentDialog(true, UserCommentDialog.FileType.UserFile,
                            String.Format("{0}\\{1}\\{2}", devName, LanguageResources.GetString("LogRecords"), mFile.FileName)))
                        {
                            if (userCommentDlg.ShowDialog() == System.Windows.Forms.DialogResult.OK)
                            {
                                SetUserComment(userCommentDlg.UserComment);
                            }
                        }
                        
                        mDownloadResult = mFile.Download();

                        Succeeded = (mDownloadResult == 0);
                    }
                    catch (Exception exp)
                    {
                        EventLogger.Instance.WriteException(exp);
                        Succeeded = false;
                    }
                    finally
                    {
                        // Same keep-or-delete rule as in the loop, but keyed on Succeeded instead
                        // of the result code.
                        if (Succeeded && !Canceled)
                        {
                            if (System.IO.File.Exists(Path.Combine(ResultPath, mFile.FileName)))
                            {
                                DataFile importedFile = new DataFile(-1L, mFile.FileName, mFolderProxy.Data);
                                mResultElements.Add(importedFile);
                            }
                        }
                        else
                        {
                            string path = Path.Combine(ResultPath, mFile.FileName);
                            if (System.IO.File.Exists(path))
                            {
                                try
                                {
                                    System.IO.File.Delete(path);
                                }
                                catch (Exception exp)
                                {
                                    EventLogger.Instance.WriteException(exp);
                                }
                            }
                        }
                    }
                }
            }
            catch (Exception exp)
            {
                // Any exception escaping the inner handlers is logged and fails the run.
                EventLogger.Instance.WriteException(exp);

                Succeeded = false;
            }
            finally
            {
                // Releasing mFile makes the public setters no-ops afterwards and leaves nothing
                // for Dispose.
                if (mFile != null)
                {
                    mFile.ProgressChanged -= OnFileProgressChanged;
                    mFile = null;
                }
            }
        }

        /// <summary>
        /// Downloads the log that mFile currently points at, with whatever index, name and comment
        /// were set through the public setters. The log file's progress subscription from the
        /// preparation stays in place.
        /// </summary>
        private void ExtractFile()
        {
            try
            {
                ChangeMessage(string.Format(LanguageResources.GetString("ExtractingToFile"), mFile.FileName));

                mDownloadResult = mFile.Download();

                Succeeded = (mDownloadResult == 0);
            }
            catch (Exception exp)
            {
                EventLogger.Instance.WriteException(exp);
                Succeeded = false;
            }
            
            // Keeps the file as a DataFile result on success; otherwise deletes any partial file.
            if (Succeeded && !Canceled)
            {
                if (System.IO.File.Exists(Path.Combine(ResultPath, mFile.FileName)))
                {
                    DataFile importedFile = new DataFile(-1L, mFile.FileName, mFolderProxy.Data);
                    mResultElements.Add(importedFile);
                }
            }
            else
            {
                string path = Path.Combine(ResultPath, mFile.FileName);
                if (System.IO.File.Exists(path))
                {
                    try
                    {
                        System.IO.File.Delete(path);
                    }
                    catch (Exception exp)
                    {
                        EventLogger.Instance.WriteException(exp);
                    }
                }
            }

            // Releases this worker's hold on the log file, then hands the connection to
            // HangUpButAsk.
            mFile = null;

            RestrictedConnectionsManager.Instance.ModemConn.HangUpButAsk(ConnectionProxy);
        }

        /// <summary>
        /// Checks the start conditions, connects, picks the extension and default name, subscribes
        /// to progress and fetches the device's log list. On success it leaves mFile set up for the
        /// public setters. Unlike ExtractAllFiles, an empty extension list hangs up the connection
        /// here.
        /// </summary>
        private void ExtractLogFilesList()
        {
            Succeeded = false;
            mDownloadResult = -1;

            if (!CheckStartConditions())
            {
                return;
            }

            bool connectionStatus = TestConnection();

            if (connectionStatus == false)
            {
                LogTestConnection(ConnectionProxy, connectionStatus);
                mDownloadResult = 2;
                return;
            }

            string[] ext = mFolderProxy.Extensions.Split(new char[] { ';' }, StringSplitOptions.RemoveEmptyEntries);
            if (ext != null && ext.Length > 0)
            {
                // Same extension choice as in ExtractAllFiles.
                mFileExtension = (ext.Length == 1 || mFileNamePrecessor.Equals("DGR")) ? ext[0].Replace("*", string.Empty) : ext[1].Replace("*", string.Empty);
            }
            else
            {
                RestrictedConnectionsManager.Instance.ModemConn.HangUpButAsk(ConnectionProxy);
                return;
            }
                
            ChangeMessage(string.Format("{0}...", LanguageResources.GetString("ExtractingLogRecordsFromDevice")));

            try
            {
                string currentDate = DateTime.Now.ToString("yyyy-MM-dd HH.mm.ss");
                mFile.UserComment = currentDate;
                mFile.FilePath = ResultPath;
                mFile.FileName = string.Format("{0} {1}{2}", mFileNamePrecessor, currentDate, mFileExtension);
                mFile.DeviceSerialNumber = mFolderProxy.Data.GetFirstParentByType<DataDevice>().Serial;
                
                mFile.ProgressChanged += OnFileProgressChanged;

                int downloadState = 0;
                if (mFile.IsSelectionNecessary)
                {
                    downloadState = mFile.DownloadLogsList();
                    // An empty but successfully fetched list becomes code 1, as in
                    // ExtractAllFiles.
                    if (downloadState == 0 && mFile.LogsCount <= 0)
                    {
                        downloadState = -1;
                        mDownloadResult = 1;
                    }

                }

                Succeeded = downloadState == 0;
            }
            catch (Exception exp)
            {
                EventLogger.Instance.WriteException(exp);
                Succeeded = false;
                    
                // On failure mFile is dropped, so the public setters have no effect afterwards.
                mFile = null;
            }
        }
        #region PRIVATE UTILITIES
        /// <summary>
        /// ReportProgress gets a percentage computed in integer arithmetic, e.g. 30 of 120 gives
        /// 25, and only while the worker is busy. ProgressMax must be non-zero.
        /// </summary>
        private void OnFileProgressChanged(object sender, AProgressMonitorEventArgs arg)
        {
            if (IsBusy)
            {
                // transfer data between threads
                ReportProgress((arg.ProgressCurrent * 100) / arg.ProgressMax);
            }
        }

        /// <summary>
        /// Returns a dot plus the index padded to at least three digits: 0 gives ".000", 7 gives
        /// ".007", 42 gives ".042" and 1234 gives ".1234".
        /// </summary>
        private string GetFileSufix(int idx)
        {
            StringBuilder sb = new StringBuilder();
            sb.Append(".");
            if (idx < 100)
            {
                sb.Append("0");
            }
            if (idx < 10)
            {
                sb.Append("0");
            }
            sb.Append(idx.ToString());

            return sb.ToString();
        }

        /// <summary>
        /// Validates what a run needs and assigns ConnectionProxy as a side effect. An empty
        /// ResultPath returns false with the code still -1, so it ends as CannotExtractEvents. A
        /// missing mFile sets code 1. The lookup failures only post a message.
        /// </summary>
        private bool CheckStartConditions()
        {
            if (String.IsNullOrEmpty(ResultPath))
            {
                return false;
            }

            if (mFile == null)
            {
                mDownloadResult = 1;
                return false;
            }

            DataDevicePort parentPort = mFolderProxy.Data.GetFirstParentByType<DataDevicePort>();
            if (parentPort == null)
            {
                ChangeMessage(LanguageResources.GetString("CannotFindParentCommunicationPort"));
                return false;
            }

            DataDevice parentDevice = parentPort.GetFirstParentByType<DataDevice>();
            if (parentDevice == null)
            {
                ChangeMessage(String.Format("{0}.", LanguageResources.GetString("CannotFindParentDevice")));
                return false;
            }

            DataConnection defaultConnection = parentPort.DefaultConnection;
            if (defaultConnection == null)
            {
                ChangeMessage(LanguageResources.GetString("PleaseDefineConnection"));
                return false;
            }

            // Proxies is checked before indexing, because the default connection may have no
            // registered proxy. In that case the run stops without a message.
            if (!DataFacade.Proxies.Contains(defaultConnection))
            {
                return false;
            }

            Studio.Data.Library.Device.Connection.IConnectionProxy connectionProxy =
                (Studio.Data.Library.Device.Connection.IConnectionProxy)DataFacade.Proxies[defaultConnection];
            if (connectionProxy == null)
            {
                return false;
            }
            ConnectionProxy = connectionProxy;

            return true;
        }
        #endregion PRIVATE UTILITIES
        #endregion PRIVATE METHODS


    }
}
