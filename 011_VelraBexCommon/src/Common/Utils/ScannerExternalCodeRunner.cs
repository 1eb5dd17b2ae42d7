/*
 * Runs a scan in an isolated app domain on a background thread and exposes the outcome as a Task.
 * RunScanning creates the TaskCompletionSource, ties cancellation to aborting the thread and
 * starts Scan. Scan completes the task with the result, with DeviceNotFound when the result is
 * null, as canceled when the thread is aborted, or with the exception. Dispose unloads the app
 * domain only after the task has finished.
 */
using System;
using System.Threading;
using System.Threading.Tasks;
using VelraBex.Common.DataTypes;

namespace VelraBex.Common.Common.Utils
{
    public class ScannerExternalCodeRunner : IDisposable
    {
        /// <summary>
        /// Created by RunScanning. If Dispose runs before RunScanning, the null access throws
        /// inside Dispose's try and is ignored.
        /// </summary>
        private TaskCompletionSource<ScanResult> eventHandled;
        private IsolatedAppDomain<ScannerIsolationFacade> _isolatedAppDomain;
        private Thread _scanningThread;
        private CancellationToken _cancellationToken;

        public bool SaveToFile { get; private set; }
        public string LogsPath { get; private set; }

        public ScannerExternalCodeRunner(bool saveToFile, string logsPath)
        {
            SaveToFile = saveToFile;
            LogsPath = logsPath;
        }

        public Task<ScanResult> RunScanning(CancellationToken token)
        {
            _cancellationToken = token;
            eventHandled = new TaskCompletionSource<ScanResult>();
            _scanningThread = new Thread(Scan)
            {
                IsBackground = true,
                Name = "ScannerExternalCodeRunnerThread"
            };
            // Cancelling the token aborts the scanning thread, and Scan turns that abort into a
            // canceled task.
            _cancellationToken.Register(KillThread());
            _scanningThread.Start();
            return eventHandled.Task;
        }

        private Action KillThread()
        {
            return () =>
            {
                _scanningThread?.Abort();
            };
        }

        public void Scan()
        {
            try
            {
                _isolatedAppDomain = new IsolatedAppDomain<ScannerIsolationFacade>();
                // A null scan result is reported as DeviceNotFound, not as null.
                var result = _isolatedAppDomain.Value.Scan(SaveToFile, LogsPath) ?? ScanResult.DeviceNotFound;
                eventHandled.TrySetResult(result);
            }
            catch (ThreadAbortException)
            {
                eventHandled.TrySetCanceled(_cancellationToken);
            }
            catch (Exception ex)
            {
                eventHandled.TrySetException(ex);
            }
        }

        public void Dispose()
        {
            try
            {
                // IsCompleted already covers RanToCompletion, faulted and canceled, so the domain
                // is disposed once the task has finished in any way and left alone while it is
                // still running.
                if (eventHandled.Task.IsCompleted || eventHandled.Task.Status == TaskStatus.RanToCompletion)
                {
                    _isolatedAppDomain?.Dispose();
                }
            }
            catch
            {
                // ignored
            }
        }
    }
}
