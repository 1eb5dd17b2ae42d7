using System;
using System.ComponentModel;
using System.IO;
using Melrovex.Globalization;
using Studio.Data.Driver.Courier;
using Studio.Data.Library;
using Studio.Data.Model.Configuration;
using Studio.Data.Model.Configuration.Connection;
using Studio.View.Library;
using Studio.View.Module.Device;

namespace Studio.View.Module.Courier.Documents.Dialogs
{
    /// <summary>
    /// Sends a menu-text language file to the device over a parallel port: the port and the
    /// language block come from the dialog, the send runs on a background worker and its result is
    /// handed back to the dialog.
    /// </summary>
    public class DialogMenuUploadPresenter : GenericPresenter<IDialogMenuUploadView>
    {
        private readonly DataDevice mDevice;
        private readonly DataDevicePort mDevicePort;
        private readonly IFileProxy mProxy;
        private BackgroundWorker mWorker;
        private ACourierMTEFile mFile;

        public DialogMenuUploadPresenter(IDialogMenuUploadView view, DataDevice device, DataDevicePort devicePort, IFileProxy proxy)
            : base(view)
        {
            mDevice = device;
            mDevicePort = devicePort;
            mProxy = proxy;
        }

        public void StartWork(Operation operation)
        {
            if (mWorker != null && mWorker.IsBusy)
            {
                return;
            }
            int port = ViewInstance.GetSelectedLPTPort();
            int block = ViewInstance.GetSelectedLanguageBlock();
            if (port == 0 || block == 0)
            {
                ViewInstance.EndUploadWork(false, LanguageResources.GetString(port == 0 ? "LPTPort" : "LanguageBlock"));
                return;
            }

            mWorker = new BackgroundWorker();
            mWorker.DoWork += (s, e) => e.Result = Upload(port, block);
            mWorker.RunWorkerCompleted += (s, e) =>
            {
                bool succeeded = e.Error == null && (int)e.Result == (int)ACourierMTEFile.Error.OK;
                ViewInstance.EndUploadWork(succeeded, LanguageResources.GetString(succeeded ? "OperationSucceeded" : "OperationFailed"));
            };
            mWorker.RunWorkerAsync();
        }

        public bool CancelWork()
        {
            if (mWorker == null || !mWorker.IsBusy)
            {
                return true;
            }
            ACourierMTEFile file = mFile;
            if (file != null)
            {
                file.ActionCanceled(this, EventArgs.Empty);
            }
            return false;
        }

        private int Upload(int port, int block)
        {
            DataParallelConnection connection = new DataParallelConnection(mDevicePort);
            connection.Port = port;
            CourierParallelConnectionProxy connectionProxy = new CourierParallelConnectionProxy(connection);
            int result = connectionProxy.Setup();
            if (result != (int)CourierSerialConnectionProxy.SERIALPORT_CONNECTION_ERRORS.SUCCESS)
            {
                return result;
            }

            using (ACourierMTEFile file = new ACourierMTEFile())
            {
                file.FileName = Path.GetFileName(mProxy.Path);
                file.FilePath = Path.GetDirectoryName(mProxy.Path);
                file.BlockId = block;
                mFile = file;
                try
                {
                    return file.Upload();
                }
                finally
                {
                    mFile = null;
                }
            }
        }

        protected override void Dispose(bool dispose)
        {
            if (dispose && mWorker != null)
            {
                mWorker.Dispose();
                mWorker = null;
            }
            base.Dispose(dispose);
        }
    }
}
