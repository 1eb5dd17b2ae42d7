/*
 * Keeps one process-wide driver that runs each user operation on its own background worker and
 * reports progress through an OperationStatusMonitor. Each Start method records CurrentOperation,
 * rejects a busy worker and creates a fresh worker wired to its completion handler and the shared
 * progress handler. It then raises a "before" event, and a subscriber that sets Result to true
 * takes over the work, so the worker is never started. Completion handlers turn cancellation,
 * errors and the worker's bool result into OperationEventArgs, raise the matching "after" event,
 * dispose the worker and clear its field. mList, filled by a successful listing, feeds the list
 * and update workers and is pruned after an uninstall.
 */
using TORVATRA.Driver.Common;
using TORVATRA.Driver.Exceptions;
using TORVATRA.Driver.Interface;
using TORVATRA.Driver.Workers.UserDriver;
using System;
using System.Collections.Concurrent;
using System.Collections.Generic;

namespace TORVATRA.Driver.Drivers
{
    public class UserDriver : IUserDriver
    {
        /// <summary>
        /// Each operation has a before and after pair. A before-handler may set Result to true to
        /// skip the built-in worker, and the after-event carries the outcome built by the
        /// completion handler.
        /// </summary>
        public event EventHandler<OperationEventArgs> Updating = null;
        public event EventHandler<OperationEventArgs> Updated = null;
        public event EventHandler<OperationEventArgs> DetailsGetting = null;
        public event EventHandler<OperationEventArgs> DetailsGot = null;
        public event EventHandler<OperationEventArgs> Uninstalling = null;
        public event EventHandler<OperationEventArgs> Uninstalled = null;
        public event EventHandler<OperationEventArgs> Listing = null;
        public event EventHandler<OperationEventArgs> Listed = null;
        public event EventHandler<OperationEventArgs> CDMCreating = null;
        public event EventHandler<OperationEventArgs> CDMCreated = null;
        public event EventHandler<OperationEventArgs> UpdatingDescriptions = null;
        public event EventHandler<OperationEventArgs> UpdatedDescriptions = null;
        public event EventHandler<OperationEventArgs> DMsTemplateCreating = null;
        public event EventHandler<OperationEventArgs> DMsTemplateCreated = null;
        /// <summary>
        /// The single shared instance, created under classLock by Instance.
        /// </summary>
        private static UserDriver mInstance;
        private OperationStatusMonitor mOperationStatusMonitor;
        /// <summary>
        /// The element list from the last successful listing. It is passed to later list and update
        /// runs and trimmed after an uninstall.
        /// </summary>
        private List<IElement> mList;
        /// <summary>
        /// Replaced only when a listing worker returns true.
        /// </summary>
        private Melrovex.DescriptionReader.Data.GroupContainer mGroups;
        private string mLocalPath;
        /// <summary>
        /// One field per worker kind. Each is replaced on every start and set back to null by its
        /// completion handler, so null means the worker is idle or has not run yet.
        /// </summary>
        private UserDriverListWorker mListWorker;
        private UserDriverUninstallWorker mUninstallWorker;
        private UserDriverUpdateDetailsWorker mUpdateDetailsWorker;
        private UserDriverUpdateWorker mUpdateWorker;
        private UserDriverCreateCDMWorker mCreateCDMWorker;
        private UserDriverUpdateDescriptionsWorker mUpdateDescriptionsWorker;
        private UserDriverCreateDMsTemplateWorker mCreateDMsTemplateWorker;
        [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
        private static object classLock = new object();

        public Melrovex.DescriptionReader.Data.GroupContainer Groups
        {
            get { return mGroups; }
            set { mGroups = value; }
        }

        public string LocalPath
        {
            get
            {
                return mLocalPath;
            }
        }

        public List<IElement> List
        {
            get
            {
                return mList;
            }
            set
            {
                mList = value;
            }
        }

        /// <summary>
        /// Returns WorkerEndState.None when no uninstall worker exists, which is also the case once
        /// its completion handler has run.
        /// </summary>
        public WorkerEndState UninstallWorkerOperationState
        {
            get
            {
                if (mUninstallWorker != null)
                    return mUninstallWorker.OperationState;
                return WorkerEndState.None;
            }
        }

        /// <summary>
        /// True when no update worker exists or the existing one is no longer busy.
        /// </summary>
        public bool UpdateIndexFinished
        {
            get
            {
                return mUpdateWorker == null ? true : mUpdateWorker.IsBusy == false;
            }
        }

        /// <summary>
        /// Shared by all workers. Progress and messages from any worker are reported under
        /// whichever operation was started last. Each Start method sets this before its busy check,
        /// so the value changes even when that call throws.
        /// </summary>
        public OperationDescription CurrentOperation { get; private set; }

        /// <summary>
        /// Becomes true only when the uninstall completion handler clears the worker field.
        /// </summary>
        public bool UninstallFinished { get { return mUninstallWorker == null; } }

#pragma warning disable 0169
        /// <summary>
        /// Held by the Start methods while a worker is created, wired and started; the completion
        /// handlers do not take it.
        /// </summary>
        [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
        private object thisLock = new object();
#pragma warning restore 0169

        /// <summary>
        /// Uses the ProgramData folder from Melrovex.Common.Environment as the local path.
        /// </summary>
        public static UserDriver Instance(OperationStatusMonitor statusMonitor)
        {
            string localFolder = Melrovex.Common.Environment.GetFolderPath(Melrovex.Common.MelrovexFolder.ProgramData);
            return Instance(statusMonitor, localFolder);
        }

        /// <summary>
        /// Double-checked creation under classLock. The arguments shape construction only on the
        /// first call.
        /// </summary>
        public static UserDriver Instance(OperationStatusMonitor statusMonitor, string localPath)
        {
            if (mInstance == null)
                lock (classLock)
                {
                    if (mInstance == null)
                        mInstance = new UserDriver(statusMonitor, localPath);
                }
            else
            {
                //ONLY 1 processing client can be create passing new addres
                mInstance.mLocalPath = localPath;
                // On later calls the existing instance is pointed at the new monitor and path.
                // Handlers of the list, update, details, uninstall and CDM events are dropped, so
                // earlier clients stop receiving them. Handlers of the description and template
                // events are kept.
                mInstance.mOperationStatusMonitor = statusMonitor;
                mInstance.Updating = null;
                mInstance.Updated = null;
                mInstance.DetailsGetting = null;
                mInstance.DetailsGot = null;
                mInstance.Uninstalling = null;
                mInstance.Uninstalled = null;
                mInstance.Listing = null;
                mInstance.Listed = null;
                mInstance.CDMCreating = null;
                mInstance.CDMCreated = null;
            }
            return mInstance;
        }

        /// <summary>
        /// Only stores the path and monitor; workers are created on demand by the Start methods.
        /// </summary>
        private UserDriver(OperationStatusMonitor statusMonitor, string localPath)
        {
            mLocalPath = localPath;
            mOperationStatusMonitor = statusMonitor;
        }

        /// <summary>
        /// Runs a listing with an empty schema location.
        /// </summary>
        public void StartList(OperationDescription operation)
        {
            TORVATRA.Logger.TORVATRALog.Debug("User Driver StartList");
            StartList(operation, string.Empty);
        }

        public void StartList(OperationDescription operation, string locationOfIndexSchema)
        {
            CurrentOperation = operation;

            // Here the busy check runs outside thisLock and throws SourceDriverException, unlike
            // the other Start methods.
            if (mListWorker != null && mListWorker.IsBusy)
                throw new Exceptions.SourceDriverException("Worker is busy!");

            lock (thisLock)
            {
                mListWorker = new UserDriverListWorker(mLocalPath, locationOfIndexSchema);
                // A fresh worker is built on every call, so handlers never pile up on one worker
                // instance.
                mListWorker.RunWorkerCompleted += OnListWorkerRunWorkerCompleted;
                mListWorker.ProgressChanged += OnAnyWorkerProgressChanged;

                //generic operation event is in summary form for List
                var eventArgs = new OperationEventArgs();

                // When a handler sets Result to true, the method returns and the new worker stays
                // assigned without running.
                Listing?.Invoke(this, eventArgs);

                //false means no custom travelling was installed, true means custom drivertraveling successfull
                if (eventArgs != null && eventArgs.Result == true)
                    return;

                // The current mList, possibly null before any listing, is the worker argument.
                mListWorker.RunWorkerAsync(mList);
            }
        }

        /// <summary>
        /// elementList must not be null. elementsDependencyCheck is passed through unchecked, and
        /// the worker receives both lists packed in an object array.
        /// </summary>
        public void StartUninstall(OperationDescription operation, List<IModelFile> elementList, List<IModelFile> elementsDependencyCheck)
        {
            CurrentOperation = operation;

            if (elementList == null)
                throw new ArgumentNullException(nameof(elementList));

            lock (thisLock)
            {
                if (mUninstallWorker != null && mUninstallWorker.IsBusy)
                    throw new UserDriverException("Worker is busy!");

                mUninstallWorker = new UserDriverUninstallWorker(mLocalPath);
                mUninstallWorker.RunWorkerCompleted += OnUninstallRunWorkerCompleted;
                mUninstallWorker.ProgressChanged += OnAnyWorkerProgressChanged;
                
                //generic operation event is in summary form for Uninstall
                var eventArgs = new OperationEventArgs();
                // An exception from an Uninstalling handler is logged and swallowed. The finally
                // block still starts the worker whenever Result is false.
                try
                {
                    Uninstalling?.Invoke(this, eventArgs);
                }
                catch (Exception e)
                {
                    TORVATRA.Logger.TORVATRALog.Debug(e.ToString());
                }
                finally
                {
                    //false means no custom travelling was installed, true means custom drivertraveling successfull
                    if (eventArgs.Result == false)
                        mUninstallWorker.RunWorkerAsync(new object[] { elementList, elementsDependencyCheck });
                }
            }
        }

        /// <summary>
        /// A busy details worker makes this call return silently instead of throwing.
        /// </summary>
        public void StartGetDetails(OperationDescription operation, List<IElement> elementList)
        {
            CurrentOperation = operation;

            if (elementList == null)
                throw new ArgumentNullException(nameof(elementList));

            lock (thisLock)
            {
                if (mUpdateDetailsWorker != null && mUpdateDetailsWorker.IsBusy)
                    return;

                mUpdateDetailsWorker = new UserDriverUpdateDetailsWorker(mLocalPath);
                mUpdateDetailsWorker.RunWorkerCompleted += OnUpdateDetailsRunWorkerCompleted;
                mUpdateDetailsWorker.ProgressChanged += OnAnyWorkerProgressChanged;

                //generic operation event is in summary form for List
                var eventArgs = new OperationEventArgs();

                DetailsGetting?.Invoke(this, eventArgs);

                //false means no custom travelling was installed, true means custom drivertraveling successfull
                if (eventArgs.Result == true)
                    return;

                mUpdateDetailsWorker.RunWorkerAsync(elementList);
            }
        }

        /// <summary>
        /// elementList goes into the worker's constructor, while the worker argument is mList from
        /// the last listing.
        /// </summary>
        public void StartUpdate(OperationDescription operation, List<IModelFile> elementList)
        {
            CurrentOperation = operation;

            if (elementList == null)
                throw new ArgumentNullException(nameof(elementList));

            lock (thisLock)
            {
                if (mUpdateWorker != null && mUpdateWorker.IsBusy)
                    throw new UserDriverException("Worker is busy!");

                mUpdateWorker = new UserDriverUpdateWorker(mLocalPath, elementList);
                mUpdateWorker.RunWorkerCompleted += OnUpdateRunWorkerCompleted;
                mUpdateWorker.ProgressChanged += OnAnyWorkerProgressChanged;

                //generic operation event is in summary form for List
                var eventArgs = new OperationEventArgs();

                Updating?.Invoke(this, eventArgs);


                //false means no custom travelling was installed, true means custom drivertraveling successfull
                if (eventArgs.Result == true)
                    return;

                mUpdateWorker.RunWorkerAsync(mList);
            }
        }

        /// <summary>
        /// elementList is not null-checked here and goes straight to the worker.
        /// </summary>
        public void StartUpdateDescriptions(OperationDescription operation, List<IElement> elementList)
        {
            CurrentOperation = operation;

            lock (thisLock)
            {
                if (mUpdateDescriptionsWorker != null && mUpdateDescriptionsWorker.IsBusy)
                    throw new UserDriverException("Worker is busy!");

                mUpdateDescriptionsWorker = new UserDriverUpdateDescriptionsWorker(mLocalPath);
                mUpdateDescriptionsWorker.RunWorkerCompleted += OnUpdateDescriptionsRunWorkerCompleted;
                mUpdateDescriptionsWorker.ProgressChanged += OnAnyWorkerProgressChanged;

                //generic operation event is in summary form for List
                var eventArgs = new OperationEventArgs();

                UpdatingDescriptions?.Invoke(this, eventArgs);

                //false means no custom travelling was installed, true means custom drivertraveling successfull
                if (eventArgs.Result == true)
                    return;

                mUpdateDescriptionsWorker.RunWorkerAsync(elementList);
            }
        }

        /// <summary>
        /// A null or empty file name throws ArgumentNullException before the lock is taken.
        /// compatibleWithV32 is handed to the worker's constructor.
        /// </summary>
        public void StartCreateCDM(OperationDescription operation, List<IModelFile> elementList, string cdmFileName, bool compatibleWithV32)
        {
            CurrentOperation = operation;

            if (string.IsNullOrEmpty(cdmFileName))
                throw new ArgumentNullException(nameof(cdmFileName));

            lock (thisLock)
            {
                if (mCreateCDMWorker != null && mCreateCDMWorker.IsBusy)
                    throw new UserDriverException("Worker is busy!");

                mCreateCDMWorker = new UserDriverCreateCDMWorker(mLocalPath, cdmFileName, compatibleWithV32);
                mCreateCDMWorker.RunWorkerCompleted += OnCreateCDMRunWorkerCompleted;
                mCreateCDMWorker.ProgressChanged += OnAnyWorkerProgressChanged;

                //generic operation event is in summary form for List
                var eventArgs = new OperationEventArgs();

                CDMCreating?.Invoke(this, eventArgs);

                //false means no custom travelling was installed, true means custom drivertraveling successfull
                if (eventArgs.Result == true)
                    return;

                mCreateCDMWorker.RunWorkerAsync(elementList);
            }
        }

        public void StartCreateDMsTemplate(OperationDescription operation, List<IModelFile> elementList, TORVATRA.Driver.ServiceClasses.SourceData sourceData, string templatePhisicalName)
        {
            CurrentOperation = operation;

            lock (thisLock)
            {
                if (mCreateDMsTemplateWorker != null && mCreateDMsTemplateWorker.IsBusy)
                    throw new UserDriverException("Worker is busy!");

                mCreateDMsTemplateWorker = new UserDriverCreateDMsTemplateWorker(mLocalPath);
                mCreateDMsTemplateWorker.RunWorkerCompleted += OnCreateDMsTemplateWorkerCompleted;
                mCreateDMsTemplateWorker.ProgressChanged += OnAnyWorkerProgressChanged;

                var eventArgs = new OperationEventArgs();

                DMsTemplateCreating?.Invoke(this, eventArgs);

                //false means no custom travelling was installed, true means custom drivertraveling successfull
                if (eventArgs.Result == true)
                    return;

                // The worker receives the element list, source data and template name in this
                // order inside one object array.
                object[] args = new object[] { elementList, sourceData, templatePhisicalName };

                mCreateDMsTemplateWorker.RunWorkerAsync(args);
            }
        }

        /// <summary>
        /// Only the first busy worker found is cancelled, checked in the order list, uninstall,
        /// details, CDM, template; the update and description workers are not checked. A cancelled
        /// worker still ends through its completion handler, which reports the cancellation.
        /// </summary>
        public void Cancel()
        {
            if (mListWorker != null && mListWorker.IsBusy)
            {
                mListWorker.Cancel();
                return;
            }

            if (mUninstallWorker != null && mUninstallWorker.IsBusy)
            {
                mUninstallWorker.Cancel();
                return;
            }

            if (mUpdateDetailsWorker != null && mUpdateDetailsWorker.IsBusy)
            {
                mUpdateDetailsWorker.Cancel();
                return;
            }

            if (mCreateCDMWorker != null && mCreateCDMWorker.IsBusy)
            {
                mCreateCDMWorker.Cancel();
                return;
            }

            if (mCreateDMsTemplateWorker != null && mCreateDMsTemplateWorker.IsBusy)
            {
                mCreateDMsTemplateWorker.Cancel();
            }
        }

        /// <summary>
        /// Every completion handler follows the same order. Cancellation yields args with the
        /// cancelled flag, an error yields args with the exception, and a non-bool result is logged
        /// and reported as a failure. Only a bool result builds args holding the worker's data.
        /// </summary>
        private void OnUninstallRunWorkerCompleted(object sender, System.ComponentModel.RunWorkerCompletedEventArgs e)
        {
            OperationEventArgs returnArgs = null;
            try
            {
                if (e.Cancelled)
                {
                    returnArgs = new OperationEventArgs(null, false, true);
                    return;
                }

                if (e.Error != null)
                {
                    returnArgs = new OperationEventArgs(e.Error, false);
                    return;
                }

                bool workerReturnValue = false;

                try
                {
                    // Unboxing throws if the worker returned null or a non-bool value, and the
                    // catch turns that into a failed result.
                    workerReturnValue = (bool)e.Result;
                }
                catch (Exception ex)
                {
                    TORVATRA.Logger.TORVATRALog.Debug("Bool is expected as a result of worker");
                    TORVATRA.Logger.TORVATRALog.Debug(ex.ToString());

                    returnArgs = new OperationEventArgs(ex, false);
                    return;
                }

                returnArgs = new OperationEventArgs(mUninstallWorker.List, workerReturnValue);

                // e.Cancelled is false here, since that case returned above, so only
                // CancellationPending selects the first branch. That branch removes just the
                // selected elements matching EmptyEmelement. Otherwise every selected element is
                // removed from mList, whether the worker returned true or false.
                if (mList != null && mUninstallWorker != null)
                {
                    var tmp = mList.FindAll(TORVATRA.Driver.Common.Predicates.ElementIsSelected(true));

                    if (mUninstallWorker.CancellationPending || e.Cancelled)
                    {
                        var list = tmp.FindAll(Common.Predicates.EmptyEmelement());
                        foreach (var l in list)
                            mList.Remove(l);
                    }
                    else
                        mList.RemoveAll(Common.Predicates.ElementIsSelected(true));
                }
            }
            finally
            {
                // The finally block runs on every path, including the early returns. The event
                // always fires, the worker is disposed and cleared, and progress is forced to 100
                // when the operation's EndProgress is 100.
                Uninstalled?.Invoke(this, returnArgs);

                if (mUninstallWorker != null)
                {
                    mUninstallWorker.Dispose();
                    mUninstallWorker = null;
                }

                // Progress is forced to 100 only when EndProgress is exactly 100; any other value
                // leaves progress where the worker last reported it.
                if (CurrentOperation.EndProgress == 100)
                    mOperationStatusMonitor.SetProgress(CurrentOperation.OperationId, 100);
            }
        }

        /// <summary>
        /// Same pattern as the uninstall handler. It reports the details worker's List and leaves
        /// mList untouched.
        /// </summary>
        private void OnUpdateDetailsRunWorkerCompleted(object sender, System.ComponentModel.RunWorkerCompletedEventArgs e)
        {
            OperationEventArgs returnArgs = null;

            try
            {
                if (e.Cancelled)
                {
                    returnArgs = new OperationEventArgs(null, false, true);
                    return;
                }

                if (e.Error != null)
                {
                    returnArgs = new OperationEventArgs(e.Error, false);
                    return;
                }

                bool workerReturnValue = false;
                try
                {
                    workerReturnValue = (bool)e.Result;
                }
                catch (Exception ex)
                {
                    TORVATRA.Logger.TORVATRALog.Debug("Bool is expected as a result of worker");
                    TORVATRA.Logger.TORVATRALog.Debug(ex.ToString());

                    returnArgs = new OperationEventArgs(ex, false);
                    return;
                }

                returnArgs = new OperationEventArgs(mUpdateDetailsWorker.List, workerReturnValue);
            }
            finally
            {
                DetailsGot?.Invoke(this, returnArgs);

                if (mUpdateDetailsWorker != null)
                {
                    mUpdateDetailsWorker.Dispose();
                    mUpdateDetailsWorker = null;
                }

                if (CurrentOperation.EndProgress == 100)
                    mOperationStatusMonitor.SetProgress(CurrentOperation.OperationId, 100);
            }
        }

        /// <summary>
        /// Shared by every worker. It forwards the percentage and wraps UserState as an info
        /// message, both under CurrentOperation's id.
        /// </summary>
        private void OnAnyWorkerProgressChanged(object sender, System.ComponentModel.ProgressChangedEventArgs e)
        {
            mOperationStatusMonitor.SetProgress(CurrentOperation.OperationId, e.ProgressPercentage);
            var msg = new Melrovex.Common.ServiceMessage(e.UserState, Melrovex.Common.ServiceMessageImportance.Info);
            mOperationStatusMonitor.AddMessage(CurrentOperation.OperationId, msg);
        }

        /// <summary>
        /// Same pattern as the other handlers, plus state updates when the listing succeeds.
        /// </summary>
        private void OnListWorkerRunWorkerCompleted(object sender, System.ComponentModel.RunWorkerCompletedEventArgs e)
        {
            OperationEventArgs returnArgs = null;

            try
            {
                if (e.Cancelled)
                {
                    returnArgs = new OperationEventArgs(null, false, true);
                    return;
                }

                if (e.Error != null)
                {
                    returnArgs = new OperationEventArgs(e.Error, false);
                    return;
                }

                bool workerReturnValue = false;
                try
                {
                    workerReturnValue = (bool)e.Result;
                }
                catch (Exception ex)
                {
                    TORVATRA.Logger.TORVATRALog.Debug("Bool is expected as a result of worker");
                    TORVATRA.Logger.TORVATRALog.Debug(ex.ToString());

                    returnArgs = new OperationEventArgs(ex, false);
                    return;
                }

                returnArgs = new OperationEventArgs(mListWorker.List, workerReturnValue);

                // Only a true result replaces mList and mGroups and pushes the list, index version
                // and index id to the monitor. A false result still reports the worker's list in
                // the event but keeps the previous state.
                if (workerReturnValue)
                {
                    mList = mListWorker.List;
                    mGroups = mListWorker.Groups;
                    mOperationStatusMonitor.SetResultList(CurrentOperation.OperationId, mListWorker.List);

                    mOperationStatusMonitor.SetIndexVersion(CurrentOperation.OperationId, mListWorker.IndexVersion);
                    mOperationStatusMonitor.SetIndexId(CurrentOperation.OperationId, mListWorker.IndexId);
                }
            }
            finally
            {
                Listed?.Invoke(this, returnArgs);

                if (mListWorker != null)
                {
                    mListWorker.Dispose();
                    mListWorker = null;
                }
                if (CurrentOperation.EndProgress == 100)
                    mOperationStatusMonitor.SetProgress(CurrentOperation.OperationId, 100);
            }
        }

        /// <summary>
        /// Reports the update worker's List and leaves mList as it is.
        /// </summary>
        private void OnUpdateRunWorkerCompleted(object sender, System.ComponentModel.RunWorkerCompletedEventArgs e)
        {
            OperationEventArgs returnArgs = null;

            try
            {
                if (e.Cancelled)
                {
                    returnArgs = new OperationEventArgs(null, false, true);
                    return;
                }

                if (e.Error != null)
                {
                    returnArgs = new OperationEventArgs(e.Error, false);
                    return;
                }

                bool workerReturnValue = false;
                try
                {
                    workerReturnValue = (bool)e.Result;
                }
                catch (Exception ex)
                {
                    TORVATRA.Logger.TORVATRALog.Debug("Bool is expected as a result of worker");
                    TORVATRA.Logger.TORVATRALog.Debug(ex.ToString());

                    returnArgs = new OperationEventArgs(ex, false);
                    return;
                }

                returnArgs = new OperationEventArgs(mUpdateWorker.List, workerReturnValue);
            }
            finally
            {
                Updated?.Invoke(this, returnArgs);

                if (mUpdateWorker != null)
                {
                    mUpdateWorker.Dispose();
                    mUpdateWorker = null;
                }

                if (CurrentOperation.EndProgress == 100)
                    mOperationStatusMonitor.SetProgress(CurrentOperation.OperationId, 100);
            }

        }

        /// <summary>
        /// Same pattern, reporting the description worker's List.
        /// </summary>
        private void OnUpdateDescriptionsRunWorkerCompleted(object sender, System.ComponentModel.RunWorkerCompletedEventArgs e)
        {
            OperationEventArgs returnArgs = null;
            
            try
            {

                if (e.Cancelled)
                {
                    returnArgs = new OperationEventArgs(null, false, true);
                    return;
                }

                if (e.Error != null)
                {
                    returnArgs = new OperationEventArgs(e.Error, false);
                    return;
                }

                bool workerReturnValue = false;

                try
                {
                    workerReturnValue = (bool)e.Result;
                }
                catch (Exception ex)
                {
                    TORVATRA.Logger.TORVATRALog.Debug("Bool is expected as a result of worker");
                    TORVATRA.Logger.TORVATRALog.Debug(ex.ToString());

                    returnArgs = new OperationEventArgs(ex, false);
                    return;
                }

                returnArgs = new OperationEventArgs(mUpdateDescriptionsWorker.List, workerReturnValue);
            }
            finally
            {
                UpdatedDescriptions?.Invoke(this, returnArgs);

                if (mUpdateDescriptionsWorker != null)
                {
                    mUpdateDescriptionsWorker.Dispose();
                    mUpdateDescriptionsWorker = null;
                }

                if (CurrentOperation.EndProgress == 100)
                    mOperationStatusMonitor.SetProgress(CurrentOperation.OperationId, 100);
            }
        }

        /// <summary>
        /// Same pattern, reporting the CDM worker's List.
        /// </summary>
        private void OnCreateCDMRunWorkerCompleted(object sender, System.ComponentModel.RunWorkerCompletedEventArgs e)
        {
            OperationEventArgs returnArgs = null;
            
            try
            {
                if (e.Cancelled)
                {
                    returnArgs = new OperationEventArgs(null, false, true);
                    return;
                }

                if (e.Error != null)
                {
                    returnArgs = new OperationEventArgs(e.Error, false);
                    return;
                }

                bool workerReturnValue = false;

                try
                {
                    workerReturnValue = (bool)e.Result;
                }
                catch (Exception ex)
                {
                    TORVATRA.Logger.TORVATRALog.Debug("Bool is expected as a result of worker");
                    TORVATRA.Logger.TORVATRALog.Debug(ex.ToString());

                    returnArgs = new OperationEventArgs(ex, false);
                    return;
                }

                returnArgs = new OperationEventArgs(mCreateCDMWorker.List, workerReturnValue);
            }
            finally
            {
                CDMCreated?.Invoke(this, returnArgs);

                if (mCreateCDMWorker != null)
                {
                    mCreateCDMWorker.Dispose();
                    mCreateCDMWorker = null;
                }

                if (CurrentOperation.EndProgress == 100)
                    mOperationStatusMonitor.SetProgress(CurrentOperation.OperationId, 100);
            }
        }

        /// <summary>
        /// On success the args carry the worker's TemplatePhysicalName instead of a list.
        /// </summary>
        private void OnCreateDMsTemplateWorkerCompleted(object sender, System.ComponentModel.RunWorkerCompletedEventArgs e)
        {
            OperationEventArgs returnArgs = null;

            try
            {

                if (e.Cancelled)
                {
                    returnArgs = new OperationEventArgs(null, false, true);
                    return;
                }

                if (e.Error != null)
                {
                    returnArgs = new OperationEventArgs(e.Error, false);
                    return;
                }

                bool workerReturnValue = false;

                try
                {
                    workerReturnValue = (bool)e.Result;
                }
                catch (Exception ex)
                {
                    TORVATRA.Logger.TORVATRALog.Debug("Bool is expected as a result of worker");
                    TORVATRA.Logger.TORVATRALog.Debug(ex.ToString());

                    returnArgs = new OperationEventArgs(ex, false);
                    return;
                }

                returnArgs = new OperationEventArgs(mCreateDMsTemplateWorker.TemplatePhysicalName, workerReturnValue);
            }
            finally
            {
                DMsTemplateCreated?.Invoke(this, returnArgs);

                if (mCreateDMsTemplateWorker != null)
                {
                    mCreateDMsTemplateWorker.Dispose();
                    mCreateDMsTemplateWorker = null;
                }

                if (CurrentOperation.EndProgress == 100)
                    mOperationStatusMonitor.SetProgress(CurrentOperation.OperationId, 100);
            }
        }

        /// <summary>
        /// Disposes the held workers and suppresses finalization.
        /// </summary>
        public void Dispose()
        {
            Dispose(true);
            GC.SuppressFinalize(this);
        }

        /// <summary>
        /// Disposes any worker still held but leaves the fields set, so the status properties keep
        /// reading those objects.
        /// </summary>
        protected virtual void Dispose(bool disposing)
        {
            if (disposing)
            {
                if (mCreateCDMWorker != null)
                    mCreateCDMWorker.Dispose();
                if (mUpdateWorker != null)
                    mUpdateWorker.Dispose();
                if (mListWorker != null)
                    mListWorker.Dispose();
                if (mUninstallWorker != null)
                    mUninstallWorker.Dispose();
                if (mUpdateDetailsWorker != null)
                    mUpdateDetailsWorker.Dispose();
                if (mCreateDMsTemplateWorker != null)
                    mCreateDMsTemplateWorker.Dispose();
            }
        }
    }
}
