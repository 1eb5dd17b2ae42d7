/*
 * Exports a storage's device list to an Excel-format file on a background thread. A builder
 * produces a component tree, which is then serialized to the given path. A shared OperationStatus
 * links the worker with the builder, so a cancel or failure recorded there stops serialization and
 * determines the status message id.
 */
using System;
using System.ComponentModel;
using System.Windows.Forms;
using System.IO;
using Studio.Data.Library;
using Studio.Data.Library.Device;
using Studio.Data.Library.Device.Connection;
using Studio.Data.Facade.DevicesList.Data;
using Studio.Data.Facade.DevicesList.Utilities;
using Studio.Data.Facade.DevicesList.Builders;
using Studio.Data.Facade.DevicesList.Builders.Xls.Export;
using Studio.Data.Facade.Settings.Export.Doc;
using Studio.Data.Facade.Verification;
using Studio.Data.Model.Configuration;
using Studio.Data.Model;
using Melrovex.Globalization;
using Studio.Logger;
namespace Studio.Data.Facade.Workers
{
    public class ExportDevicesListWorker : BackgroundOperation
    {
        /// <summary>
        /// OnDoWork always selects Xls; None would lead to the unsupported-format branch.
        /// </summary>
        private enum InternalExportFormat
        {
            None,
            Xls
        }
        private StorageProxy storageProxy;
        private String filePath;
        /// <summary>
        /// Passed to the builder. Break marks failure on exceptions, Cancel marks user
        /// cancellation, and CanContinue is checked before and after serialization.
        /// </summary>
        private OperationStatus operationStatus;
        
        public ExportDevicesListWorker(StorageProxy storageProxyIn, String filePathIn)
        {
            this.storageProxy = storageProxyIn;
            this.filePath = filePathIn;
            this.operationStatus = new OperationStatus();
        
        }
        protected override void OnDoWork(DoWorkEventArgs e)
        {
            try
            {                
                base.OnDoWork(e);                
                InternalExportFormat format = InternalExportFormat.Xls;                         
                this.ChangeMessage(LanguageResources.GetString("ExportDevicesList"));
                //Initialize builders
                AbstractExBuilder builder;
                // The default branch sets the builder to null and Succeeded to false, so the build
                // and serialize steps are skipped.
                switch (format)
                {
                case InternalExportFormat.Xls:                                            
                        builder = new XlsDevicesListBuilder(storageProxy, filePath, operationStatus);                    
                    break;                
                default:
                    builder = null;
                    this.ChangeMessage(LanguageResources.GetString("UnsupportedDateFormat"));
                    Succeeded = builder != null;
                    break;
                }
                if (Succeeded)
                {
                    //Build data
                    ExComponent exBoxList = builder.Build();
                    // A null tree from the builder counts as failure.
                    Succeeded = exBoxList != null;
                    
                    if (Succeeded)
                    {
                        //Serialize data
                        if (this.operationStatus.CanContinue)
                        {
                            exBoxList.Serialize();
                        }
                        // The result depends on the status after serialization, so a cancel or
                        // break recorded while serializing turns it into a failure.
                        Succeeded = this.operationStatus.CanContinue;
                    }
                }
                if (!Succeeded)
                {
                    StatusErrorId = "ExportFailed";
                }
            }
            catch (IOException ie)
            {
                // An IOException is reported as the output file being in use by another process,
                // and breaking the status stops the builder.
                this.operationStatus.Break();                
                this.ChangeMessage(String.Format(LanguageResources.GetString("FileIsUsedByAnotherProcess"), this.filePath));                
                EventLogger.Instance.WriteException(ie);                
                Succeeded = false;
            }
            catch (Exception ex)
            {                
                this.operationStatus.Break();                
                this.ChangeMessage(String.Format("{0}.", ex.Message));
                EventLogger.Instance.WriteException(ex);
                Succeeded = false;
            }
        }
        protected override void OnRunWorkerCompleted(RunWorkerCompletedEventArgs e)
        {
            StatusSuccessId = "ExportSuccessful";            
            base.OnRunWorkerCompleted(e);
        }                
        /// <summary>
        /// When cancelling the export, the operation is canceled, and the correponding statusErrorId variable needs to be set.
        /// </summary>        
        protected override void OnRunWorkerCanceled()
        {
            // Cancelling the shared status lets the builder and the CanContinue check stop work
            // already in progress.
            this.operationStatus.Cancel();            
            StatusErrorId = "ExportCancelled";
            base.OnRunWorkerCanceled(); 
        }
    }
}
