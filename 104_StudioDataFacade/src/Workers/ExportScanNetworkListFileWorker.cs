/*
 * Writes a list of scanned network devices, taken from a list view's items, to a document file
 * through a DocExporter built for the given connection, port and print mode. Export can be called
 * directly or through OnDoWork on a background thread, and cancel is forwarded to the exporter
 * under a dedicated lock.
 */
using System;
using System.ComponentModel;
using System.Windows.Forms;
using Studio.Data.Facade.Settings.Export.Doc;
using Studio.Data.Facade.Verification;
using Studio.Data.Model.Configuration;
using Melrovex.Globalization;
using Studio.Logger;
namespace Studio.Data.Facade.Workers
{
    public class ExportScanNetworkListFileWorker : BackgroundOperation, IVerifiesOutputFilesAttributes
    {
        private System.Windows.Forms.ListView.ListViewItemCollection mDevicesList;
        private String mFileName;
        private DocExporter mExporter;
        private readonly object mExporterSync = new object();

        public ExportScanNetworkListFileWorker(DataConnection connection, ListView.ListViewItemCollection devicesList, 
            String comPort, String fileName, bool isPrintVersion)
        {
            this.mDevicesList = devicesList;
            this.mFileName = fileName;
            this.mExporter = new DocExporter(connection, comPort, isPrintVersion);
        }


        /// <summary>
        /// Sets Succeeded only when PrepareStructures returns true and SaveFile completes; a false
        /// return leaves Succeeded untouched here. Any outcome other than success sets the
        /// ExportFailed id.
        /// </summary>
        public bool Export()
        {
            try
            {
                this.ChangeMessage(LanguageResources.GetString("ExportScanNetworkDeviceList") + "...");
                if (this.mExporter.PrepareStructures(this.mDevicesList, this.mFileName))
                {
                    this.mExporter.SaveFile();
                    this.Succeeded = true;
                }
            }
            catch (Exception ex)
            {
                EventLogger.Instance.WriteException(ex);
                // The full exception text, stack trace included, is shown as the worker message.
                this.ChangeMessage(ex.ToString());
                this.Succeeded = false;
            }
            if (!this.Succeeded)
            {
                StatusErrorId = "ExportFailed";
            }
            return this.Succeeded;
        }

        /// <summary>
        /// Exceptions escaping Export are swallowed, and the base OnDoWork runs after the export
        /// rather than before it.
        /// </summary>
        protected override void OnDoWork(DoWorkEventArgs e)
        {
            try
            {
                Export();
            }
            catch(Exception) { }
            finally
            {
                base.OnDoWork(e);
            }
        }

        protected override void OnRunWorkerCompleted(RunWorkerCompletedEventArgs e)
        {
            try 
            {
                StatusSuccessId = "ExportSuccessful";
            }
            finally
            {
                base.OnRunWorkerCompleted(e);
            }
        }

        protected override void OnRunWorkerCanceled()
        {
            StatusErrorId = "ExportCancelled";
            CancelExport();
            base.OnRunWorkerCanceled();
        }

        /// <summary>
        /// Locks on mExporterSync rather than on this, so cancel is serialized only with other code
        /// holding that lock.
        /// </summary>
        private void CancelExport()
        {
            lock (this.mExporterSync)
            {
                if (this.mExporter != null)
                {
                    this.mExporter.CancelOperation();
                }
            }
        }

        // The file attributes verifiers that must be set and verified before doing any outputting.
        public IFileAttributesVerifier[] FileAttributesVerifiers { get; set; }
    }
}
