/*
 * Starts and finishes two kinds of background jobs for a remote path: checking access, and setting
 * credentials for it. Each Start method takes the lock, rejects the call while its own worker is
 * busy, records the operation and builds a new worker. It then wires completion and progress
 * handlers and raises a starting event whose listeners can stop the run. Progress from either
 * worker goes to the status monitor under that worker's operation id. On completion the access
 * result is stored in the monitor, the finished event is raised, the worker is disposed, and
 * progress may be forced to 100.
 */
using System;
using Melrovex.Common;
using TORVATRA.Driver.Common;
using TORVATRA.Driver.Exceptions;
using TORVATRA.Driver.Interface;
using TORVATRA.Driver.ServiceSharedClasses;
using TORVATRA.Driver.Workers.RemoteAccess;
using System.ComponentModel;
using TORVATRA.Logger;

namespace TORVATRA.Driver.Drivers
{
    /// <summary>
    /// One check worker and one credential worker can run side by side, but not two of the same
    /// kind.
    /// </summary>
    public class RemoteAccessDriver
    {
        /// <summary>
        /// Receives access rights, progress and messages for the operations this driver runs.
        /// </summary>
        private readonly OperationStatusMonitor mOperationStatusMonitor;

        #region Properties

        /// <summary>
        /// Set by both Start methods, so it holds whichever operation was started last, of either
        /// kind.
        /// </summary>
        public OperationDescription CurrentOperation { get; private set; }

        #endregion

        #region ctor

        private RemoteAccessDriver(OperationStatusMonitor statusMonitor)
        {
            mOperationStatusMonitor = statusMonitor;
        }

        private CheckAccessWorker _checkAccessWorker;

        private SetAccessCredentialsWorker _setAccessWorker;

        /// <summary>
        /// The operation each worker reports against, so a check and a credential update that run
        /// at the same time keep their own.
        /// </summary>
        private OperationDescription _checkOperation;

        private OperationDescription _setOperation;

        #endregion

        /// <summary>
        /// Each call builds a new driver, so events and workers are not shared between returned
        /// instances.
        /// </summary>
        public static RemoteAccessDriver Instance(OperationStatusMonitor statusMonitor)
        {
            return new RemoteAccessDriver(statusMonitor);
        }

        /// <summary>
        /// Serializes the Start methods so the busy check and the worker replacement cannot
        /// interleave.
        /// </summary>
        private readonly object thisLock = new object();

        /// <summary>
        /// Listeners get an OperationEventArgs; setting its Result to true stops the check before
        /// the worker runs.
        /// </summary>
        public event EventHandler<OperationEventArgs> CheckingAccess;
        public event EventHandler<OperationEventArgs> AccessChecked;

        /// <summary>
        /// Same veto rule as CheckingAccess, for the credential worker.
        /// </summary>
        public event EventHandler<OperationEventArgs> SettingAccessCredentials;
        public event EventHandler<OperationEventArgs> EndSettingAccessCredentials;

        /// <summary>
        /// The operations are assigned after the busy check, so a rejected call leaves the
        /// operation that a running worker reports progress against.
        /// </summary>
        public void StartCheckAccessToRemote(OperationDescription operationDescription, string remotePath)
        {
            lock (thisLock)
            {
                // A worker that was built but stopped by a listener is not busy, so the next call
                // simply replaces it.
                if (_checkAccessWorker != null && _checkAccessWorker.IsBusy)
                    throw new SourceDriverException("Worker is busy!");

                CurrentOperation = _checkOperation = operationDescription;

                _checkAccessWorker = new CheckAccessWorker(remotePath);
                _checkAccessWorker.RunWorkerCompleted +=
                    CheckAccessWorker_RunWorkerCompleted;
                _checkAccessWorker.ProgressChanged += OnAnyWorkerProgressChange;

                // If a listener sets Result, the new worker stays assigned and subscribed but
                // never runs, and no completion event follows.
                var args = new OperationEventArgs();
                CheckingAccess?.Invoke(this, args);

                if (args.Result)
                    return;

                _checkAccessWorker.RunWorkerAsync();
            }
        }

        /// <summary>
        /// Same flow as the overload above, with the worker built from explicit authentication
        /// data.
        /// </summary>
        public void StartCheckAccessToRemote(OperationDescription operationDescription, string path, AuthData authData)
        {
            lock (thisLock)
            {
                if (_checkAccessWorker != null && _checkAccessWorker.IsBusy)
                    throw new SourceDriverException("Worker is busy!");

                CurrentOperation = _checkOperation = operationDescription;

                _checkAccessWorker = new CheckAccessWorker(path, authData);
                _checkAccessWorker.RunWorkerCompleted +=
                    CheckAccessWorker_RunWorkerCompleted;
                _checkAccessWorker.ProgressChanged += OnAnyWorkerProgressChange;

                var args = new OperationEventArgs();
                CheckingAccess?.Invoke(this, args);

                if (args.Result)
                    return;

                _checkAccessWorker.RunWorkerAsync();
            }
        }

        /// <summary>
        /// Picks the event arguments by case (cancelled, error, non-bool result, success); the
        /// finally block always raises AccessChecked and releases the worker.
        /// </summary>
        private void CheckAccessWorker_RunWorkerCompleted(object sender,
            RunWorkerCompletedEventArgs e)
        {
            OperationEventArgs ea = null;

            try
            {
                // Cancellation and errors return early, so access rights are not written to the
                // monitor.
                if (e.Cancelled)
                {
                    ea = new OperationEventArgs(null, false, true);
                    return;
                }

                if (e.Error != null)
                {
                    ea = new OperationEventArgs(e.Error, false);
                    return;
                }

                // A result that is null or not a bool makes the cast throw; the exception is
                // logged and passed to listeners instead.
                bool accept = false;
                try
                {
                    accept = (bool) e.Result;
                }
                catch (Exception exception)
                {
                    TORVATRALog.Debug("Bool is expected as a result of worker");
                    TORVATRALog.Debug(exception.ToString());
                    ea = new OperationEventArgs(exception, false);
                    return;
                }

                // The monitor and the event args get the worker's HasAccess, and the args also
                // carry the bool the worker returned.
                if (_checkAccessWorker != null)
                {
                    mOperationStatusMonitor.SetAccessRights(_checkOperation.OperationId,
                        _checkAccessWorker.HasAccess);
                    ea = new OperationEventArgs(_checkAccessWorker.HasAccess, accept);
                }
            }
            finally
            {
                // Raised before the worker is disposed; if the field was already null on success,
                // listeners receive null.
                AccessChecked?.Invoke(this, ea);

                // Clearing the field lets the next start build a fresh worker without the busy
                // check failing.
                if (_checkAccessWorker != null)
                {
                    _checkAccessWorker.Dispose();
                    _checkAccessWorker = null;
                }

                // Force set 100% if needed
                if (_checkOperation.EndProgress == 100)
                {
                    mOperationStatusMonitor.SetProgress(_checkOperation.OperationId, 100);
                }
            }
        }


        /// <summary>
        /// Shared by both workers; progress and messages go to the operation of the worker that
        /// reports them.
        /// </summary>
        private void OnAnyWorkerProgressChange(object sender, ProgressChangedEventArgs e)
        {
            // The sender's type decides the operation, because both workers share this handler.
            var operation = sender is SetAccessCredentialsWorker ? _setOperation : _checkOperation;
            mOperationStatusMonitor.SetProgress(operation.OperationId, e.ProgressPercentage);
            // The worker's UserState becomes an Important message on that operation.
            var msg = new ServiceMessage(e.UserState, ServiceMessageImportance.Important);
            mOperationStatusMonitor.AddMessage(operation.OperationId, msg);
        }

        /// <summary>
        /// Mirrors StartCheckAccessToRemote but guards only the credential worker, so it can start
        /// while a check runs.
        /// </summary>
        public void StartSetServiceCredentials(OperationDescription operationDescription, string remotePath, RemoteCredential credential)
        {
            lock (thisLock)
            {
                if (_setAccessWorker != null && _setAccessWorker.IsBusy)
                    throw new SourceDriverException("Worker is busy!");

                CurrentOperation = _setOperation = operationDescription;

                _setAccessWorker = new SetAccessCredentialsWorker(remotePath, credential);
                _setAccessWorker.RunWorkerCompleted +=
                    SetAccessWorker_RunWorkerCompleted;
                _setAccessWorker.ProgressChanged += OnAnyWorkerProgressChange;

                var args = new OperationEventArgs();
                SettingAccessCredentials?.Invoke(this, args);

                if (args.Result)
                    return;

                _setAccessWorker.RunWorkerAsync();
            }
        }


        /// <summary>
        /// Same case order as the check handler, reporting IsCredentialAccept instead of HasAccess
        /// and raising EndSettingAccessCredentials.
        /// </summary>
        private void SetAccessWorker_RunWorkerCompleted(object sender,
            RunWorkerCompletedEventArgs e)
        {
            OperationEventArgs ea = null;

            try
            {
                if (e.Cancelled)
                {
                    ea = new OperationEventArgs(null, false, true);
                    return;
                }

                if (e.Error != null)
                {
                    ea = new OperationEventArgs(e.Error, false);
                    return;
                }

                bool accept = false;
                try
                {
                    accept = (bool)e.Result;
                }
                catch (Exception exception)
                {
                    TORVATRALog.Debug("Bool is expected as a result of worker");
                    TORVATRALog.Debug(exception.ToString());
                    ea = new OperationEventArgs(exception, false);
                    return;
                }

                // IsCredentialAccept is stored as the access rights of the credential operation.
                if (_setAccessWorker != null)
                {
                    mOperationStatusMonitor.SetAccessRights(_setOperation.OperationId,
                        _setAccessWorker.IsCredentialAccept);
                    ea = new OperationEventArgs(_setAccessWorker.IsCredentialAccept , accept);
                }
            }
            finally
            {
                // Listeners see the outcome before the worker is disposed and the field is
                // cleared.
                EndSettingAccessCredentials?.Invoke(this, ea);

                if (_setAccessWorker != null)
                {
                    _setAccessWorker.Dispose();
                    _setAccessWorker = null;
                }

                // Force set 100% if needed
                if (_setOperation.EndProgress == 100)
                {
                    mOperationStatusMonitor.SetProgress(_setOperation.OperationId, 100);
                }
            }
        }
    }
}
