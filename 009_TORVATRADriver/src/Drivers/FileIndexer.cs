/*
 * Runs four background jobs (listing, indexing, checking a server index and validating a server)
 * through one shared FileIndexer instance and reports their results as events. Each Start method
 * records CurrentOperation, throws if its worker is still busy, creates a new worker, wires its
 * completion handler and starts it. The list and index starts also raise a pre-event whose handler
 * can stop the run by setting args.Result. Each completion handler turns the worker outcome into
 * OperationEventArgs, raises the matching event, disposes and clears the worker, and pushes 100%
 * to the status monitor when the operation's EndProgress is 100. Worker creation in all four Start
 * methods and creation of the shared instance are guarded by thisLock.
 */
using Melrovex.Common;
using TORVATRA.Driver.Common;
using TORVATRA.Driver.Exceptions;
using TORVATRA.Driver.Interface;
using TORVATRA.Driver.Workers.FileIndexer;
using TORVATRA.Logger;
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.IO;
using System.Xml.Serialization;

namespace TORVATRA.Driver.Drivers
{
    /// <summary>
    /// Only List is written by XmlSerializer, as a "Types" array of "Type" items; Location is
    /// marked XmlIgnore and the worker fields are NonSerialized.
    /// </summary>
    [Serializable()]
    public class FileIndexer : IDriver, IDisposable
    {
        /// <summary>
        /// Created lazily by Instance and then reused by every later Instance call.
        /// </summary>
        private static FileIndexer instance;
        private static readonly object thisLock = new object();

        /// <summary>
        /// Listing fires before the list worker starts, and a handler that sets args.Result to true
        /// stops the run; Listed fires when the worker completes.
        /// </summary>
        public event EventHandler<OperationEventArgs> Listing;
        public event EventHandler<OperationEventArgs> Listed;

        /// <summary>
        /// Indexing can stop an index run in the same way Listing does; Indexed fires on
        /// completion.
        /// </summary>
        public event EventHandler<OperationEventArgs> Indexing;
        public event EventHandler<OperationEventArgs> Indexed;

        /// <summary>
        /// Raised by the completion handlers of the check-server-index and validate-server workers;
        /// neither job raises a pre-event.
        /// </summary>
        public event EventHandler<OperationEventArgs> ServerIndexChecked;
        public event EventHandler<OperationEventArgs> ServerValidated;

        /// <summary>
        /// Receives progress percentages and messages keyed by CurrentOperation.OperationId.
        /// </summary>
        private OperationStatusMonitor mOperationStatusMonitor;

        /// <summary>
        /// Root path handed to the list and index workers when they are created.
        /// </summary>
        private string mPath;
        [XmlIgnore]
        public string Location
        {
            get { return mPath; }
            set { mPath = value; }
        }

        /// <summary>
        /// Elements from the last successful list run; it is passed to the next list worker as its
        /// argument.
        /// </summary>
        private List<IElement> mList;
        [XmlArray("Types")]
        [XmlArrayItem("Type")]
        public List<IElement> List
        {
            get { return mList; }
            set { mList = value; }
        }

        /// <summary>
        /// Combines the shared index folder with the index file name.
        /// </summary>
        public static string IndexFileRelativePath
        {
            get { return Path.Combine(Commons.IndexPath, Commons.IndexFileName); }
        }

        public static string IndexFolderRelativePath
        {
            get { return Commons.IndexPath; }
        }

        /// <summary>
        /// Set at the start of every Start method; the handlers read it when they run, so they
        /// report against the operation started most recently.
        /// </summary>
        public OperationDescription CurrentOperation { get; private set; }

        /// <summary>
        /// Worker references exist only while a job is pending; completion handlers dispose them
        /// and set them back to null.
        /// </summary>
        [NonSerialized]
        private FileIndexerListWorker mListWorker;

        [NonSerialized]
        private FileIndexerIndexWorker mIndexWorker;

        [NonSerialized]
        private FileIndexerCheckServerIndexWorker mCheckServerIndexWorker;

        [NonSerialized]
        private FileIndexerValidateServerWorker mValidateServerWorker;

        /// <summary>
        /// Used only by Instance, so the path and monitor are set together.
        /// </summary>
        private FileIndexer(OperationStatusMonitor statusMonitor, string path)
        {
            this.mPath = path;
            this.mOperationStatusMonitor = statusMonitor;
        }

        /// <summary>
        /// Leaves the path, monitor and list null. XmlSerializer needs a public parameterless
        /// constructor to deserialize.
        /// </summary>
        public FileIndexer()
        {
        }

        /// <summary>
        /// Takes the path from RegistryServices.CourierInstallationPath.
        /// </summary>
        public static FileIndexer Instance(OperationStatusMonitor statusMonitor)
        {
            string path = RegistryServices.CourierInstallationPath;
            return Instance(statusMonitor, path);
        }

        /// <summary>
        /// Double-checked locking creates the instance once. A later call reuses it, swaps in the
        /// new path and monitor, and replaces earlier callers' handlers as described below.
        /// </summary>
        public static FileIndexer Instance(OperationStatusMonitor statusMonitor, string path)
        {
            if (instance == null)
            {
                lock (thisLock)
                {
                    if (instance == null)
                    {
                        instance = new FileIndexer(statusMonitor, path);
                    }
                }
            }
            else
            {
                // Clearing these four events drops handlers left by earlier callers, so they are
                // not invoked for this caller's runs. ServerIndexChecked and ServerValidated keep
                // their subscribers.
                instance.Indexed = null;
                instance.Listed = null;
                instance.Indexing = null;
                instance.Listing = null;
                instance.mPath = path;
                instance.mOperationStatusMonitor = statusMonitor;
            }
            return instance;
        }

        /// <summary>
        /// The result arrives through Listed and progress through OnAnyWorkerProgressChanged, never
        /// as a return value.
        /// </summary>
        public void StartList(OperationDescription operation)
        {
            // Set the current operation
            CurrentOperation = operation;

            // Locked
            lock (thisLock)
            {
                // A worker that exists but is not busy is simply replaced by the new one.
                if (mListWorker != null)
                {
                    if (mListWorker.IsBusy)
                    {
                        // Throws FileIndexerException, while the other three Start methods throw
                        // SourceDriverException.
                        throw new FileIndexerException("Worker is busy!");
                    }
                }

                // Handlers are attached before RunWorkerAsync so the completion and progress
                // callbacks cannot be missed.
                mListWorker = new FileIndexerListWorker(mPath);
                mListWorker.RunWorkerCompleted += OnListRunWorkerCompleted;
                mListWorker.ProgressChanged += OnAnyWorkerProgressChanged;

                // Raise the event
                OperationEventArgs args = new OperationEventArgs();
                if (Listing != null)
                {
                    Listing(this, args);
                }
                // When the run is stopped, the created worker stays in mListWorker without running
                // and no Listed event is raised.
                if (args.Result) { return; }

                // Run
                mListWorker.RunWorkerAsync(mList);
            }
        }

        /// <summary>
        /// zipIndex is passed unchanged to the index worker, and elements become the worker's run
        /// argument.
        /// </summary>
        public void StartIndex(OperationDescription operation, string filename, List<IElement> elements, string indexId, 
            string indexVersion, bool zipIndex = false)
        {
            // Set the current operation
            CurrentOperation = operation;

            // If the previous worker has a pending cancellation, the call returns before taking
            // the lock, without starting a run or raising any event.
            if (mIndexWorker != null)
            {
                if (mIndexWorker.CancellationPending)
                {
                    return;
                }
            }
            lock (thisLock)
            {
                if (mIndexWorker != null)
                {
                    if (mIndexWorker.IsBusy)
                    {
                        throw new SourceDriverException("Worker is busy!");
                    }
                }

                // Progress is routed through the shared progress handler, as it is for listing.
                mIndexWorker = new FileIndexerIndexWorker(mPath, filename, indexId, indexVersion, zipIndex);
                mIndexWorker.RunWorkerCompleted += OnIndexWorkerRunWorkerCompleted;
                mIndexWorker.ProgressChanged += OnAnyWorkerProgressChanged;

                // Raise the event
                OperationEventArgs args = new OperationEventArgs();
                if (Indexing != null)
                {
                    Indexing(this, args);
                }
                // When a handler stops the run, the worker is created but not started, and Indexed
                // is not raised.
                if (args.Result) { return; }

                mIndexWorker.RunWorkerAsync(elements);
            }
        }

        /// <summary>
        /// Unlike listing and indexing, this run raises no pre-event and has no progress handler,
        /// so the monitor gets no intermediate progress.
        /// </summary>
        public void StartValidateServer(OperationDescription operation, string protocol, string urlToValidate)
        {
            // Set the current operation
            CurrentOperation = operation;

            // The same pending-cancellation early return as in StartIndex.
            if (mValidateServerWorker != null)
            {
                if (mValidateServerWorker.CancellationPending)
                {
                    return;
                }
            }

            lock (thisLock)
            {
                if (mValidateServerWorker != null)
                {
                    if (mValidateServerWorker.IsBusy)
                    {
                        throw new SourceDriverException("Worker is busy!");
                    }
                }

                // Only the URL is given to the validate worker.
                mValidateServerWorker = new FileIndexerValidateServerWorker(urlToValidate);
                mValidateServerWorker.RunWorkerCompleted += OnValidateServerWorkerCompleted;
                mValidateServerWorker.RunWorkerAsync();
            }
        }

        /// <summary>
        /// Follows the same pattern as StartValidateServer, but the worker receives both the
        /// protocol and the URL.
        /// </summary>
        public void StartCheckServerIndex(OperationDescription operation, string protocol, string urlToValidate)
        {
            // Set the current operation
            CurrentOperation = operation;

            if (mCheckServerIndexWorker != null)
            {
                if (mCheckServerIndexWorker.CancellationPending)
                {
                    return;
                }
            }

            lock (thisLock)
            {
                if (mCheckServerIndexWorker != null)
                {
                    if (mCheckServerIndexWorker.IsBusy)
                    {
                        throw new SourceDriverException("Worker is busy!");
                    }
                }

                // The missing-files list this worker builds becomes the event payload on
                // completion.
                mCheckServerIndexWorker = new FileIndexerCheckServerIndexWorker(protocol, urlToValidate);
                mCheckServerIndexWorker.RunWorkerCompleted += OnCheckServerIndexWorkerCompleted;
                mCheckServerIndexWorker.RunWorkerAsync();
            }
        }


        /// <summary>
        /// Calls Cancel on each worker that currently exists, without taking thisLock; each outcome
        /// still arrives through that job's completion event.
        /// </summary>
        public void Cancel()
        {
            if (mListWorker != null)
            {
                mListWorker.Cancel();
            }
            if (mIndexWorker != null)
            {
                mIndexWorker.Cancel();
            }
            if (mCheckServerIndexWorker != null)
            {
                mCheckServerIndexWorker.Cancel();
            }
            if (mValidateServerWorker != null)
            {
                mValidateServerWorker.Cancel();
            }
        }

        /// <summary>
        /// The returns inside the try leave args set, so the finally block raises Listed and cleans
        /// up on every path, including cancellation and errors.
        /// </summary>
        private void OnListRunWorkerCompleted(object sender, RunWorkerCompletedEventArgs e)
        {
            OperationEventArgs args = null;
            try
            {
                if (e.Cancelled)
                {
                    // The third argument marks the result as cancelled, with no payload and no
                    // success.
                    args = new OperationEventArgs(null, false, true);
                    return;
                }
                else if (e.Error != null)
                {
                    args = new OperationEventArgs(e.Error, false);
                    return;
                }
                else
                {
                    bool succeeded = false;
                    try
                    {
                        // A null or non-bool result throws here, and the exception becomes the
                        // event's error instead of escaping the handler.
                        succeeded = (bool)e.Result;
                    }
                    catch (Exception exception)
                    {
                        // A bool was expected as a result of the worker
                        TORVATRALog.Debug("Bool is expected as a result of worker");
                        TORVATRALog.Debug(exception.ToString());

                        // Unknown return
                        args = new OperationEventArgs(exception, false);
                        return;
                    }

                    // Params
                    if (mListWorker != null)
                    {
                        // Handlers get a read-only wrapper over the worker's list. mList is
                        // replaced only on success, so a failed run keeps the previous list for
                        // the next StartList.
                        args = new OperationEventArgs(mListWorker.List.AsReadOnly(), succeeded);
                        if (succeeded)
                        {
                            this.mList = mListWorker.List;
                        }
                    }
                }
            }
            finally
            {
                // Event
                Listed?.Invoke(this, args);

                // The worker is disposed after Listed is raised, and the field is cleared so the
                // next StartList creates a new worker.
                if (mListWorker != null)
                {
                    mListWorker.Dispose();
                    mListWorker = null;
                }
                // Final progress is forced only when the operation is meant to end at 100. For
                // example, with EndProgress 60 this step is skipped and the value set by the last
                // progress report stands.
                if (CurrentOperation.EndProgress == 100)
                {
                    mOperationStatusMonitor.SetProgress(CurrentOperation.OperationId, 100);
                }
            }
        }

        /// <summary>
        /// Unlike the list handler, this one has no try/finally, and it casts e.Result to bool
        /// directly.
        /// </summary>
        private void OnIndexWorkerRunWorkerCompleted(object sender, RunWorkerCompletedEventArgs e)
        {
            // If the worker ended in error, raise the event with the exception
            OperationEventArgs args = null;
            if (e.Cancelled)
            {
                args = new OperationEventArgs(null, false, true);
            }
            else if (e.Error != null)
            {
                args = new OperationEventArgs(e.Error, false);
            }
            else
            {
                // Params
                args = new OperationEventArgs(mIndexWorker.List.AsReadOnly(), (bool)e.Result);
            }

            if (Indexed != null)
            {
                Indexed(this, args);
            }

            // Clearing the field after Indexed lets the next StartIndex skip both the busy check
            // and the cancellation check.
            if (mIndexWorker != null)
            {
                mIndexWorker.Dispose();
                mIndexWorker = null;
            }
            if (CurrentOperation.EndProgress == 100)
            {
                mOperationStatusMonitor.SetProgress(CurrentOperation.OperationId, 100);
            }
        }

        /// <summary>
        /// Same structure as the list handler, but success carries no payload, so args holds only
        /// the flag or the error.
        /// </summary>
        private void OnValidateServerWorkerCompleted(object sender, RunWorkerCompletedEventArgs e)
        {
            OperationEventArgs args = null;
            try
            {
                if (e.Cancelled)
                {
                    args = new OperationEventArgs(null, false, true);
                    return;
                }
                else if (e.Error != null)
                {
                    args = new OperationEventArgs(e.Error, false);
                    return;
                }
                else
                {
                    bool succeeded = false;
                    try
                    {
                        succeeded = (bool)e.Result;
                    }
                    catch (Exception exception)
                    {
                        // A bool was expected as a result of the worker
                        TORVATRALog.Debug("Bool is expected as a result of worker");
                        TORVATRALog.Debug(exception.ToString());

                        // Unknown return
                        args = new OperationEventArgs(exception, false);
                        return;
                    }

                    // Params
                    args = new OperationEventArgs(null, succeeded);
                }
            }
            finally
            {
                // Raised from the finally block, so it also fires on cancellation, error and a bad
                // result type.
                ServerValidated?.Invoke(this, args);

                if (mValidateServerWorker != null)
                {
                    mValidateServerWorker.Dispose();
                    mValidateServerWorker = null;
                }
                if (CurrentOperation.EndProgress == 100)
                {
                    mOperationStatusMonitor.SetProgress(CurrentOperation.OperationId, 100);
                }
            }
        }

        /// <summary>
        /// The payload on success is the worker's MissingFilesList rather than an element list.
        /// </summary>
        private void OnCheckServerIndexWorkerCompleted(object sender, RunWorkerCompletedEventArgs e)
        {
            // If the worker ended in error, raise the event with the exception
            OperationEventArgs args = null;
            if (e.Cancelled)
            {
                args = new OperationEventArgs(null, false, true);
            }
            else if (e.Error != null)
            {
                args = new OperationEventArgs(e.Error, false);
            }
            else
            {
                // Params
                args = new OperationEventArgs(mCheckServerIndexWorker.MissingFilesList, (bool)e.Result);
            }

            if (ServerIndexChecked != null)
            {
                ServerIndexChecked(this, args);
            }

            if (mCheckServerIndexWorker != null)
            {
                mCheckServerIndexWorker.Dispose();
                mCheckServerIndexWorker = null;
            }
            // Same rule as the other handlers: progress is set to 100 only when EndProgress is
            // 100.
            if (CurrentOperation.EndProgress == 100)
            {
                mOperationStatusMonitor.SetProgress(CurrentOperation.OperationId, 100);
            }
        }

        /// <summary>
        /// Shared by the list and index workers. Each report both sets the percentage and adds the
        /// worker's UserState as an Info message for the current operation.
        /// </summary>
        private void OnAnyWorkerProgressChanged(object sender, ProgressChangedEventArgs e)
        {
            // Update the percentage
            mOperationStatusMonitor.SetProgress(CurrentOperation.OperationId, e.ProgressPercentage);

            // Update the message
            ServiceMessage message = new ServiceMessage(e.UserState, ServiceMessageImportance.Info);
            mOperationStatusMonitor.AddMessage(CurrentOperation.OperationId, message);
        }

        /// <summary>
        /// Standard dispose pattern. Suppressing finalization matters only to subclasses that add a
        /// finalizer.
        /// </summary>
        public void Dispose()
        {
            Dispose(true);
            GC.SuppressFinalize(this);
        }

        /// <summary>
        /// Releases the list and index workers and clears their fields when called from Dispose.
        /// </summary>
        protected virtual void Dispose(bool disposing)
        {
            if (disposing)
            {
                if (mListWorker != null)
                {
                    mListWorker.Dispose();
                    mListWorker = null;
                }
                if (mIndexWorker != null)
                {
                    mIndexWorker.Dispose();
                    mIndexWorker = null;
                }
            }
        }
    }
}
