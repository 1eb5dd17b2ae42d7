/*
 * Builds a printable document from a scanned network device list. It exports the list to a Word
 * file in the temp folder, converts that to PDF with Syncfusion, loads the PDF into a viewer
 * control, and exposes the viewer's PrintDocument as Document. OnDoWork runs PrepareToPrint on the
 * worker thread, and DeleteTemporaryFiles removes both temp files afterwards.
 */
using System;
using System.ComponentModel;
using System.Drawing.Printing;
using System.IO;
using System.Windows.Forms;
using Melrovex.Globalization;
using Studio.Data.Model.Configuration;
using Studio.Logger;

namespace Studio.Data.Facade.Workers
{
    public class PrintScanNetworkListResultWorker : BackgroundOperation
    {
        private string fullDocFilePath;
        private string fullPdfFilePath;
        private string comPortNumber;
        private ListView.ListViewItemCollection mDevicesList;
        private DataConnection dataConnection;

        public PrintDocument Document { get; private set; }
        private Syncfusion.Windows.Forms.PdfViewer.PdfViewerControl mPdfViewer;
        private readonly object mExporterSync = new object();

        public PrintScanNetworkListResultWorker(DataConnection connection, ListView.ListViewItemCollection devicesList, string comPort, bool isPrintVersion)
        {
            // Both file names start with the current time down to the second, with an unpadded
            // hour, so two workers created in the same second get the same names.
            string tempPath = Path.GetTempPath();
            string docName = string.Format("{0}wordDocument.doc", DateTime.Now.ToString("yyyy_MM_dd_H_mm_ss"));
            string pdfName = string.Format("{0}pdfDocument.pdf", DateTime.Now.ToString("yyyy_MM_dd_H_mm_ss"));
            comPortNumber = comPort;
            // Plain concatenation works because Path.GetTempPath returns a path ending in a
            // directory separator.
            fullDocFilePath = string.Format("{0}{1}", tempPath, docName);
            fullPdfFilePath = string.Format("{0}{1}", tempPath, pdfName);
            dataConnection = connection;
            mDevicesList = devicesList;
        }

        /// <summary>
        /// To return documents when specifing info...
        /// </summary>
        public bool PrepareToPrint()
        {
            try
            {
                ChangeMessage(LanguageResources.GetString(RealLanguageTerms.PrepareToPrinting) + "...");

                ExportScanNetworkListFileWorker exportWorker = new ExportScanNetworkListFileWorker(
                    dataConnection, mDevicesList, comPortNumber, fullDocFilePath, true);
                // Export must finish writing the .doc file before it is opened for conversion just
                // below.
                exportWorker.Export();

                var wordDocument = new Syncfusion.DocIO.DLS.WordDocument(fullDocFilePath, Syncfusion.DocIO.FormatType.Doc);
                var pdfconverter = new Syncfusion.DocToPDFConverter.DocToPDFConverter();
                var pdfDocument = pdfconverter.ConvertToPDF(wordDocument);

                pdfDocument.Save(fullPdfFilePath);

                mPdfViewer = new Syncfusion.Windows.Forms.PdfViewer.PdfViewerControl();
                // Loading the saved PDF into the viewer is what provides the PrintDocument used
                // for printing.
                mPdfViewer.Load(fullPdfFilePath);

                // Assigning print document property to get access to print information
                Document = mPdfViewer.PrintDocument;
            }
            catch (Exception ex)
            {
                EventLogger.Instance.WriteException(ex);
                ChangeMessage(ex.ToString());
                // ex.ToString() puts the full exception text, stack trace included, into the
                // user-visible messages.
                Succeeded = false;
            }

            // This method only ever sets Succeeded to false, so a false value, whether from the
            // catch or from earlier, selects the ExportFailed status.
            if (!Succeeded)
            {
                StatusErrorId = AreLanguageTerms.ExportFailed;
            }

            return Succeeded;
        }

        protected override void OnDoWork(DoWorkEventArgs e)
        {
            try
            {
                // Any exception escaping PrepareToPrint is swallowed, and the base handling still
                // runs afterwards in finally.
                PrepareToPrint();
            }
            catch (Exception )
            {
                return;
            }
            finally
            {
                base.OnDoWork(e);
            }
        }

        protected override void OnRunWorkerCompleted(RunWorkerCompletedEventArgs e)
        {
            try
            {
                // The success text id is set on every completion, and the base class gets the
                // event even if this throws.
                StatusSuccessId = AreLanguageTerms.ExportSuccessful;
            }
            finally
            {
                base.OnRunWorkerCompleted(e);
            }
        }

        /// <summary>
        /// Returns true when no delete throws, so missing files count as success. If the .doc
        /// delete throws, the PDF is left in place and false is returned.
        /// </summary>
        public bool DeleteTemporaryFiles()
        {
            bool result = false;
            try
            {
                if (System.IO.File.Exists(fullDocFilePath))
                    System.IO.File.Delete(fullDocFilePath);
                if (System.IO.File.Exists(fullPdfFilePath))
                    System.IO.File.Delete(fullPdfFilePath);
                result = true;
            }
            catch
            {
                result = false;
            }
            return result;
        }
    }
}
