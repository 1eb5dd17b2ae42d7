/*
 * Holds a matrix as row and column parameters, names and a grid of value binders, plus a keyed
 * action queue. Actions queued with AddActionToQueue run only when a progress flag is set to
 * false. Each result is then recorded by key, and threads blocked in WaitTillResult are woken. One
 * lock guards both the queue and the result list.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Threading;
using VelraBex.Common;
using VelraBex.Infrastructure;
using VelraBex.Infrastructure.Enums;

namespace DataModel.G5.Matrix
{
    public class LowMatrix : IRemoveEventHandlers
    {
        private readonly object matrixLock = new object();

        private bool _isEncodingInProgress;
        private bool _isUpdateConnectionInProgress;
        public bool IsUpdateConnectionInProgress
        {
            get { return _isUpdateConnectionInProgress; }
            set
            {
                // Setting false drains the queue even if the other flag is still true; setting
                // true runs nothing.
                _isUpdateConnectionInProgress = value;
                RunExecutionQueue(value, "IsUpdateConnectionInProgress");
            }
        }

        public bool IsEncodingInProgress
        {
            get { return _isEncodingInProgress; }
            set
            {
                _isEncodingInProgress = value;
                RunExecutionQueue(value, "IsEncodingInProgress");
            }
        }

        /// <summary>
        /// Sets both flags without running the queue, even when a flag goes to false.
        /// </summary>
        public void SetSilentlyUpdateConnectionAndEncdoing(bool isUpdateInProgress, bool isEncodingInProgress)
        {
            _isUpdateConnectionInProgress = isUpdateInProgress;
            _isEncodingInProgress = isEncodingInProgress;
        }

        public List<Parameter> ColumnItems { get; } = new List<Parameter>();
        public List<string> ColumnNames { get; } = new List<string>();
        public List<List<ValueBinder>> Rows { get; } = new List<List<ValueBinder>>();
        public List<Parameter> RowItems { get; } = new List<Parameter>();
        public List<string> RowNames { get; } = new List<string>();

        /// <summary>
        /// Gains one (key, result) entry for each executed action and is only emptied by
        /// RemoveEventHandlers.
        /// </summary>
        public List<Tuple<string, int>> resultCollection = new List<Tuple<string, int>>();
        private Queue<Tuple<string, Func<string, int>>> actionQueue;

        public MatrixType Type { get; set; }

        public bool IsWritable { get; private set; }

        public void RemoveEventHandlers() {
            foreach(List<ValueBinder> row in Rows) {
                foreach(ValueBinder value in row) {
                    value?.LatchedBinder?.RemoveEventHandlers();
                    value?.UnlatchedBinder?.RemoveEventHandlers();
                    value?.RemoveEventHandlers();
                }
            }

            lock (matrixLock)
            {
                // Pending actions are discarded without running.
                actionQueue?.Clear();
                resultCollection.Clear();
            }
        }

        public bool CheckIfMatrixWritable()
        {
            // With no row items this is false; the result is also cached in IsWritable.
            IsWritable = RowItems.Any(row => row.CanBeWritten);
            return IsWritable;
        }

        public void AddActionToQueue(string key, Func<string, int> action)
        {
            lock (matrixLock)
            {
                actionQueue ??= new Queue<Tuple<string, Func<string, int>>>();

                // A key is rejected only while it is still pending, and a duplicate keeps the
                // first delegate; once that action has run, the key can be queued again.
                if (actionQueue.All(x => x.Item1 != key))
                {
                    actionQueue.Enqueue(new Tuple<string, Func<string, int>>(key, action));
                }
            }
        }

        public int? WaitTillResult(string key)
        {
            lock (matrixLock)
            {
                if (actionQueue != null && actionQueue.Count > 0) {
                    // Wakes on the Pulse sent after the queue has been drained; the queue is
                    // checked under the same lock, so that Pulse cannot be missed.
                    Monitor.Wait(matrixLock);
                }
                // Returns the latest result for the key, or null; if the queue was already empty,
                // this may come from an earlier drain.
                return resultCollection.LastOrDefault(x => x.Item1 == key)?.Item2;
            }
        }

        private void RunExecutionQueue(bool actionStatus, string callMethodName)
        {
            lock (matrixLock)
            {
                // Actions run inside the lock on the thread that cleared the flag, and each
                // receives the flag name. A throwing action is logged and skipped, so its key gets
                // no result while later actions still run.
                if (!actionStatus && actionQueue != null)
                {
                    while (actionQueue.Count > 0)
                    {
                        try
                        {
                            var action = actionQueue.Dequeue();
                            var result = action.Item2(callMethodName);
                            resultCollection.Add(new Tuple<string, int>(action.Item1, result));
                            EPLogger.Current.Info(LogPrefix.P6, $"LowMatrix.RunExecutionQueue Queue invoked action {action.Item1}");
                        }
                        catch (Exception ex)
                        {
                            EPLogger.Current.Warn(LogPrefix.G5, "LowMatrix.RunExecutionQueue LowMatrix action queue exited with error", ex);
                        }
                    }

                    // PulseAll releases every waiting thread.
                    Monitor.PulseAll(matrixLock);
                }
            }
        }
    }
}
