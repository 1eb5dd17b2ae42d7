/*
 * Uploads a project file to the device it sits under, as an IEC 103 customized bay file. OnDoWork
 * resolves the file's port, device and default connection, tests the link, copies the device's
 * type, model and language onto an AIec103BTCFile and uploads it. mSendResult carries the outcome
 * to OnRunWorkerCompleted, which maps it to a status text id. The BTC file exists only during the
 * upload and is disposed in finally.
 */
#region USINGS
using System;
using System.ComponentModel;
using System.IO;
using Melrovex.Globalization;
using Studio.Data.Driver;
using Studio.Data.Driver.File;
using Studio.Data.Driver.File.Iec103;
using Studio.Data.Library;
using Studio.Data.Library.Device.Connection;
using Studio.Data.Model.Configuration;
using Studio.Logger;
#endregion

namespace Studio.Data.Facade.Workers
{
    public class IEC103SendCustomizedBayWorker : AbstractConnectionRelatedWorker
    {
        #region CONSTANTS
        #endregion CONSTANTS

        #region PRIVATE VARIABLES
        /// <summary>
        /// Outcome code: 0 is success and 2 a connection failure. -11 and -12 come from the upload
        /// and are mapped to format and device-compatibility errors. Anything else, including the
        /// -1 each run starts with, is a generic failure.
        /// </summary>
        private int mSendResult;

        /// <summary>
        /// Proxy of the file to send
        /// </summary>
        private IFileProxy mFileProxy;

        /// <summary>
        /// Set only while OnDoWork is uploading, so cancellation reaches it only in that window.
        /// </summary>
        private AIec103BTCFile mFile;
        
        #endregion PRIVATE VARIABLES

        #region CONSTRUCTORS
        public IEC103SendCustomizedBayWorker(IDataFacade facade, IFileProxy fileProxy)
            : base(facade)
        {
            mFileProxy = fileProxy;
            InitErrorListWrapper(mFileProxy, AErrorListWrapper.ErrorListSource.Uploaded);
        }
        #endregion CONSTRUCTORS
        
        #region PUBLIC METHODS
        #endregion PUBLIC METHODS

        #region PROTECTED METHODS
        /// <summary>
        /// Every lookup failure returns early with Succeeded false and code -1, so it ends as
        /// OperationFail. Only a failed connection test gets its own code.
        /// </summary>
        protected override void OnDoWork(DoWorkEventArgs e)
        {
            base.OnDoWork(e);

            Succeeded = false;
            mSendResult = -1;

            DataDevicePort parentPort = mFileProxy.Data.GetFirstParentByType<DataDevicePort>();
            if (parentPort == null)
            {
                ChangeMessage(LanguageResources.GetString("CannotFindParentCommunicationPort"));
                return;
            }

            DataDevice parentDevice = parentPort.GetFirstParentByType<DataDevice>();
            if (parentDevice == null)
            {
                ChangeMessage(String.Format("{0}.", LanguageResources.GetString("CannotFindParentDevice")));
                return;
            }

            DataConnection defaultConnection = parentPort.DefaultConnection;
            if (defaultConnection == null)
            {
                ChangeMessage(LanguageResources.GetString("PleaseDefineConnection"));
                return;
            }

            if (!DataFacade.Proxies.Contains(defaultConnection))
            {
                return;
            }

            IConnectionProxy connectionProxy =
                ((IConnectionProxy)DataFacade.Proxies[defaultConnection]);
            if (connectionProxy == null)
            {
                return;
            }
            // Stored on the worker before TestConnection runs.
            ConnectionProxy = connectionProxy;

            bool connectionStatus = TestConnection();
            if (connectionStatus == false)
            {
                LogTestConnection(connectionProxy, connectionStatus);
                mSendResult = 2;
                return;
            }

            string fileName = string.Format("{0}", mFileProxy.Name);
            ChangeMessage(string.Format("{0}...", LanguageResources.GetString("SendCustomizedBay")));
            ChangeMessage(string.Format("{0}: {1}", LanguageResources.GetString("File"), fileName));

            mFile = new AIec103BTCFile();
            if (mFile == null)
            {
                mSendResult = 1;
                return;
            }

            try
            {
                // The native file gets the directory and the name of the project file separately.
                // The device identity set next travels with the upload.
                mFile.FilePath = Path.GetDirectoryName(mFileProxy.Path);
                mFile.FileName = mFileProxy.Name;
                mFile.Type = parentDevice.Type;
                mFile.Model = parentDevice.Model;
                mFile.Language = parentDevice.Language;
                mFile.ProgressChanged += OnFileProgressChanged;

                // The return code goes straight into mSendResult, so the upload's own negative
                // codes reach the status mapping.
                mSendResult = mFile.Upload();

                Succeeded = (mSendResult == 0);
            }
            catch (Exception exp)
            {
                EventLogger.Instance.WriteException(exp);

                Succeeded = false;
            }
            finally
            {
                // The finally releases the file whatever Upload did. Nulling it makes a later
                // cancel a no-op.
                mFile.Dispose();
                mFile = null;
            }
        }

        /// <summary>
        /// The base handler runs in finally, so completion still goes through if the mapping
        /// throws.
        /// </summary>
        protected override void OnRunWorkerCompleted(RunWorkerCompletedEventArgs e)
        {
            try
            {
                switch (mSendResult)
                {
                    case 0:
                        StatusSuccessId = "OperationSuccess";
                        break;

                    case 2:
                        StatusErrorId = "ConnectionFail";
                        break;

                    case -11:
                        StatusErrorId = "IncorrectFileFormat";
                        break;

                    case -12:
                        StatusErrorId = "FileIncompatibleWithDevice";
                        break;

                    default:
                        StatusErrorId = "OperationFail";
                        break;
                }
            }
            finally
            {
                base.OnRunWorkerCompleted(e);
            }
        }

        /// <summary>
        /// Notifies the BTC file only while one exists, then always runs the base cancel handling.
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
        #endregion PROTECTED METHODS

        #region PRIVATE METHODS
        /// <summary>
        /// Relays progress as an integer percentage, e.g. 50 of 200 gives 25, only while the worker
        /// is busy. ProgressMax must be non-zero.
        /// </summary>
        private void OnFileProgressChanged(object sender, AProgressMonitorEventArgs arg)
        {
            if (IsBusy)
            {
                // transfer data between threads
                ReportProgress((arg.ProgressCurrent * 100) / arg.ProgressMax);
            }
        }
        #endregion PRIVATE METHODS

    }
}
