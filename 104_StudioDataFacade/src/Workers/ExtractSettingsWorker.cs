/*
 * Downloads settings from a connected device into a file at ResultPath on a background thread. The
 * constructor hands the telegram directory to a native IEC 103 library. OnDoWork resolves the
 * device and connection, asks the user to confirm when templates are off, and tests the
 * connection. It then creates or wraps a settings file through the driver manager and downloads
 * into it. mFile is shared with OnRunWorkerCanceled under lock(this), so a cancel can signal the
 * file while a download runs. On success a DataFile is added to the results; on failure or cancel
 * the file and its related files are deleted.
 */
using System;
using System.IO;
using System.Windows.Forms;
using Melrovex.Globalization;
using Studio.Data.Driver;
using Studio.Data.Driver.File;
using Studio.Data.Facade.Connection;
using Studio.Data.Facade.FilesManagement;
using Studio.Data.Library;
using Studio.Data.Library.Device;
using Studio.Data.Library.Device.Connection;
using Studio.Data.Model;
using Studio.Data.Model.Configuration;
using Studio.Logger;

namespace Studio.Data.Facade.Workers
{
    /// <summary>
    /// Object created just to execute the extract settings method in a different thread
    /// </summary>
    public class ExtractSettingsWorker : AbstractExtractWorker
    {
        /// <summary>
        /// With templates, the file is made by CreateFile, checked for data model compatibility and
        /// filled by DownloadFast. Without them, the user must confirm, then GetFileWrapper and
        /// Download are used.
        /// </summary>
        private readonly bool mUseTemplates;

        private IFilesManager mFilesManager;
        private IFileFolderProxy mFolderProxy;

        /// <summary>
        /// Set only inside OnDoWork and cleared in its finally block; OnRunWorkerCanceled reads it
        /// under the same lock.
        /// </summary>
        private AFileSetting mFile = null;

        #region Constructors

        public ExtractSettingsWorker(string resultPath, IDataFacade facade, IFilesManager filesManager,
                                             IFileFolderProxy folderProxy, bool useTemplates, string telegramDirectory)
            : base(resultPath, facade)
        {
            mFilesManager = filesManager;
            mFolderProxy = folderProxy;
            mUseTemplates = useTemplates;
            InitErrorListWrapper(mFolderProxy, AErrorListWrapper.ErrorListSource.ExtractedSettingsFile);
            // The managed string is copied into unmanaged ANSI memory for the native call and
            // freed as soon as the call returns.
            IntPtr telegramDirectoryAnsi = System.Runtime.InteropServices.Marshal.StringToHGlobalAnsi(telegramDirectory);
            unsafe { Studio.Data.Driver.IEC103DllWrapper.AIec103FileDll.Iec103SetIEDTelegramDirectory((sbyte*)telegramDirectoryAnsi); }
            System.Runtime.InteropServices.Marshal.FreeHGlobal(telegramDirectoryAnsi);
        }
        #endregion

        #region Public methods

        #endregion

        #region BackgroundWorker virtual members Overrides

        /// <summary>
        /// When Do Works is overriden, a new thread is puted in place to process File operations
        /// Here we can Do extract settings
        /// </summary>
        /// <param name="e"></param>
        protected override void OnDoWork(System.ComponentModel.DoWorkEventArgs e)
        {
            base.OnDoWork(e);

            // Cleared up front so that every early return below reports failure.
            Succeeded = false;
            DataDevice device;
            IConnectionProxy conn;
            GetDeviceAndConnectionProxy(mFolderProxy, out device, out conn);

            // A missing device or connection ends the work without a message and before any file
            // is touched.
            if (device == null || conn == null)
            {
                return;
            }

            if (!mUseTemplates)
            {
                IDeviceProxy proxy = null;

                // The device proxy is looked up only when the facade holds one, and stays null
                // otherwise.
                if (DataFacade.Proxies.Contains(device))
                    proxy = DataFacade.Proxies[device] as IDeviceProxy;

                string firstWarning = LanguageResources.GetString("ExtractFullSettingsWarning1");
                string secondWarning = LanguageResources.GetString("ExtractFullSettingsWarning2");
                string strMsg = secondWarning;
                // The fuller warning is shown only when a proxy exists and reports its model as
                // supported. For example, with no proxy only the second warning text is shown.
                if (proxy != null && proxy.IsModelSupported)
                {
                    strMsg = firstWarning + Environment.NewLine + Environment.NewLine + secondWarning;
                }

                // Answering No stops the operation after logging the choice, before any connection
                // test or file creation.
                if (WaitForUserChoice(strMsg, BackgroundChoiceButtons.YesNo, false) == DialogResult.No)
                {
                    ChangeMessage(LanguageResources.GetString(AreLanguageTerms.UserChoice) + ": " + LanguageResources.GetString(AreLanguageTerms.No) + ".");
                    return;
                }

                ChangeMessage(LanguageResources.GetString(AreLanguageTerms.UserChoice) + ": " + LanguageResources.GetString(AreLanguageTerms.Yes) + ".");
            }

            // Assigned before TestConnection is called.
            ConnectionProxy = conn;

            bool testConnectionSucceeded = TestConnection();
            if (!testConnectionSucceeded)
            {
                // The test result is logged only when the test fails.
                LogTestConnection(conn, testConnectionSucceeded);
                return;
            }

            // A cancel seen here exits before any file exists, so there is nothing to delete.
            if (Canceled)
                return;

            string dPath = ResultPath;

            // An empty path passes this length check and is caught by the next check instead.
            if (dPath.Length > FileUtilities.MAX_FILE_PATH)
            {
                Succeeded = false;
                ChangeMessage((string.Format("{0}.", LanguageResources.GetString(AreLanguageTerms.OperationFail))));
                ChangeMessage(string.Format("{0}.", LanguageResources.GetString(AreLanguageTerms.PathIsTooLong)));
                return;
            }

            // This exception is thrown outside the try below, so it is neither logged nor followed
            // by file cleanup.
            if (string.IsNullOrEmpty(dPath))
                throw new ArgumentException("Result file path is not set");

            try
            {
                // The lock keeps OnRunWorkerCanceled from seeing mFile half set up.
                lock (this)
                {
                    if (mUseTemplates)
                    {
                        // The cast throws InvalidCastException if the driver returns another type;
                        // the catch below logs it and marks failure.
                        mFile = (AFileSetting)DataFacade.Drivers.GetManager(device.ProtocolType).CreateFile(dPath, device, (FileFolderEnum)mFolderProxy.TypedData.FolderTypeId);
                    }
                    else
                    {
                        mFile = (AFileSetting)DataFacade.Drivers.GetManager(device.ProtocolType).GetFileWrapper(dPath, device, (FileFolderEnum)mFolderProxy.TypedData.FolderTypeId, false);
                    }

                    // Returning here still runs the finally block, which hangs up the connection,
                    // but skips the deletion step after the try.
                    if (mFile == null)
                    {
                        return;
                    }

                    // Hooked before downloading so that driver progress reaches ReportProgress.
                    mFile.ProgressChanged += OnFileProgressChanged;

                    // The device's type, model, language and model id are copied onto the file
                    // before any download.
                    mFile.Type = device.Type;
                    mFile.Model = device.Model;
                    mFile.Language = device.Language;
                    mFile.ModelID = device.ModelIdAsInt32;
                }

                int ret = -1;
                bool dataModelCompatible = true;

                // An incompatible data model only downgrades the result to a warning; the download
                // still runs.
                if (mUseTemplates)
                {
                    string msg;
                    if (!IsDataModelCompatible(device, out msg))
                    {
                        dataModelCompatible = false;
                        ChangeMessage(msg);
                    }

                    ChangeMessage(LanguageResources.GetString(AreLanguageTerms.ExtractingSettingsFromDevice) + "...");
                    ret = mFile.DownloadFast();
                }
                else
                {
                    ChangeMessage(LanguageResources.GetString(AreLanguageTerms.ExtractingDefaultSettingsFromDevice) + "...");
                    ret = mFile.Download();
                }

                // Any driver return code other than OK counts as a failure, and the partial
                // file is removed below.
                Succeeded = (ret == (int)ReturnValue.OK);
                // A successful download with an incompatible data model ends as SuccessWithWarning
                // instead of plain success.
                if (!dataModelCompatible && Succeeded)
                    Status = BackgroundOperationStatus.SuccessWithWarning;
            }
            catch (Exception ex)
            {
                EventLogger.Instance.WriteException(ex);
                Succeeded = false;
            }
            finally
            {
                // Disposing and nulling mFile here means a cancel arriving afterwards finds
                // nothing to signal.
                if (mFile != null)
                {
                    mFile.Dispose();
                    mFile = null;
                }
                RestrictedConnectionsManager.Instance.ModemConn.HangUpButAsk(conn);
            }

            // A cancel that arrives after a successful download still takes the deletion branch.
            if (Succeeded && !Canceled)
            {
                DataFile settingsFile = new DataFile(-1, Path.GetFileName(dPath), mFolderProxy.Data);
                mResultElements.Add(settingsFile);
            }
            else
            {
                // Delete errors are swallowed so that the related-file cleanup below always runs.
                try
                {
                    if (System.IO.File.Exists(dPath))
                        System.IO.File.Delete(dPath);
                }
                catch { }

                mFilesManager.DeleteRelatedFiles(dPath, mFolderProxy.TypedData.ProtocolType);
            }
        }

        /// <summary>
        /// Checks data model compatibility
        /// </summary>
        /// <returns>If data model is compatible or not</returns>
        private bool IsDataModelCompatible(DataDevice device, out string msg)
        {
            // If the folder holds no data model file, modelPath stays empty and is still passed to
            // the check. The result comes back through the ref arguments of
            // mFile.CheckDataModelCompatibility, so mFile must already be set.
            msg = string.Empty;
            bool modelCompat = false;
            string modelPath = string.Empty;
            DataFileFolder sFolder = mFolderProxy.TypedData;

            if (sFolder != null)
            {
                TryToFindDataModelPath(sFolder.Elements, ref modelPath);
            }

            mFile.CheckDataModelCompatibility(device, modelPath, ref msg, ref modelCompat);
            return modelCompat;
        }

        /// <summary>
        /// Forces to cancel the operation of extracting settings on the backgroundworker
        /// </summary>
        protected override void OnRunWorkerCanceled()
        {
            // The handler is detached and the file is told to cancel, and the base class handling
            // runs in finally even if that throws.
            try
            {
                lock (this)
                {
                    if (mFile != null)
                    {
                        mFile.ProgressChanged -= OnFileProgressChanged;
                        mFile.ActionCanceled(this, EventArgs.Empty);
                    }
                }
            }
            finally
            {
                base.OnRunWorkerCanceled();
            }
        }

        /// <summary>
        /// When Action progresses, this event handler is called
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="arg"></param>
        private void OnFileProgressChanged(object sender, AProgressMonitorEventArgs arg)
        {
            if (IsBusy)
            {
                // Converts driver progress to a percentage with integer division; for example, 7
                // of 9 gives 700 / 9 = 77.
                ReportProgress(arg.ProgressCurrent * 100 / arg.ProgressMax);
            }
        }

        /// <summary>
        /// Returns the full path of the first element whose DataFileType is DataModel, stopping at
        /// that match. The foreach casts every element to DataFile.
        /// </summary>
        private bool TryToFindDataModelPath(IElementCollection settingsFolderColection, ref string dataModelPath)
        {
            bool findDataModelFile = false;

            foreach (DataFile file in settingsFolderColection)
            {
                if (file.DataFileType == DataFileType.DataModel)
                {
                    dataModelPath = FileUtilities.GetFullPath(file);
                    findDataModelFile = true;
                    break;
                }
            }
            return findDataModelFile;
        }

        #endregion
    }
}
