/*
 * Runs long operations on the TORVATRA service through one shared instance. Each Start method
 * replaces the error list, asks the service proxy to begin an operation and keeps the returned id,
 * then attaches a background monitor worker. That worker's progress and completion are passed on
 * as ProgressChanged and OperationEnded. When the service is not running, a Start method wraps a
 * call to itself in a delegate, runs a worker that starts the service, and invokes the delegate
 * once that worker ends without an Error result. Queries such as the models list, index version or
 * template name read by the stored id, so they answer for the operation most recently started or
 * attached to.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Diagnostics;
using System.Reflection;
using TORVATRA.Driver.Common;
using TORVATRA.Driver.Interface;
using TORVATRA.Logger;
using TORVATRA.Workers;
using Melrovex.Globalization;
using Melrovex.Common;
using System.Windows.Forms;
using TORVATRA.Driver.ServiceSharedClasses;
using TORVATRA.Driver.ServiceClasses;

namespace TORVATRA.MVP
{
    class TORVATRAOperations
    {
        /// <summary>
        /// Passes on each progress report from the current monitor or model list worker unchanged,
        /// with the worker as sender.
        /// </summary>
        public event EventHandler<ProgressChangedEventArgs> ProgressChanged;
        /// <summary>
        /// Raised at the end of a monitored operation. It carries the first collected error type, a
        /// success flag that is false whenever any error was collected, and the worker's cancelled
        /// flag.
        /// </summary>
        public event EventHandler<OperationCompletedEventArgs> OperationEnded;

        /// <summary>
        /// Obtained once in the constructor; every service call in this class goes through it.
        /// </summary>
        private TORVATRAServiceProxy proxy;
        /// <summary>
        /// Only one monitor worker is held. Each attach or service start replaces it, and the
        /// completion handlers unsubscribe through this field rather than through the sender.
        /// </summary>
        private BackgroundWorker worker;
        /// <summary>
        /// Kept apart from the monitor worker so Cancel can stop a pending GetLocalModelList as
        /// well.
        /// </summary>
        private ModelListWorker modelListWorker;

        /// <summary>
        /// Id of the last operation started or attached to. Cancel, IsOperationRunning and the
        /// result queries such as GetModelsList, GetIndexVersion and GetAccessResultByOperationId
        /// all use it.
        /// </summary>
        private string operationId;
        /// <summary>
        /// Lock object guarding creation of the single instance in Instance().
        /// </summary>
        private static object mLockIsntance = new object();
        /// <summary>
        /// Error-level ServiceMessages gathered from progress reports and final results. Each Start
        /// method replaces it with an empty list, and OperationEnded reports only the ErrorType of
        /// its first entry.
        /// </summary>
        private List<ServiceMessage> errors;
        public delegate void MethodDelegate();
        private static TORVATRAOperations mInstance;
        /// <summary>
        /// Start call to repeat after the service has started or a busy operation has finished; it
        /// is set to null just before it is invoked.
        /// </summary>
        private Delegate storedMethodDelegate;

        private TORVATRAOperations()
        {
            proxy = TORVATRAServiceProxy.Instance;
        }

        /// <summary>
        /// Double-checked locking: the outer null test skips the lock once the instance exists. The
        /// inner test stops two threads that both passed the outer one from each creating an
        /// instance.
        /// </summary>
        public static TORVATRAOperations Instance()
        {
            if (mInstance == null)
            {
                lock (mLockIsntance)
                {
                    if (mInstance == null)
                    {
                        mInstance = new TORVATRAOperations();
                    }
                }
            }

            return mInstance;
        }

        /// <summary>
        /// Stores the retry delegate and starts a worker that brings the service up. Completion
        /// goes to MonitorWorker_RunningOperationWorkerCompleted, which invokes the delegate only
        /// when the worker returns no Error message.
        /// </summary>
        private void StartServiceAndExecuteOperation(Delegate operation)
        {
            storedMethodDelegate = operation;

            worker = new MonitorServiceStartWorker(proxy);
            worker.ProgressChanged += new ProgressChangedEventHandler(MonitorWorker_ProgressChanged);
            worker.RunWorkerCompleted += new RunWorkerCompletedEventHandler(MonitorWorker_RunningOperationWorkerCompleted);
            worker.RunWorkerAsync();
        }

        private void AttachToRunningOperationAndExecuteOperation(Delegate operation)
        {
            // Frame 0 is the current method, so the trace names
            // AttachToRunningOperationAndExecuteOperation itself.
            MethodBase method = new StackTrace().GetFrame(0).GetMethod();

            Trace.WriteLine(string.Format("Service run method {0}", method));
            // Written before operationId is replaced below, so it shows the id held before
            // attaching, or "empty".
            Trace.WriteLine(string.Format("Operation id {0}", string.IsNullOrEmpty(operationId) ? "empty" : operationId));

            // The busy operation's id replaces the stored one, so the monitor worker and later
            // queries follow that operation.
            operationId = GetRunningOperationId();

            // Logs the localized busy text with a description of the running operation. For
            // example, when an ImportDataModels operation holds the service, the
            // ImportingDataModels text is appended.
            TORVATRALog.Info(string.Format("{0}: {1}", LanguageResources.GetString("ServiceIsBusy"), GetOperationTypeMessage(operationId)));
            Trace.WriteLine("Service is busy.");

            storedMethodDelegate = operation;

            //Attach to running operation
            worker = new MonitorWorker(proxy, operationId);
            worker.ProgressChanged += new ProgressChangedEventHandler(MonitorWorker_ProgressChanged);
            // Uses the retry handler, so when the busy operation ends without an Error result the
            // stored Start call runs again.
            worker.RunWorkerCompleted += new RunWorkerCompletedEventHandler(MonitorWorker_RunningOperationWorkerCompleted);
            worker.RunWorkerAsync();
        }


        /// <summary>
        /// Monitors an operation started by this class. Its completion goes to
        /// MonitorWorker_RunWorkerCompleted, which raises OperationEnded and does not retry.
        /// </summary>
        private void AttachOperationToProgressWorker(string operationId)
        {
            worker = new MonitorWorker(proxy, operationId);
            worker.ProgressChanged += new ProgressChangedEventHandler(MonitorWorker_ProgressChanged);
            worker.RunWorkerCompleted += new RunWorkerCompletedEventHandler(MonitorWorker_RunWorkerCompleted);
            worker.RunWorkerAsync();
        }

        public bool IsTorvatraServiceRunning()
        {
            return proxy.IsTorvatraServiceRunning();
        }

        /// <summary>
        /// Of the Start methods, only this one treats an empty id as a busy service and waits for
        /// the running operation before retrying. The others attach to whatever id the proxy
        /// returns.
        /// </summary>
        public void StartListUserDriver()
        {
            errors = new List<ServiceMessage>();
            if (IsTorvatraServiceRunning())
            {
                operationId = proxy.GetLocalIndex(LanguageResources.Language);

                // A null or empty id is taken as another operation holding the service, so this
                // method queues itself behind that operation.
                if (string.IsNullOrEmpty(operationId))
                {
                    AttachToRunningOperationAndExecuteOperation(new MethodDelegate(StartListUserDriver));
                    return;
                }

                AttachOperationToProgressWorker(operationId);
            }
            else
            {
                // If the service still reports not running when the delegate is invoked, the call
                // takes this start path again.
                StartServiceAndExecuteOperation(new MethodDelegate(StartListUserDriver));
            }
        }

        public void StartListFolderDriver(string path)
        {
            errors = new List<ServiceMessage>();
            if (IsTorvatraServiceRunning())
            {
                // The authentication object, temp download path, try count and version check
                // option are read from shared settings at call time, including on a retry.
                operationId = proxy.GetRemoteIndex(
                    LanguageResources.Language,
                    path, 
                    TORVATRAAuth.AuthObject, 
                    DriverSettings.DownloadTempPath,
                    DriverSettings.TryNumber,
                    DriverSettings.CheckIndexVersion);

                AttachOperationToProgressWorker(operationId);
            }
            else
            {
                // The anonymous method captures path, so the call that runs after the service
                // starts uses the same argument.
                StartServiceAndExecuteOperation(new MethodDelegate(delegate()
                    {
                        StartListFolderDriver(path);
                    }));
            }
        }

        public void StartIndexRemoteDataModels(string path)
        {
            errors = new List<ServiceMessage>();
            if (IsTorvatraServiceRunning())
            {
                operationId = proxy.IndexRemoteDataModels(LanguageResources.Language, path);

                AttachOperationToProgressWorker(operationId);
            }
            else
            {
                StartServiceAndExecuteOperation(new MethodDelegate(delegate()
                    {
                        StartIndexRemoteDataModels(path);
                    }));
            }
        }

        public void StartIndexLocalDataModels()
        {
            errors = new List<ServiceMessage>();
            if (IsTorvatraServiceRunning())
            {
                operationId = proxy.IndexDataModels(LanguageResources.Language);

                AttachOperationToProgressWorker(operationId);
            }
            else
            {
                StartServiceAndExecuteOperation(new MethodDelegate(delegate()
                    {
                        StartIndexLocalDataModels();
                    }));
            }
        }

        public void StartUninstallUserDriver(List<IModelFile> elementsToUninstall, List<IModelFile> elementsToDependencyCheck)
        {
            errors = new List<ServiceMessage>();
            if (IsTorvatraServiceRunning())
            {
                operationId = proxy.RemoveDataModels(LanguageResources.Language, elementsToUninstall, elementsToDependencyCheck);

                AttachOperationToProgressWorker(operationId);
            }
            else
            {
                StartServiceAndExecuteOperation(new MethodDelegate(delegate()
                    {
                        StartUninstallUserDriver(elementsToUninstall, elementsToDependencyCheck);
                    }));
            }
        }

        public void StartInstallFolderDriver(List<IModelFile> elementsToInstall, string mcdFileName)
        {
            errors = new List<ServiceMessage>();
            if (IsTorvatraServiceRunning())
            {
                // The selected languages and the parallel download limit are also read when the
                // call runs, not when it was first requested.
                operationId = proxy.InstallDataModels(
                    LanguageResources.Language,
                    elementsToInstall,
                    mcdFileName,
                    SelectLanguages.Languages, 
                    DriverSettings.DownloadTempPath,
                    DriverSettings.TryNumber, 
                    DriverSettings.MaxParallelDownloadConnections);

                AttachOperationToProgressWorker(operationId);
            }
            else
            {
                StartServiceAndExecuteOperation(new MethodDelegate(delegate()
                    {
                        StartInstallFolderDriver(elementsToInstall, mcdFileName);
                    }));
            }
        }

        public void StartInstallDataModelsFromTemplate(string templateName)
        {
            errors = new List<ServiceMessage>();
            if (IsTorvatraServiceRunning())
            {
                operationId = proxy.InstallDataModelsFromTemplate(
                    LanguageResources.Language,
                    templateName,
                    DriverSettings.DownloadTempPath,
                    DriverSettings.TryNumber,
                    DriverSettings.MaxParallelDownloadConnections);

                AttachOperationToProgressWorker(operationId);
            }
            else
            {
                StartServiceAndExecuteOperation(new MethodDelegate(delegate()
                    {
                        StartInstallDataModelsFromTemplate(templateName);
                    }));
            }
        }

        public void StartCreateCDMUserDriver(List<IModelFile> elements, string CDMFilePath, bool compatibleWithV32)
        {
            errors = new List<ServiceMessage>();
            if (IsTorvatraServiceRunning())
            {
                operationId = proxy.ExportDataModels(LanguageResources.Language, elements, CDMFilePath, compatibleWithV32);

                AttachOperationToProgressWorker(operationId);
            }
            else
            {
                StartServiceAndExecuteOperation(new MethodDelegate(delegate()
                    {
                        StartCreateCDMUserDriver(elements, CDMFilePath, compatibleWithV32);
                    }));
            }
        }

        public void StartReadCDMFolderDriver(string CDMFilePath)
        {
            errors = new List<ServiceMessage>();
            if (IsTorvatraServiceRunning())
            {
                operationId = proxy.ImportDataModelsList(LanguageResources.Language, CDMFilePath, DriverSettings.DownloadTempPath);

                AttachOperationToProgressWorker(operationId);
            }
            else
            {
                StartServiceAndExecuteOperation(new MethodDelegate(delegate()
                    {
                        StartReadCDMFolderDriver(CDMFilePath);
                    }));
            }
        }

        /// <summary>
        /// Returns an empty string without starting the service when it is not running; the next
        /// getter behaves the same way.
        /// </summary>
        public string GetCurrentFolderDriverUserComment()
        {
            if (!IsTorvatraServiceRunning())
            {
                return string.Empty;
            }

            return proxy.GetCurrentFolderDriverUserComment();
        }

        public string GetCurrentFolderDriverDescriptionVersion()
        {
            if (!IsTorvatraServiceRunning())
            {
                return string.Empty;
            }

            return proxy.GetCurrentFolderDriverDescriptionVersion();
        }

        /// <summary>
        /// This overload passes only the path; the overload below also passes explicit
        /// authentication data. GetAccessResultByOperationId reads the outcome afterwards.
        /// </summary>
        public void CheckAccessToRemotePath(string rootPath)
        {
            errors = new List<ServiceMessage>();
            if (IsTorvatraServiceRunning())
            {
                operationId = proxy.CheckAccessToRemotePath(LanguageResources.Language, rootPath);
                AttachOperationToProgressWorker(operationId);
            }
            else
            {
                StartServiceAndExecuteOperation(new MethodDelegate(delegate()
                    {
                        CheckAccessToRemotePath(rootPath);
                    }));
            }
        }

        public void CheckAccessToRemotePath(string path, AuthData authData)
        {
            errors = new List<ServiceMessage>();
            if (IsTorvatraServiceRunning())
            {
                operationId = proxy.CheckAccessToRemotePath(LanguageResources.Language, path, authData);
                AttachOperationToProgressWorker(operationId);
            }
            else
            {
                StartServiceAndExecuteOperation(new MethodDelegate(delegate()
                    {
                        CheckAccessToRemotePath(path, authData);
                    }));
            }
        }

        /// <summary>
        /// Returns null when the service is not running.
        /// </summary>
        public RemoteCredential GetRemoteCredentialsForTemplate(string templateName)
        {
            if (IsTorvatraServiceRunning())
            {
                return proxy.GetRemoteCredentialsForTemplate(templateName);
            }

            return null;
        }

        /// <summary>
        /// Short-circuits to false when the service is not running. Otherwise it asks about the
        /// stored operation id, so it reports on whichever operation was set last.
        /// </summary>
        public bool GetAccessResultByOperationId()
        {
            return IsTorvatraServiceRunning() && proxy.GetAccessResultByOperationId(operationId);
        }

        public void StartSetServiceCredentials(RemoteCredential credential, string path)
        {
            errors = new List<ServiceMessage>();
            if (IsTorvatraServiceRunning())
            {
                operationId = proxy.SetServiceCredentials(LanguageResources.Language, credential, path);
                AttachOperationToProgressWorker(operationId);
            }
            else
            {
                StartServiceAndExecuteOperation(new MethodDelegate(delegate()
                    {
                        StartSetServiceCredentials(credential, path);
                    }));
            }
        }

        public void StartCreateDMsTemplateUserDriver(List<IModelFile> elementsToSaveAsTemplate, SourceData sourceData)
        {
            errors = new List<ServiceMessage>();
            if (IsTorvatraServiceRunning())
            {
                operationId = proxy.CreateDMsTemplate(LanguageResources.Language, elementsToSaveAsTemplate, sourceData);

                AttachOperationToProgressWorker(operationId);
            }
            else
            {
                StartServiceAndExecuteOperation(new MethodDelegate(delegate()
                    {
                        StartCreateDMsTemplateUserDriver(elementsToSaveAsTemplate, sourceData);
                    }));
            }
        }

        /// <summary>
        /// Reads by the stored id, which is the template operation only if
        /// StartCreateDMsTemplateUserDriver was the last Start call.
        /// </summary>
        public string GetDMsTemplatePhisicalName()
        {
            return IsTorvatraServiceRunning() ? proxy.GetDMsTemplatePhisicalNameByOperationId(operationId) : null;
        }

        /// <summary>
        /// The monitor worker is cancelled only when an operation id is set, while the model list
        /// worker is cancelled whenever it exists. CancelAsync only requests cancellation; the
        /// completion handlers see the outcome through e.Cancelled.
        /// </summary>
        public void Cancel()
        {
            if (operationId != null && worker != null)
            {
                worker.CancelAsync();
            }

            if (modelListWorker != null)
            {
                modelListWorker.CancelAsync();
            }
        }

        /// <summary>
        /// Returns true when the service is not running; otherwise it asks the service about the
        /// stored operation id.
        /// </summary>
        public bool IsOperationRunning()
        {
            return !IsTorvatraServiceRunning() || proxy.IsOperationRunning(operationId);
        }

        /// <summary>
        /// Null when the service is not running, which keeps it distinct from any real state.
        /// </summary>
        public OperationState? GetOperationState()
        {
            return IsTorvatraServiceRunning() ? proxy.GetOperationState(operationId) : (OperationState?)null;
        }

        public List<IElement> GetModelsList()
        {
            return IsTorvatraServiceRunning() ? proxy.GetModelsList(operationId) : new List<IElement>();
        }

        /// <summary>
        /// Returns to the caller only after the worker has finished, unlike the Start methods,
        /// which return at once and report through events.
        /// </summary>
        public List<IElement> GetLocalModelList()
        {
            if (IsTorvatraServiceRunning())
            {
                modelListWorker = new ModelListWorker(proxy);
                modelListWorker.ProgressChanged += new ProgressChangedEventHandler(ModelListWorker_ProgressChanged);
                modelListWorker.RunWorkerCompleted += new RunWorkerCompletedEventHandler(ModelListWorker_RunningOperationWorkerCompleted);
                modelListWorker.RunWorkerAsync();
                // Pumps the Windows message queue on each pass with Application.DoEvents, so the
                // UI keeps handling events while this call waits for the worker to leave the busy
                // state.
                while (modelListWorker.IsBusy)
                    Application.DoEvents();
                return modelListWorker.ResultList;
            }
            else
                return new List<IElement>();
        }

        /// <summary>
        /// Direct proxy call with no worker and no message pumping, unlike GetLocalModelList above.
        /// </summary>
        public List<IElement> GetLocalModelsList()
        {
            return IsTorvatraServiceRunning() ? proxy.GetLocalModelsList() : new List<IElement>();
        }

        public string GetIndexVersion()
        {
            return IsTorvatraServiceRunning() ? proxy.GetIndexVersion(operationId) : null;
        }

        /// <summary>
        /// Null when the service is not running; otherwise it returns the id of whatever operation
        /// the service is currently executing.
        /// </summary>
        public string GetRunningOperationId()
        {
            return IsTorvatraServiceRunning() ? proxy.GetIdOfRunningOperation() : null;
        }

        public OperationType? GetOperationType(string opId)
        {
            return IsTorvatraServiceRunning() ? proxy.GetOperationType(opId) : (OperationType?)null;
        }

        /// <summary>
        /// Maps an operation's type to a localized text. The Unknown text is kept when the service
        /// is not running, the type is null, or the type has no case below. For example, an id
        /// whose type is RemoteIndex gives the IndexingRemoteDataModels text.
        /// </summary>
        public string GetOperationTypeMessage(string operationId)
        {
            var opType = GetOperationType(operationId);
            var result = LanguageResources.GetString("Unknown");

            if (!opType.HasValue)
            {
                return result;
            }

            switch (opType.Value)
            {
                case OperationType.CheckServerIndex:
                    result = LanguageResources.GetString("CheckingServerIndex");
                    break;
                case OperationType.CreateDMsTemplate:
                    result = LanguageResources.GetString("CreatingDataModelsTemplate");
                    break;
                case OperationType.ExportDataModels:
                    result = LanguageResources.GetString("ExportingDataModels");
                    break;
                case OperationType.ExportStudioDataModels:
                    result = LanguageResources.GetString("ExportingStudioDataModels");
                    break;
                case OperationType.ReadRemoteData:
                    result = LanguageResources.GetString("ReadingRemoteIndex");
                    break;
                case OperationType.ReadLocalData:
                    result = LanguageResources.GetString("ReadingLocalIndex");
                    break;
                case OperationType.ImportDataModels:
                    result = LanguageResources.GetString("ImportingDataModels");
                    break;
                case OperationType.ImportStudioDataModels:
                    result = LanguageResources.GetString("ImportingStudioDataModels");
                    break;
                case OperationType.LocalIndex:
                    result = LanguageResources.GetString("IndexingDataModels");
                    break;
                case OperationType.RemoteIndex:
                    result = LanguageResources.GetString("IndexingRemoteDataModels");
                    break;
                case OperationType.InstallDataModels:
                    result = LanguageResources.GetString("InstalingDataModels");
                    break;
                case OperationType.UninstallDataModels:
                    result = LanguageResources.GetString("RemovingDataModels");
                    break;
                case OperationType.UpdateStudioDataModels:
                    result = LanguageResources.GetString("UpdatingStudioDataModels");
                    break;
                case OperationType.ValidateServer:
                    result = LanguageResources.GetString("ValidatingServer");
                    break;
            }

            return result;
        }

        /// <summary>
        /// Gives 0 when the service is not running, the same value as a progress that has not
        /// begun.
        /// </summary>
        public int GetRunningOperationProgress(string opId)
        {
            return IsTorvatraServiceRunning() ? proxy.GetOperationProgress(opId) : 0;
        }

        public SourceData GetRemoteServer()
        {
            return IsTorvatraServiceRunning() ? proxy.GetRemoteServer(LanguageResources.Language) : null;
        }

        /// <summary>
        /// This setter and the two below do nothing when the service is not running, so the value
        /// is not kept anywhere on the client.
        /// </summary>
        public void SetRemoteServer(SourceData serverDataToSet)
        {
            if (IsTorvatraServiceRunning())
            {
                proxy.SetRemoteServer(LanguageResources.Language, serverDataToSet);
            }
        }

        /// <summary>
        /// The flag, login and password are sent together with the current UI language.
        /// </summary>
        public void SetProxyAuthenticationSettings(bool useProxyAuthentication, string login, string password)
        {
            if (IsTorvatraServiceRunning())
            {
                proxy.SetProxyAuthenticationSettings(LanguageResources.Language, useProxyAuthentication, login, password);
            }
        }

        /// <summary>
        /// Returns the configured cache path, while GetDefaultRemoteIndexCachePath below returns
        /// the default one. Both give an empty string when the service is not running.
        /// </summary>
        public string GetRemoteIndexCachePath()
        {
            return IsTorvatraServiceRunning() ? proxy.GetRemoteIndexCachePath(LanguageResources.Language) : string.Empty;
        }

        public void SetRemoteIndexCachePath(string tempDownloadPath)
        {
            if (IsTorvatraServiceRunning())
            {
                proxy.SetRemoteIndexCachePath(LanguageResources.Language, tempDownloadPath);
            }
        }

        public string GetDefaultRemoteIndexCachePath()
        {
            return IsTorvatraServiceRunning() ? proxy.GetDefaultRemoteIndexCachePath(LanguageResources.Language) : string.Empty;
        }

        #region BackgroundWorker

        /// <summary>
        /// Completion of an operation this class started. It unsubscribes both handlers, adds a
        /// final Error result unless cancelled, and raises OperationEnded even after cancellation.
        /// For example, two Error messages during progress give OperationEnded with the first one's
        /// ErrorType and success false.
        /// </summary>
        private void MonitorWorker_RunWorkerCompleted(object sender, RunWorkerCompletedEventArgs e)
        {
            worker.ProgressChanged -= MonitorWorker_ProgressChanged;
            worker.RunWorkerCompleted -= MonitorWorker_RunWorkerCompleted;

            if (!e.Cancelled)
            {
                ServiceMessage workerResult = e.Result as ServiceMessage;
                if (workerResult != null && workerResult.MessageType == ServiceMessageImportance.Error)
                {
                    errors.Add(workerResult);
                }
            }

            if (OperationEnded != null)
            {
                OperationCompletedEventArgs operationEndedEventArgs;
                // Without errors the event carries no error type and success true; the cancelled
                // flag is passed through either way.
                if (errors != null && errors.Count > 0)
                {
                    operationEndedEventArgs = new OperationCompletedEventArgs(errors[0].ErrorType, false, e.Cancelled);
                }
                else
                {
                    operationEndedEventArgs = new OperationCompletedEventArgs(null, true, e.Cancelled);
                }

                OperationEnded(sender, operationEndedEventArgs);
            }
        }

        /// <summary>
        /// The event is copied to a local before the null check, so a handler removed between the
        /// check and the call cannot make the call fail. Error messages are recorded for
        /// OperationEnded, and every report, error or not, is passed on.
        /// </summary>
        private void MonitorWorker_ProgressChanged(object sender, ProgressChangedEventArgs e)
        {
            var newEvent = ProgressChanged;
            var result = e.UserState as ServiceMessage;

            if (result != null && result.MessageType == ServiceMessageImportance.Error)
            {
                // Relies on a Start method having created errors beforehand.
                errors.Add(result);
            }

            if (newEvent != null)
            {
                newEvent(sender, e);
            }
        }

        /// <summary>
        /// Completion of a service start or of a wait on a busy operation. An Error result raises
        /// OperationEnded, and the stored delegate is not run. Otherwise the stored Start call
        /// runs; after a cancellation nothing is raised and the delegate stays set.
        /// </summary>
        private void MonitorWorker_RunningOperationWorkerCompleted(object sender, RunWorkerCompletedEventArgs e)
        {
            worker.ProgressChanged -= MonitorWorker_ProgressChanged;
            worker.RunWorkerCompleted -= MonitorWorker_RunningOperationWorkerCompleted;

            if (e.Cancelled == false)
            {
                ServiceMessage workerResult = e.Result as ServiceMessage;
                if (workerResult != null && workerResult.MessageType == ServiceMessageImportance.Error)
                {
                    errors.Add(workerResult);
                    if (OperationEnded != null)
                    {
                        OperationEnded(sender, new OperationCompletedEventArgs(errors[0].ErrorType, false, e.Cancelled));
                    }
                }
                else if (storedMethodDelegate != null)
                {
                    // Runs the Start method that queued this wait. It now finds the service
                    // running or free, so it starts its own operation. Clearing comes before the
                    // call, so a delegate stored during that call is kept.
                    Delegate method = storedMethodDelegate;
                    storedMethodDelegate = null;
                    method.DynamicInvoke();
                }
            }
        }

        /// <summary>
        /// Completion of the GetLocalModelList worker. OperationEnded is raised only for an Error
        /// result; a normal or cancelled finish raises nothing, since the caller reads ResultList
        /// itself.
        /// </summary>
        private void ModelListWorker_RunningOperationWorkerCompleted(object sender, RunWorkerCompletedEventArgs e)
        {
            modelListWorker.ProgressChanged -= ModelListWorker_ProgressChanged;
            modelListWorker.RunWorkerCompleted -= ModelListWorker_RunningOperationWorkerCompleted;

            if (!e.Cancelled)
            {
                ServiceMessage workerResult = e.Result as ServiceMessage;
                if (workerResult != null && workerResult.MessageType == ServiceMessageImportance.Error)
                {
                    // errors is normally created by the Start methods. If none ran before this
                    // call, the list is created here.
                    if (errors == null)
                    {
                        errors = new List<ServiceMessage>();
                    }
                    errors.Add(workerResult);
                    if (OperationEnded != null)
                    {
                        OperationEnded(sender, new OperationCompletedEventArgs(errors[0].ErrorType, false, e.Cancelled));
                    }
                }
            }
        }

        /// <summary>
        /// Same passing on as MonitorWorker_ProgressChanged, but for the model list worker; an
        /// Error report relies on errors already existing.
        /// </summary>
        private void ModelListWorker_ProgressChanged(object sender, ProgressChangedEventArgs e)
        {
            var newEvent = ProgressChanged;
            var result = e.UserState as ServiceMessage;

            if (result != null && result.MessageType == ServiceMessageImportance.Error)
            {
                errors.Add(result);
            }

            if (newEvent != null)
            {
                newEvent(sender, e);
            }
        }

        #endregion
    }
}
