/*
 * Tracks one driver operation: its type, progress, state, queued messages and result data such as
 * index version, index id and access-check outcome. Progress and the message list are accessed
 * under a ReaderWriterLock that is static, so one lock is shared by every Operation instance. If
 * the lock cannot be taken within two seconds, the timeout is logged at debug level and the call
 * falls back: GetProgress returns -1 and GetMessages returns null. GetMessages drains the queue,
 * so each message is handed out once. State and the other properties are read and written
 * directly, without the lock.
 */
using System.Collections.Generic;
using TORVATRA.Driver.Interface;
using System.Threading;
using Melrovex.Common;

namespace TORVATRA.Driver.Common
{
    [System.Diagnostics.CodeAnalysis.SuppressMessage("Gendarme.Rules.Maintainability", "AvoidLackOfCohesionOfMethodsRule",
        Justification="This class contains flags, that are not operation-specific.")]
    [System.Diagnostics.CodeAnalysis.SuppressMessage("Gendarme.Rules.Maintainability", "PreferCallingConcreteTypeMethodsRule",
        Justification="Type cast operands on client side.")]
    public class Operation
    {
        private int progress;
        private OperationState state;
        private List<ServiceMessage> messages;

        public int SuboperationCount { get; set; }

        public OperationType Type { get; private set; }

        public string AccessCheckedSourceNameOrPath { get; set; }

        public List<IElement> ResultList { get; set; }

        public string IndexVersion { get; set; }

        public string IndexId { get; set; }

        public string TemplatePhisicalName { get; set; }

        public bool HasAccess
        {
            get { return _hasRights; }
            set { _hasRights = value; }
        }
        /// <summary>
        /// Access is assumed until something sets it to false.
        /// </summary>
        private bool _hasRights = true;

        public Operation(OperationType type)
        {
            this.Type = type;
            progress = 0;
            messages = new List<ServiceMessage>();
            ResultList = new List<IElement>();
            // A new operation starts as NotRunningYet, which
            // OperationStatusMonitor.IsOperationRunning counts as running but
            // IsAnyOperationRunning does not.
            state = OperationState.NotRunningYet;
        }

        public int GetProgress()
        {
            try
            {
                // On timeout, ReaderWriterLock throws ApplicationException before the inner try is
                // entered, so the lock is released only when it was actually acquired.
                listLocker.AcquireReaderLock(TimeToWait);
                try
                {
                    return this.progress;
                }
                finally
                {
                    listLocker.ReleaseReaderLock();
                }
            }
            catch (System.ApplicationException ex)
            {
                Logger.TORVATRALog.Debug(ex.Message);
            }
            // -1 signals a lock timeout, so it must stay outside the range of real progress
            // values.
            return -1;
        }

        public void SetProgress(int prog)
        {
            try
            {
                listLocker.AcquireWriterLock(TimeToWait);
                try
                {
                    this.progress = prog;
                }
                finally
                {
                    listLocker.ReleaseWriterLock();
                }
            }
            catch (System.ApplicationException e)
            {
                Logger.TORVATRALog.Debug(e.Message);
            }
        }

        public void SetState(OperationState state)
        {
            this.state = state;
        }

        public OperationState GetState()
        {
            return this.state;
        }

        /// <summary>
        /// A null list makes AddRange throw ArgumentNullException, which the ApplicationException
        /// handler does not catch.
        /// </summary>
        public void AddMessages(List<ServiceMessage> msgs)
        {
            try
            {
                listLocker.AcquireWriterLock(TimeToWait);
                try
                {
                    this.messages.AddRange(msgs);
                }
                finally
                {
                    listLocker.ReleaseWriterLock();
                }
            }
            catch (System.ApplicationException e)
            {
                Logger.TORVATRALog.Debug(e.Message);
            }
        }

        public void AddMessage(ServiceMessage msg)
        {
            try
            {
                listLocker.AcquireWriterLock(TimeToWait);
                try
                {
                    this.messages.Add(msg);
                }
                finally
                {
                    listLocker.ReleaseWriterLock();
                }
            }
            catch (System.ApplicationException e)
            {
                Logger.TORVATRALog.Debug(e.Message);
            }
        }

        public List<ServiceMessage> GetMessages()
        {
            try
            {
                // A writer lock is needed because reading the messages also clears them.
                listLocker.AcquireWriterLock(TimeToWait);
                try
                {
                    List<ServiceMessage> oToReturn = new List<ServiceMessage>();
                    oToReturn.AddRange(this.messages);
                    // Clearing the list happens under the writer lock, so each message is
                    // copied by only one caller.
                    this.messages.Clear();
                    return oToReturn;
                }
                finally
                {
                    listLocker.ReleaseWriterLock();
                }
            }
            catch (System.ApplicationException e)
            {
                Logger.TORVATRALog.Debug(e.Message);
            }
            // Null here means the lock timed out; an empty list means there were no messages.
            return null;
        }
        private static ReaderWriterLock listLocker = new ReaderWriterLock();
        private static ReaderWriterLock progressLocker = new ReaderWriterLock();
        /// <summary>
        /// Lock timeout in milliseconds, used for every acquire in this class.
        /// </summary>
        private static int TimeToWait = 2000;


    }
}
