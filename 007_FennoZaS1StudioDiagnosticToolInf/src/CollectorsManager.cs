/*
 * Runs a fixed list of information collectors in order, raising progress after each, then writes
 * what they gathered to an XML report in a new temporary folder and copies embedded resources
 * whose names contain "Report." beside it. CollectWorker builds the manager, registers the
 * collectors in its constructor and turns the manager's ProgressChanged events into
 * BackgroundWorker percentages. On a background run, OnDoWork collects first, then saves, and
 * returns the folder path as the result. Collection must come first because the report reads each
 * collector's Collected pairs.
 */
using System;
using System.Collections.Generic;
using System.Text;
using FennoZa.S1.Studio.DiagnosticTool.Base;
using System.Xml;
using System.Reflection;
using System.IO;
using System.Windows.Forms;
using System.ComponentModel;

namespace FennoZa.S1.Studio.DiagnosticTool.Information
{
    public class CollectorsManager
    {
        /// <summary>
        /// The queue is only enumerated and never dequeued, so collectors stay registered and run
        /// and report in the order they were added.
        /// </summary>
        private readonly Queue<ICollector> collectorsQueue = new Queue<ICollector>();
        
        /// <summary>
        /// Default name used by ReportToXml() and by CollectWorker when naming the report inside
        /// its output folder.
        /// </summary>
        private String mReportFileName = "Report.xml";

        public CollectorsManager()
        {
                        
        }

        public event EventHandler<ProgressEventArgs> ProgressChanged;

        public String ReportFileName
        {
            get {
                return mReportFileName; 
            }
        }

        public void AddCollector(ICollector collector)
        {
            collectorsQueue.Enqueue(collector);
        }

        /// <summary>
        /// Runs every collector on the calling thread. A collector that throws is skipped and
        /// raises no event, so the counter counts only successes: with 9 collectors and one
        /// failing, the last event is 8 of 9.
        /// </summary>
        public void CollectItems()
        {
            var collectedCount = 0;

            foreach (var collector in collectorsQueue)
            {   
                try
                {
                    collector.Collect();

                    if (ProgressChanged != null)
                    {
                        ProgressChanged(this, new ProgressEventArgs(++collectedCount, this.collectorsQueue.Count));
                    }
                }
                catch (Exception ) { }
            }
        }

        /// <summary>
        /// Checks for cancellation before each collector and stops at the first pending request.
        /// Unlike the other overload, the index advances and progress is raised even when Collect
        /// throws, so a full run always ends at 9 of 9.
        /// </summary>
        public void CollectItems(BackgroundWorker worker)
        {
            var collectedIndex = 0;

            foreach (var collector in collectorsQueue)
            {
                if (worker.CancellationPending)
                    break;

                try
                {
                    collector.Collect();

                }
                catch(Exception  ){}

                ++collectedIndex;

                if (ProgressChanged != null)
                    ProgressChanged(this, new ProgressEventArgs(collectedIndex, this.collectorsQueue.Count));
            };
        }

        /// <summary>
        ///Creates a xml report file to export the collected data
        /// </summary>
        public void ReportToXml()
        {
            ReportToXml(mReportFileName);
        }

        public void ReportToXml(String fileName)
        {
            try
            {
                var writer = new XmlTextWriter(fileName, Encoding.UTF8);
                writer.WriteStartDocument();
                // The processing instruction tells viewers to apply report.xsl from the same
                // folder as the report.
                writer.WriteProcessingInstruction("xml-stylesheet", "type=\"text/xsl\" href=\"report.xsl\"");

                // Document root element  
                writer.WriteStartElement("Report");
                writer.WriteAttributeString("ReportDate", DateTime.Now.ToString());
                writer.WriteAttributeString("ReportTitle", "Tortenor Studio - Maintenance Report");

                foreach (var collector in collectorsQueue)
                {
                    ReportCollectorToXml(collector, writer);
                }

                // close Report element  
                writer.WriteEndElement();

                // write the end of the document and close the writer  
                writer.WriteEndDocument();
                writer.Close();
            }
            catch (UnauthorizedAccessException)
            {
                // Access denial is turned into an ArgumentException naming the path. Other
                // exceptions are ignored, and the file keeps whatever had been written.
                throw new ArgumentException("Cannot write report file to " + fileName);
            }
            catch (Exception )
            {
            }
        }

        /// <summary>
        /// Writes one InfoGroup per collector. It holds a GroupName with InformationType, then one
        /// Element with Name and Value children for each key/value pair of Collected, in
        /// enumeration order.
        /// </summary>
        private void ReportCollectorToXml(ICollector collector, XmlTextWriter writer)
        {
            writer.WriteStartElement("InfoGroup");
            writer.WriteStartElement("GroupName");
            writer.WriteString(collector.InformationType);
            writer.WriteEndElement();

            foreach (var de in collector.Collected)
            {
                writer.WriteStartElement("Element");
                writer.WriteStartElement("Name");
                writer.WriteString(de.Key);
                writer.WriteEndElement();
                writer.WriteStartElement("Value");
                writer.WriteString(de.Value);
                writer.WriteEndElement();
                writer.WriteEndElement();
            }

            writer.WriteEndElement();
        }

        public void SaveEmbeddedResources(String destPath)
        {
            Assembly myA = Assembly.GetExecutingAssembly();

            foreach (string s in myA.GetManifestResourceNames())
            {
                int iIndex = s.IndexOf("Report.");
                
                // The check needs index greater than 0, so a resource whose name starts with
                // "Report." is skipped. The file name is the text from "Report." onward, so a
                // resource named A.B.Report.xsl is written as Report.xsl.
                if (iIndex > 0)
                {
                    string _fileToWrite = s.Substring(iIndex);

                    try
                    {

                        // The resource is read and written as text, not copied as raw bytes.
                        using (StreamReader streamReader = new StreamReader(myA.GetManifestResourceStream(s)))
                        {
                            using (StreamWriter streamWriter = new StreamWriter(Path.Combine(destPath, _fileToWrite)))
                            {
                                streamWriter.Write(streamReader.ReadToEnd());
                            }
                        }
                    }
                    catch (Exception ea)
                    {
                         // A failure on one resource is printed, and the loop goes on to the next.
                         Console.WriteLine(ea.Message);
                    }
                }
            }
        }
    }

    public class CollectWorker : BackgroundWorker
    {
        private readonly CollectorsManager mCollectorsManager = new CollectorsManager();

        public CollectWorker()
        {
            // ReportProgress throws unless reporting is enabled. Cancellation support lets
            // CancelAsync set the CancellationPending flag that CollectItems(worker) checks.
            WorkerReportsProgress = true;
            WorkerSupportsCancellation = true;

            //Add collectors
            mCollectorsManager.AddCollector(new SysPreferencesCollector());
            mCollectorsManager.AddCollector(new StudioInformationCollector());
            mCollectorsManager.AddCollector(new DefaultStorageInformationCollector());
            mCollectorsManager.AddCollector(new OleDBCollector());
            mCollectorsManager.AddCollector(new OtherApplicationInformationCollector());
            mCollectorsManager.AddCollector(new GlobalAssemblyCacheCollector());
            mCollectorsManager.AddCollector(new EventLogCollector());
            mCollectorsManager.AddCollector(new InstalledFilesCollector());
            mCollectorsManager.AddCollector(new RegistryCollector());

            mCollectorsManager.ProgressChanged += OnProgressChanged;
        }

        public CollectorsManager CollectorsManager
        {
            get {
                return mCollectorsManager; 
            }
        }

        private void OnProgressChanged(object sender, ProgressEventArgs e)
        {
            // Integer percentage: 3 of 9 gives 300 / 9 = 33.
            ReportProgress(e.Value * 100 / e.Max);
        }

        protected override void OnDoWork(DoWorkEventArgs e)
        {
            base.OnDoWork(e);
            try
            {
                // If cancelled, collection stops early, but the report is still saved with
                // whatever was collected.
                mCollectorsManager.CollectItems(this);
                // A random name under the temp folder gives each run its own directory. That path
                // becomes e.Result for the completion handler.
                String path = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName());
                Directory.CreateDirectory(path);
                SaveReport(path);
                e.Result = path;
            }
            catch(Exception ex)
            {
                throw ex;
            }
        }

        private void SaveReport(String path)
        {
            try
            {
                mCollectorsManager.ReportToXml(Path.Combine(path, mCollectorsManager.ReportFileName));
                mCollectorsManager.SaveEmbeddedResources(path);
            }
            catch (Exception ea)
            {
                // Save errors are shown here instead of being passed on, so OnDoWork still returns
                // the folder path.
                MessageBox.Show(ea.Message, "Error");
            }
        }
    }

}
