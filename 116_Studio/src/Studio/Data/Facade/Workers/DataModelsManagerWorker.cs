/*
 * Runs an IEC 103 data model transfer on a background worker. After the connection test passes,
 * Mode decides whether the device's model is downloaded into DataModelFolder, the folder's model
 * is uploaded, or an upload is made for the connection's parent device. One
 * Iec103DataModelsManager, created with the worker, does every transfer; its ProgressChanged event
 * becomes percent progress, and worker cancellation is passed on to it. Each transfer path
 * prepares the driver's error list first and publishes the collected errors afterwards. It then
 * posts one result message and calls HangUpButAsk on the modem connection with this worker's
 * proxy.
 */
using System;
using System.ComponentModel;
using Studio.Data.Facade.Connection;
using Studio.Data.Facade.FilesManagement;
using Studio.Data.Library.Device;
using Studio.Data.Library.Device.Connection;
using Studio.Data.Driver;
using Studio.Data.Driver.File;
using Studio.Data.Driver.File.Iec103;
using Melrovex.Common;
using Melrovex.Globalization;
using Studio.View.Module.Device;
using Studio.Data.Model;
using Studio.Data.Model.Configuration;

namespace Studio.Data.Facade.Workers
{
    /// <summary>
    /// Class to read and send data model from and to device using connection.
    /// Read Mode - worker reads data model from connected device and stores it into user defined folder - all files and folder structure is stored to PC disk.
    /// Send Mode - worker sends dm1.txt and dm2.txt files from user defined folder to connected device.
    /// </summary>
    public class DataModelsManagerWorker : AbstractConnectionRelatedWorker
    {
        #region Enums

        /// <summary>
        /// Worker process mode.
        /// </summary>
        public enum WorkerMode
        {
            /// <summary>
            /// With None, OnDoWork only tests the connection and runs no transfer, so Succeeded
            /// keeps the test result.
            /// </summary>
            None,
            /// <summary>
            /// Read data model from device.
            /// </summary>
            ReadingDataModel,
            /// <summary>
            /// Send data model from folder to device.
            /// </summary>
            SendingDataModel,
            /// <summary>
            /// Sending MTE File.
            /// </summary>
            SendingMTEFile,
        }

        #endregion Enums

        #region Variables

        // internal driver manager which provides file operations
        private Iec103DataModelsManager mDataManager = new Iec103DataModelsManager();

        #endregion Variables

        #region Ctor

        /// <summary>
        /// Constructor.
        /// </summary>
        /// <param name="facade">Data facade.</param>
        /// <param name="connProxy">Connection proxy.</param>
        public DataModelsManagerWorker( IDataFacade facade, IConnectionProxy connProxy )
            : base( facade )
        {
            // The progress handler is attached once, when the worker is built, and nothing here
            // detaches it. Every transfer the manager runs therefore reports through this worker.
            ConnectionProxy = connProxy;
            mDataManager.ProgressChanged += OnFileSettingsProgressChanged;
        }

        #endregion Ctor

        #region Public

        /// <summary>
        /// Access for the data model files manager.
        /// </summary>
        public Iec103DataModelsManager SettingFile
        {
            get
            {
                // Returns the same manager instance the worker uses, so anything changed through
                // it, such as FilePath, applies to the next transfer.
                return mDataManager;
            }
        }

        /// <summary>
        /// Gets or sets the folder path for data model.
        /// </summary>
        public string DataModelFolder
        {
            get
            {
                // Has no storage of its own: it reads and writes the manager's FilePath, which is
                // the destination when reading and the source when sending.
                return mDataManager.FilePath;
            }
            set
            {
                mDataManager.FilePath = value;
            }
        }

        /// <summary>
        /// Gets or sets worker process mode.
        /// </summary>
        public WorkerMode Mode { get; set; }

        /// <summary>
        /// Gets or sets force send flag.
        /// </summary>
        public bool ForceSend { get; set; }

        #endregion

        #region Protected

        /// <summary>
        /// Raises DoWork event.
        /// </summary>
        /// <param name="e"></param>
        protected override void OnDoWork( DoWorkEventArgs e )
        {
            base.OnDoWork( e );

            Succeeded = false;
            // Succeeded is set from the connection test here. Each transfer method later resets it
            // and sets it again from its own result.
            Succeeded = TestConnection();

            if ( !Succeeded )
            {
                // Status messages are built only when a proxy exists; with a null proxy the worker
                // stops silently with Succeeded false.
                if ( ConnectionProxy != null )
                {
                    var drvManager = DataFacade.Drivers.GetManager( ConnectionProxy.Data );
                    var statusMsgs = Toolbox.GetConnectionStatusMessages( ConnectionProxy, drvManager, Succeeded );
                    foreach ( var msg in statusMsgs )
                    {
                        ChangeMessage( msg );
                    }
                }
                return;
            }

            // Checked after the connection test, so a cancel that arrives during the test skips
            // the transfer entirely.
            if ( Canceled )
            {
                return;
            }
 
            // There is no default branch, so None or any unlisted value ends the run here.
            switch ( Mode )
            {
                case WorkerMode.ReadingDataModel:
                    ProcessReading();
                    break;

                case WorkerMode.SendingDataModel:
                    ProcessSending();
                    break;
                case WorkerMode.SendingMTEFile:
                    ProcessSendingMTEFile();
                    break;
            }
        }

        private void ProcessSending()
        {
            string errStr = string.Empty;

            ChangeMessage( string.Format( "{0}", LanguageResources.GetString( "SendDataModel" ) ) );
            ChangeMessage( string.Format( "{0}", LanguageResources.GetString( "ForcingSend" ) ) );

            // Copied right before Upload, so the value on the worker at this moment is the one the
            // manager uses.
            mDataManager.ForceSend = ForceSend;

            Succeeded = false;
            // ResetCancel is called only while the worker is not canceled, so a cancel that
            // already happened is not cleared before the transfer starts.
            if ( !Canceled )
            {
                mDataManager.ResetCancel();
            }

            // The error list is prepared before the transfer and filled after it, pairing each
            // transfer with its own collected errors.
            InitErrorsWrapper();

            // Only Success sets Succeeded. For example, Conn_Fail gives the ConnectionFail text,
            // and any code not listed falls to OperationFail.
            switch ( mDataManager.Upload() )
            {
                case Iec103DataModelsManager.Error.Success:
                    errStr = LanguageResources.GetString( "OperationSuccess" );
                    Succeeded = true;
                    break;

                case Iec103DataModelsManager.Error.Conn_Fail:
                    errStr = LanguageResources.GetString( "ConnectionFail" );
                    break;

                case Iec103DataModelsManager.Error.Invalid_Model_On_Dev:
                    errStr = LanguageResources.GetString( "InvalidModelOnDevice" );
                    break;

                default:
                    errStr = LanguageResources.GetString( "OperationFail" );
                    break;

            }

            // Driver errors are published before the summary, so the summary text is the last
            // message of the run.
            PublishErrorsWrapperMessages();

            ChangeMessage( string.Format( "{0}", errStr ) );

            // Runs whatever the result, after all messages for this transfer have been posted.
            RestrictedConnectionsManager.Instance.ModemConn.HangUpButAsk( ConnectionProxy );
        }

        private void ProcessSendingMTEFile()
        {
            string errStr = string.Empty;

            ChangeMessage(string.Format("{0}", LanguageResources.GetString("SendDataModel")));
            ChangeMessage(string.Format("{0}", LanguageResources.GetString("ForcingSend")));

            mDataManager.ForceSend = ForceSend;

            Succeeded = false;
            if (!Canceled)
            {
                mDataManager.ResetCancel();
            }

            InitErrorsWrapper();
            // Unlike ProcessSending, this path finds the nearest DataDevice ancestor of the
            // connection's data and passes it to the Upload overload; the rest of the flow is the
            // same.
            DataDevice deviceData = ConnectionProxy.Data.GetFirstParentByType<DataDevice>();
            switch (mDataManager.Upload(deviceData))
            {
                case Iec103DataModelsManager.Error.Success:
                    errStr = LanguageResources.GetString("OperationSuccess");
                    Succeeded = true;
                    break;

                case Iec103DataModelsManager.Error.Conn_Fail:
                    errStr = LanguageResources.GetString("ConnectionFail");
                    break;

                case Iec103DataModelsManager.Error.Invalid_Model_On_Dev:
                    errStr = LanguageResources.GetString("InvalidModelOnDevice");
                    break;

                default:
                    errStr = LanguageResources.GetString("OperationFail");
                    break;

            }

            PublishErrorsWrapperMessages();

            ChangeMessage(string.Format("{0}", errStr));

            RestrictedConnectionsManager.Instance.ModemConn.HangUpButAsk(ConnectionProxy);
        }

        private void ProcessReading()
        {
            // The folder is read only for display. If it is empty, the message shows the bracketed
            // default text, while the manager's FilePath is left unchanged.
            string path = DataModelFolder;

            if ( string.IsNullOrEmpty( path ) )
            {
                // write 'default' info into the path variable
                path = LanguageResources.GetString( "DefaultDataModelsFolderTextInBrackets" );
            }

            Succeeded = false;

            ChangeMessage( string.Format( "{0}", LanguageResources.GetString( "ReadDataModel" ) ) );
            ChangeMessage( string.Format( "{0}: {1}", LanguageResources.GetString( "DestinationFolder" ), path ) );

            if ( !Canceled )
            {
                mDataManager.ResetCancel();
            }

            InitErrorsWrapper();

            // The path variable is reused for the result text. Download has no invalid-model case,
            // so every code other than Success and Conn_Fail reports OperationFail.
            switch ( mDataManager.Download() )
            {
                case Iec103DataModelsManager.Error.Success:
                    path = LanguageResources.GetString( "OperationSuccess" );
                    Succeeded = true;
                    break;

                case Iec103DataModelsManager.Error.Conn_Fail:
                    path = LanguageResources.GetString( "ConnectionFail" );
                    break;

                default:
                    path = LanguageResources.GetString( "OperationFail" );
                    break;
            }

            PublishErrorsWrapperMessages();

            ChangeMessage( string.Format( "{0}", path ) );

            RestrictedConnectionsManager.Instance.ModemConn.HangUpButAsk( ConnectionProxy );
        }

        /// <summary>
        /// Raises RunWorkerCanceled event.
        /// </summary>
        protected override void OnRunWorkerCanceled()
        {
            // Passes the cancel on so the manager can stop its transfer; the finally block ensures
            // the base event is still raised if ActionCanceled throws.
            try
            {
                if ( mDataManager != null )
                {
                    mDataManager.ActionCanceled( this, EventArgs.Empty );
                }
            }
            finally
            {
                base.OnRunWorkerCanceled();
            }
        }

        #endregion Protected

        #region Private

        private void OnFileSettingsProgressChanged( object sender, AProgressMonitorEventArgs e )
        {
            // Reports only while the worker runs. The multiplication comes first so integer
            // division keeps precision: 30 of 120 gives 3000 / 120 = 25, whereas 30 / 120 * 100
            // would be 0.
            if ( IsBusy )
            {
                ReportProgress( e.ProgressCurrent * 100 / e.ProgressMax );
            }
        }

        // prepares wrapper internal object to receive data from driver manager
        private void InitErrorsWrapper()
        {
            // Both error helpers look up the IEC 103 driver manager and its error wrapper. If
            // either is missing they return quietly, and then no driver errors are published.
            var drvManager = DataFacade.Drivers.GetManager( (int)DriverType.Iec103 );
            if ( drvManager == null )
            {
                return;
            }

            var wrapper = drvManager.GetErrorListWrapper( AErrorListWrapper.ErrorListSource.iec103_error_types );
            if ( wrapper == null )
            {
                return;
            }

            wrapper.InitErrorList();
        }

        // get error messages collected by internal driver wrapper, publish it as messages within this worker class
        private void PublishErrorsWrapperMessages()
        {
            var drvManager = DataFacade.Drivers.GetManager( (int)DriverType.Iec103 );
            if ( drvManager == null )
            {
                return;
            }

            var wrapper = drvManager.GetErrorListWrapper( AErrorListWrapper.ErrorListSource.iec103_error_types );
            if ( wrapper == null )
            {
                return;
            }

            wrapper.FillErrorList();

            // Each collected error becomes a separate worker message, in list order.
            for ( int i = 0; i < wrapper.Errors.Count; i++ )
            {
                ChangeMessage( wrapper.Errors[ i ].ToString() );
            }
        }

        #endregion Private
    }
}
