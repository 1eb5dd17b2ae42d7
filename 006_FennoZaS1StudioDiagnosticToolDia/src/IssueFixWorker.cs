/*
 * Runs either a check or a repair of registered issues on a background thread and reports their
 * progress as a percentage. The constructor registers one issue with the manager and subscribes to
 * its progress events. Set WorkType before starting the worker: Check resets the manager and then
 * checks all issues. Repair runs the repair and writes a report into a new temporary folder, whose
 * path becomes the work result.
 */
using FennoZa.S1.Studio.DiagnosticTool.Base;
using Studio.Diagnostics;
using System;
using System.ComponentModel;
using System.IO;

namespace FennoZa.S1.Studio.DiagnosticTool.Diagnostics
{
    public enum WorkType
    {
        Check = 0,
        Repair = 1
    }
    public class IssueFixWorker : BackgroundWorker
    {
        private readonly IssuesManager mCollectorsManager = new IssuesManager();

        public IssuesManager IssuesManager => mCollectorsManager;

        private WorkType mWorkType;
        public WorkType WorkType
        {
            set { mWorkType = value; }
            get { return mWorkType; }
        }

        public IssueFixWorker() : base()
        {
            this.WorkerReportsProgress = true;

            // This is the only issue registered, so checks and repairs act on it alone.
            mCollectorsManager.AddIssue(new PSLRegistryFixabeIssue());

            mCollectorsManager.ProgressChanged += OnProgressChanged;
        }

        private void OnProgressChanged(object sender, ProgressEventArgs e)
        {
            // Multiplying before the integer division keeps precision, for example Value 3 and Max
            // 4 give 300 / 4 = 75.
            ReportProgress(e.Value * 100 / e.Max);
        }

        override protected void OnDoWork(DoWorkEventArgs e)
        {
            base.OnDoWork(e);

            try
            {
                switch (this.WorkType)
                {
                    case WorkType.Check:
                        mCollectorsManager.Reset();
                        mCollectorsManager.CheckAll();
                        break;
                    case WorkType.Repair:
                        {
                            mCollectorsManager.Repair();
                            // A random name gives each repair run its own folder under the temp
                            // path, so earlier reports are not overwritten.
                            string internalPath = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName());
                            Directory.CreateDirectory(internalPath);
                            SaveFixReport(internalPath);
                            // The folder path reaches the RunWorkerCompleted handler through
                            // Result.
                            e.Result = internalPath;
                        }
                        break;
                }
            }
            catch (Exception ex)
            {
                throw ex;
            }
        }

        public void SaveFixReport(string outputFolder)
        {
            try
            {
                // The report and the embedded resources go into the same folder, and any exception
                // while writing them is ignored.
                this.mCollectorsManager.ReportFixToXml(Path.Combine(outputFolder, this.mCollectorsManager.ReporFixtFileName));
                this.mCollectorsManager.SaveEmbeddedResources(outputFolder);
            }
            catch (Exception)
            {
            }
        }
    }
}
