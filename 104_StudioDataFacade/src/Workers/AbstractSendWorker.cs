/*
 * Base for background workers that send one file to a device folder. It takes either a ready typed
 * file or a file proxy, turns a proxy into a driver file wrapper, and can read the file and check
 * its model against the target device. It then tests the connection and uploads, forwarding
 * progress and collecting device errors. OnDoWork picks the input, the Upload overloads carry the
 * file through verification and transfer, and the Pre/PostFileUpload hooks let subclasses act
 * around the transfer. The typed file field is shared with the cancel handler, which detaches
 * progress and aborts the file under the same lock as the upload.
 */
using System;
using System.ComponentModel;
using System.Windows.Forms;
using Studio.Data.Driver;
using Studio.Data.Driver.File;
using Studio.Data.Library;
using Studio.Data.Library.Device;
using Studio.Data.Library.Device.Connection;
using Studio.Data.Model;
using Studio.Data.Model.Configuration;
using Studio.Logger;
using Melrovex.Globalization;
namespace Studio.Data.Facade.Workers
{
    public abstract class AbstractSendWorker : AbstractConnectionRelatedWorker
    {
        /// <summary>
        /// Typed file being sent, either given to a constructor or built from the proxy in
        /// Upload(IFileProxy); the cancel handler reads it to stop the transfer.
        /// </summary>
        protected AFileTyped mTypedFileToSend;
        /// <summary>
        /// Set only by the proxy constructors; when non-null, the worker owns the wrapper it builds
        /// and disposes it after the upload.
        /// </summary>
        protected IFileProxy mFileToSendProxy;
        protected IDeviceProxy mDeviceProxy;
        protected IFileFolderProxy mFileFolderProxy;

        /// <summary>
        /// When true, the file is read before sending, and the model is also checked if
        /// VerifyModelNumber is set. The proxy constructors leave both flags true.
        /// </summary>
        public bool VerifyFile { get; set; }
        public bool VerifyModelNumber { get; set; }

        #region Constructors
        protected AbstractSendWorker(IDataFacade dataFacade, IDeviceProxy deviceProxy, IFileFolderProxy folderProxy, IFileProxy fileToSend) : this(dataFacade, deviceProxy, folderProxy, fileToSend, true)
        {
        }
        protected AbstractSendWorker(IDataFacade dataFacade, IDeviceProxy deviceProxy, IFileFolderProxy folderProxy, IFileProxy fileToSend, bool closeConnectionOnDispose)
            : this(dataFacade, deviceProxy, folderProxy, null, fileToSend, closeConnectionOnDispose)
        {
        }
        protected AbstractSendWorker(IDataFacade dataFacade, IDeviceProxy deviceProxy, IFileFolderProxy folderProxy, AFileTyped fileToSend) : this(dataFacade, deviceProxy, folderProxy, fileToSend, true)
        {
        }
        /// <summary>
        /// Both typed-file constructors pass through here, so a worker built from an AFileTyped
        /// starts with both verification flags off, replacing the true values set by the private
        /// constructor.
        /// </summary>
        protected AbstractSendWorker(IDataFacade dataFacade, IDeviceProxy deviceProxy, IFileFolderProxy folderProxy, AFileTyped fileToSend, bool closeConnectionOnDispose)
            : this(dataFacade, deviceProxy, folderProxy, fileToSend, null, closeConnectionOnDispose)
        {
            this.VerifyFile = false;
            this.VerifyModelNumber = false;
        }
        /// <summary>
        /// Common constructor; the public chains pass exactly one of fileToSend and
        /// fileToSendProxy. It registers the error list wrapper for the target folder with the data
        /// facade as source.
        /// </summary>
        private AbstractSendWorker(IDataFacade dataFacade, IDeviceProxy deviceProxy, IFileFolderProxy folderProxy, AFileTyped fileToSend,
            IFileProxy fileToSendProxy, bool closeConnectionOnDispose) : base(dataFacade, closeConnectionOnDispose)
        {
            mFileFolderProxy = folderProxy;
            mFileToSendProxy = fileToSendProxy;
            mTypedFileToSend = fileToSend;
            mDeviceProxy = deviceProxy;
            this.VerifyModelNumber = true;
            this.VerifyFile = true;
            InitErrorListWrapper(mFileFolderProxy, AErrorListWrapper.ErrorListSource.Datafacade);
        }
        #endregion

        /// <summary>
        /// Succeeded stays false when there is nothing to send or when the device or folder lacks
        /// typed data, since the driver lookups in the helpers dereference both. A typed file takes
        /// priority over a proxy.
        /// </summary>
        protected override void OnDoWork(DoWorkEventArgs e)
        {
            base.OnDoWork(e);
            Succeeded = false;
            if (mTypedFileToSend == null && mFileToSendProxy == null) { return; }
            if (mDeviceProxy == null || mDeviceProxy.TypedData == null) { return; }
            if (mFileFolderProxy == null || mFileFolderProxy.TypedData == null) { return; }
            if (mTypedFileToSend != null)
            {
                Succeeded = Upload(mTypedFileToSend);
            }
            else
            {
                Succeeded = Upload(mFileToSendProxy);
            }
        }

        /// <summary>
        /// Converts the proxy into a driver wrapper and stores it in mTypedFileToSend so
        /// OnRunWorkerCanceled can reach it; returns false when no driver supports the file.
        /// </summary>
        protected virtual bool Upload(IFileProxy file)
        {
            AFileTyped aFileTyped = GetFileWrapper(file);
            if (aFileTyped == null) { return false; }
            mTypedFileToSend = aFileTyped;
            return Upload(aFileTyped);
        }

        /// <summary>
        /// Runs verification, cancellation checks and the connection test before any transfer, then
        /// uploads inside lock(this) so a cancel cannot detach the progress handler partway through
        /// setup.
        /// </summary>
        protected virtual bool Upload(AFileTyped file)
        {
            bool toReturn = false;
            if (file == null) return toReturn;
            try
            {
                // With VerifyFile false the file is not read, and only the model check runs when
                // VerifyModelNumber is set.
                if (VerifyFile ? !VerifyFileType(file) : (VerifyModelNumber && !VerifyFileModelNumber(file))) { return false; }
                // Cancellation is checked again after verification, because the model check may
                // have waited on a user prompt, and again after the connection test.
                if (Canceled) { return toReturn; }
                if (!ConnectionTesting()) { return toReturn; }
                if (Canceled) { return toReturn; }

                lock (this)
                {
                    file.ProgressChanged += OnFileProgressChanged;
                    // The driver's error wrapper is cleared before the transfer and filled after
                    // it, so the messages shown cover only this upload.
                    AErrorListWrapper errorWrapper = GetErrorWraper();
                    errorWrapper.InitErrorList();
                    PreFileUpload();
                    toReturn = UploadFile(file);
                    PostFileUpload();
                    errorWrapper.FillErrorList();
                    AErrorList errors = errorWrapper.Errors;
                    ChangeMessages(errors.ToArray());
                }
            }
            finally
            {
                // Only a wrapper built from a proxy is disposed; a typed file handed in by the
                // caller is left for the caller to dispose.
                if (mFileToSendProxy != null)
                {
                    file.Dispose();
                }
            }
            return toReturn;
        }

        protected virtual void PreFileUpload() { }
        protected virtual void PostFileUpload() { }

        /// <summary>
        /// Finds the connection by walking up from the target folder to its device port and taking
        /// the port's default connection. Returns null if any link is missing or the facade holds
        /// no proxy for that connection.
        /// </summary>
        protected virtual IConnectionProxy GetConnectionProxy()
        {
            IConnectionProxy connectionProxy = null;
            DataDevicePort devicePort = mFileFolderProxy.Data.GetFirstParentByType<DataDevicePort>();
            if (devicePort == null) { return connectionProxy; }
            DataConnection connectionModel = devicePort.DefaultConnection;
            if (connectionModel == null) { return connectionProxy; }
            if (!this.DataFacade.Proxies.Contains(connectionModel)) { return connectionProxy; }
            connectionProxy = this.DataFacade.Proxies[connectionModel] as IConnectionProxy;
            return connectionProxy;
        }
        /// <summary>
        /// Stores the found proxy, which may be null, in ConnectionProxy before TestConnection, so
        /// the base class tests that connection; a failure is logged together with the proxy that
        /// was used.
        /// </summary>
        protected virtual bool ConnectionTesting()
        {
            IConnectionProxy connectionToUse = GetConnectionProxy();
            ConnectionProxy = connectionToUse;
            bool testresult = TestConnection();
            if (!testresult)
            {
                LogTestConnection(connectionToUse, testresult);
                return false;
            }
            return true;
        }

        /// <summary>
        /// The driver's Upload signals success with 0; any other code or any exception yields
        /// false, so problems reach the user through the error list rather than as exceptions.
        /// </summary>
        protected virtual bool UploadFile(AFileTyped file)
        {
            if (file == null)
            {
                return false;
            }
            try
            {
                ChangeMessage(String.Format("{0}.\r\n", LanguageResources.GetString("SendingToDevice")));
                return ((AFileIO)file).Upload() == 0;
            }
            catch (Exception)
            {
                return false;
            }
        }

        /// <summary>
        /// The driver manager is chosen by the device's protocol and the folder type; returns null
        /// if no manager matches.
        /// </summary>
        protected AErrorListWrapper GetErrorWraper()
        {
            IDriverManager driverManager = this.DataFacade.Drivers.GetManager(mDeviceProxy.TypedData.ProtocolType, mFileFolderProxy.TypedData.FolderTypeId);
            if (driverManager == null) { return null; }
            return driverManager.GetErrorListWrapper(AErrorListWrapper.ErrorListSource.Datafacade);
        }

        /// <summary>
        /// Asks the matching driver for a wrapper around the proxy's path. A null result and a
        /// result that is not an AFileTyped are both reported as an unsupported file.
        /// </summary>
        protected virtual AFileTyped GetFileWrapper(IFileProxy fileProxy)
        {
            IDriverManager driverManager = this.DataFacade.Drivers.GetManager(mDeviceProxy.TypedData.ProtocolType, mFileFolderProxy.TypedData.FolderTypeId);
            if (driverManager == null) { return null; }
            object fileWrapper = driverManager.GetFileWrapper(fileProxy.Path, mDeviceProxy.TypedData, (FileFolderEnum)mFileFolderProxy.TypedData.FolderTypeId, true);
            if (fileWrapper == null)
            {
                ChangeMessage(String.Format(LanguageResources.GetString("File") + ": {0} " + LanguageResources.GetString("NotSupported") + ".\r\n", fileProxy.Name));
                return null;
            }
            AFileTyped aFileTyped = fileWrapper as AFileTyped;
            if (aFileTyped == null)
            {
                ChangeMessage(String.Format(LanguageResources.GetString("File") + ": {0} " + LanguageResources.GetString("NotSupported") + ".\r\n", fileProxy.Name));
                return null;
            }
            return aFileTyped;
        }
        /// <summary>
        /// Read returns 0 on success; after a good read, the model check runs only when
        /// VerifyModelNumber is set.
        /// </summary>
        protected virtual bool VerifyFileType(AFileTyped fileTyped)
        {
            ChangeMessage(String.Format(LanguageResources.GetString("Validating") + ".\r\n"));
            if (fileTyped.Read() != 0)
            {
                ChangeMessage(String.Format(LanguageResources.GetString("File") + ": {0} " + LanguageResources.GetString("CannotReadFile") + ".\r\n", fileTyped.FileName));
                return false;
            }
            return (!VerifyModelNumber || VerifyFileModelNumber(fileTyped));
        }

        /// <summary>
        /// Checks device type, then exact model, then model issue, stopping at the first mismatch
        /// found. The user may accept a mismatch through a Yes/No prompt, and only a No answer
        /// rejects the file. The Validating message is shown here only when VerifyFileType has not
        /// already shown it.
        /// </summary>
        protected virtual bool VerifyFileModelNumber(AFileTyped file)
        {
            if (!VerifyFile)
            {
                ChangeMessage(String.Format(LanguageResources.GetString("Validating") + ".\r\n"));
            }
            string errorMessage = LanguageResources.GetString("ModelMismatch");
            String optionalDetails = string.Empty;
            if (!file.IsTypeMatch(mDeviceProxy.TypedData))
            {
                optionalDetails = String.Format(LanguageResources.GetString("TheSourceAndTargetModelsAreNotOfTheSameDeviceType"),
                    file.Model,
                    mDeviceProxy.TypedData.Model);
                if (WaitForUserChoice(errorMessage + "\n" + optionalDetails, BackgroundChoiceButtons.YesNo, false) == DialogResult.No) { return false; }
            }
            else if (!file.IsModelMatch(mDeviceProxy.TypedData))
            {
                optionalDetails = String.Format(LanguageResources.GetString("TheSourceAndTargetModelsDoNotMatchExactly"),
                    file.Model,
                    mDeviceProxy.TypedData.Model);
                if (WaitForUserChoice(errorMessage + "\n" + optionalDetails, BackgroundChoiceButtons.YesNo, false) == DialogResult.No) { return false; }
            }
            else if (!file.IsIssueMatch(mDeviceProxy.TypedData))
            {
                optionalDetails = string.Format(LanguageResources.GetString("TheSourceAndTargetMayBeOfDifferentModelIssues"),
                    file.Issue, mDeviceProxy.TypedData.ModelIssue);
                if (WaitForUserChoice(errorMessage + "\n" + optionalDetails, BackgroundChoiceButtons.YesNo, false) == DialogResult.No) { return false; }
            }
            return true;
        }
        /// <summary>
        /// Takes the same lock as the upload setup, detaches progress and tells the file to abort;
        /// the base handler runs even if that throws.
        /// </summary>
        protected override void OnRunWorkerCanceled()
        {
            try
            {
                lock (this)
                {
                    if (mTypedFileToSend != null)
                    {
                        mTypedFileToSend.ProgressChanged -= OnFileProgressChanged;
                        mTypedFileToSend.ActionCanceled(this, System.EventArgs.Empty);
                    }
                }
            }
            finally
            {
                base.OnRunWorkerCanceled();
            }
        }
        /// <summary>
        /// Converts progress to a percentage with integer arithmetic, so 25 of 200 reports 12;
        /// updates are ignored once the worker is no longer busy.
        /// </summary>
        private void OnFileProgressChanged(object sender, AProgressMonitorEventArgs arg)
        {
            if (this.IsBusy)
            {
                ReportProgress(arg.ProgressCurrent * 100 / arg.ProgressMax);
            }
        }
    }
}
