/*
 * Holds the list of fixable issues and runs detection, repair and report writing over it. Issues
 * are added with AddIssue but never dequeued, so the queue acts as an ordered list that every pass
 * enumerates from the start and that ListItems hands out directly. Detection and repair report
 * progress through ProgressChanged as a running count and a total. After a repair, ReportFixToXml
 * writes each issue's name, status and message to an XML file that refers to a reportfix.xsl
 * stylesheet, and SaveEmbeddedResources copies the assembly's ReportFix resources into a folder.
 */
using System;
using System.Collections.Generic;
using System.Text;

using Melrovex.Diagnostics;
using FennoZa.S1.Studio.DiagnosticTool.Base;
using System.Reflection;
using System.IO;
using System.Xml;

namespace FennoZa.S1.Studio.DiagnosticTool.Diagnostics
{
    public class IssuesManager
    {
        /// <summary>
        /// Public and returned by ListItems as the same instance, so callers see and can change the
        /// live queue; adding to it while a pass is enumerating makes that pass throw
        /// InvalidOperationException.
        /// </summary>
        public Queue<IFixableIssue> mIssueQueue = new Queue<IFixableIssue>();
        public event EventHandler<ProgressEventArgs> ProgressChanged;
        /// <summary>
        /// Fixed report file name; there is no setter, so it stays ReportFix.xml.
        /// </summary>
        private string mReporFixtFileName = "ReportFix.xml";

        public string ReporFixtFileName
        {
            get { return mReporFixtFileName; }
        }
        public IssuesManager(){
        
        }
        public void AddIssue(IFixableIssue issue)
        {
            mIssueQueue.Enqueue(issue);
        }
        /// <summary>
        /// Unlike Detect, an exception from any issue stops this pass and propagates, leaving later
        /// issues unchecked.
        /// </summary>
        public void CheckAll()
        {
            int progress = 0;
            foreach (IFixableIssue issue in mIssueQueue)
            {
                issue.Detect();
                if (ProgressChanged!=null)
                {
                    // Pre-incremented, so the first event reports 1 of Count and the last reports
                    // Count of Count.
                    ProgressChanged(this, new ProgressEventArgs(++progress, mIssueQueue.Count));
                }
            }
        }
        public Queue<IFixableIssue> ListItems() {
            return mIssueQueue;
        }
        /// <summary>
        /// Each issue's Detect runs in its own try; a throwing issue is skipped silently and raises
        /// no progress event, so with five issues and one failure the last event reports 4 of 5.
        /// </summary>
        public void Detect()
        {
            int progress = 0;
            foreach (IFixableIssue issue in mIssueQueue)
            {
                try
                {
                    issue.Detect();
                    if (ProgressChanged != null)
                    {
                        ProgressChanged(this, new ProgressEventArgs(++progress, mIssueQueue.Count));
                    }
                }
                catch (Exception)
                {
                }
            }
        }

        /// <summary>
        /// Fixes only the issues that need repair. The progress total is their count, but an event is
        /// raised for every queued issue.
        /// </summary>
        public void Repair()
        {
            //Number of elements to repair
            int numberOfElements = 0;
            // The first pass counts the issues needing repair so that the progress total is known
            // before any fix runs.
            foreach (IFixableIssue issue in mIssueQueue)
            {
                if (issue.Status == IssueStatus.RepairNeed)
                {
                    numberOfElements++;
                }
            }

            int progress = 0;
            foreach (IFixableIssue issue in mIssueQueue)
            {
                if (issue.Status == IssueStatus.RepairNeed)
                {
                    progress++;
                    // A failed fix of a registry issue falls back to a separate fixing tool run on
                    // the process's current directory; failed fixes of other types get no second
                    // attempt.
                    if (issue.Fix() == false)
                    {
                        if (issue is global::Studio.Diagnostics.PSLRegistryFixabeIssue)
                        {
                            global::Studio.Diagnostics.PSLRegistryFixingTool.Execute(Environment.CurrentDirectory);
                        }
                    }
                

                }

                // Raised for every queued issue: with three issues where only the first and third
                // need repair, the events report 1/2, 1/2 and 2/2; with none needing repair each
                // event reports 0/0.
                if (this.ProgressChanged != null)
                {
                    this.ProgressChanged(this, new ProgressEventArgs(progress, numberOfElements));
                }

            }
        }

        public void ReportFixToXml(string fileName)
        {
            try
            {
                // Creates or overwrites the file in UTF-8; only an access-denied failure is turned
                // into an ArgumentException, and other I/O errors propagate unchanged.
                XmlTextWriter writer = new XmlTextWriter(fileName, Encoding.UTF8);
                writer.WriteStartDocument();

                writer.WriteProcessingInstruction("xml-stylesheet", "type=\"text/xsl\" href=\"reportfix.xsl\"");

                writer.WriteStartElement("Report");
                // Uses current-culture date text, so its format depends on the machine's settings.
                writer.WriteAttributeString("ReportDate", DateTime.Now.ToString());
                writer.WriteAttributeString("ReportTitle", "Tortenor Studio - Fix Report");

                // Every queued issue is written, not only those that were repaired.
                foreach (IFixableIssue collector in mIssueQueue)
                {
                    ReportCollectorToXml(collector, writer);
                }

                writer.WriteEndElement();

                writer.WriteEndDocument();

                writer.Close();
            }
            catch (UnauthorizedAccessException)
            {
                throw new ArgumentException("Cannot write report file to " + fileName);
            }
        }

        public void SaveEmbeddedResources(string destPath)
        {
            Assembly myAsm = Assembly.GetExecutingAssembly();
            string[] names = myAsm.GetManifestResourceNames();
            foreach (string name in names)
            {
                // The marker must follow at least one character, so a resource name starting with
                // ReportFix. is not saved; a name such as Some.Ns.ReportFix.xsl is written as
                // ReportFix.xsl.
                int offset = name.IndexOf("ReportFix.");
                if (offset > 0)
                {
                    // resource found, save to file
                    string resName = name.Substring(offset);
                    try
                    {
                        // Copied as text through a reader and a writer, overwriting a file of the
                        // same name; any failure skips just that resource.
                        using (StreamReader res = new StreamReader(myAsm.GetManifestResourceStream(name)))
                        {
                            using (StreamWriter file = new StreamWriter(Path.Combine(destPath, resName)))
                            {
                                file.Write(res.ReadToEnd());
                            }
                        }
                    }
                    catch (Exception)
                    {

                    }
                }
            }
        }


        /// <summary>
        /// Writes one Issue element with IssueName, CheckStatus and Message children; the
        /// CheckStatus element holds the issue's Status value.
        /// </summary>
        private void ReportCollectorToXml(IFixableIssue collector, XmlTextWriter writer)
        {
            writer.WriteStartElement("Issue");
            writer.WriteStartElement("IssueName");
            writer.WriteString(collector.Name);
            writer.WriteEndElement();
            writer.WriteStartElement("CheckStatus");
            writer.WriteString(collector.Status.ToString());
            writer.WriteEndElement();
            writer.WriteStartElement("Message");
            writer.WriteString(collector.Message);
            writer.WriteEndElement();
            writer.WriteEndElement();
        }
        public void Reset() { 
            
        }
    }
}
