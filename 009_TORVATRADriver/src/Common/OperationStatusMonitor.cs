/*
 * Keeps the ten most recently created operations, each under a new GUID string, and forwards
 * per-id reads and writes to the matching Operation. Creation order is kept in a separate list so
 * the oldest operation can be evicted when an eleventh is created. Each method first checks the
 * id; for an unknown or evicted id, setters do nothing and getters return a fallback of -1, null,
 * false or an empty string, depending on the method. The id list and the dictionary are used
 * without locking.
 */
using System;
using System.Collections.Generic;
using TORVATRA.Driver.Interface;
using Melrovex.Common;

namespace TORVATRA.Driver.Common
{
    [System.Diagnostics.CodeAnalysis.SuppressMessage("Gendarme.Rules.Maintainability", "AvoidSmallNamespaceRule", Justification = "MonitorFactory.cs contains base class for MonitorStatus Service")]
    public class OperationStatusMonitor
    {
        /// <summary>
        /// Ids in creation order; index 0 is always the next operation to evict.
        /// </summary>
        private List<String> orderedIdsOfOperations;

        private Dictionary<String, Operation> operations;

        private static readonly int MaxOperations = 10;
                
        public OperationStatusMonitor()
        {
            orderedIdsOfOperations = new List<string>(MaxOperations);
            operations = new Dictionary<string, Operation>(MaxOperations);           
        }

        /// <summary>
        /// The id is appended before the size check, so with ten operations stored the list briefly
        /// holds eleven. Removing index 0 from both collections then brings them back to nine
        /// before the new operation is added, leaving ten.
        /// </summary>
        public string CreateOperation(OperationType type)
        {
            string newId = Guid.NewGuid().ToString();

            orderedIdsOfOperations.Add(newId);

            if (operations.Count == MaxOperations)
            {
                operations.Remove(orderedIdsOfOperations[0]);
                orderedIdsOfOperations.RemoveAt(0);
            }

            operations.Add(newId, new Operation(type));
            return newId;
        }

        /// <summary>
        /// -1 covers both an unknown id and a lock timeout inside the Operation, so callers cannot
        /// tell the two apart.
        /// </summary>
        public int GetProgress(string operationId)
        {
            if (!operations.ContainsKey(operationId))
            {
                return -1;
            }

            return operations[operationId].GetProgress();
        }

        public void SetProgress(string operationId, int progress)
        {
            if (!operations.ContainsKey(operationId))
            {
                return;
            }

            operations[operationId].SetProgress(progress);
        }

        public List<ServiceMessage> GetMessages(string operationId)
        {
            if (!operations.ContainsKey(operationId))
            {
                return null;
            }

            // Draining: a second call for the same id returns only messages added after the first
            // call.
            return operations[operationId].GetMessages();
        }

        public void AddMessage(string operationId, ServiceMessage message)
        {
            if (!operations.ContainsKey(operationId))
            {
                return;
            }

            operations[operationId].AddMessage(message);
        }

        public void AddMessages(string operationId, List<ServiceMessage> messages)
        {
            if (!operations.ContainsKey(operationId))
            {
                return;
            }

            operations[operationId].AddMessages(messages);
        }

        /// <summary>
        /// Any state other than the four finished ones counts as running, including NotRunningYet;
        /// an unknown id gives false.
        /// </summary>
        public bool IsOperationRunning(string operationId)
        {
            if (!operations.ContainsKey(operationId))
            {
                return false;
            }

            OperationState state = operations[operationId].GetState();

            return state != OperationState.FinishedWithSuccess && state != OperationState.FinishedWithWarning
                && state != OperationState.FinishedWithError && state != OperationState.FinishedWithRequiredCancel;
        }        

        /// <summary>
        /// Unlike IsOperationRunning, only the Running state counts here.
        /// </summary>
        public bool IsAnyOperationRunning()
        {
            foreach (KeyValuePair<string, Operation> keyval in operations)
            {
                if (keyval.Value.GetState() == OperationState.Running)
                {
                    return true;
                }

            }

            return false;
        }        

        /// <summary>
        /// If several operations are Running, the id returned depends on dictionary enumeration
        /// order. Null means none is Running.
        /// </summary>
        public string GetIdOfRunningOperation()
        {
            foreach (KeyValuePair<string, Operation> keyval in operations)
            {
                if (keyval.Value.GetState() == OperationState.Running)
                {
                    return keyval.Key;
                }

            }

            return null;           
        }

        public List<IElement> GetResultList(string operationId)
        {
            if (!operations.ContainsKey(operationId))
            {
                return null;
            }
            // Returns the stored list itself, so changes the caller makes to it affect the
            // operation's results.
            return this.operations[operationId].ResultList;
        }

        public void SetResultList(string operationId, List<IElement> devicesInfo)
        {
            if (!operations.ContainsKey(operationId))
            {
                return;
            }

            // Replaces the stored reference; a null list is stored as given.
            this.operations[operationId].ResultList = devicesInfo;
        }

        public string GetIndexVersion(string operationId)
        {
            if (!operations.ContainsKey(operationId))
            {
                return null;
            }
            return this.operations[operationId].IndexVersion;
        }

        public void SetIndexVersion(string operationId, string indexVersion)
        {
            if (!operations.ContainsKey(operationId))
            {
                return;
            }

            this.operations[operationId].IndexVersion = indexVersion;
        }

        public bool GetAccessRights(string operationId)
        {
            if (!operations.ContainsKey(operationId))
            {
                // An unknown id reports no access, whereas a newly created operation reports
                // access until it is told otherwise.
                return false;
            }
            return this.operations[operationId].HasAccess;
        }

        public void SetAccessRights(string operationId, bool hasAccess)
        {
            if (!operations.ContainsKey(operationId))
            {
                return;
            }

            this.operations[operationId].HasAccess = hasAccess;
        }

        public string GetCheckedAccessSource(string operationId)
        {
            if (!operations.ContainsKey(operationId))
            {
                // An unknown id gives an empty string, while a known operation whose source was
                // never set gives null.
                return string.Empty;
            }
            return this.operations[operationId].AccessCheckedSourceNameOrPath;
        }

        public void SetCheckedAccessSource(string operationId, string pathOrName)
        {
            if (!operations.ContainsKey(operationId))
            {
                return;
            }
            
            this.operations[operationId].AccessCheckedSourceNameOrPath = pathOrName;
        }

        public string GetIndexId(string operationId)
        {
            if (!operations.ContainsKey(operationId))
            {
                return null;
            }
            return this.operations[operationId].IndexId;
        }
        
        public void SetIndexId(string operationId, string indexId)
        {
            if (!operations.ContainsKey(operationId))
            {
                return;
            }

            this.operations[operationId].IndexId = indexId;
        }

        public string GetTemplatePhisicalName(string operationId)
        {
            if (!operations.ContainsKey(operationId))
            {
                return null;
            }
            return this.operations[operationId].TemplatePhisicalName;
        }

        public void SetTemplatePhisicalName(string operationId, string templatePhisicalName)
        {
            if (!operations.ContainsKey(operationId))
            {
                return;
            }

            this.operations[operationId].TemplatePhisicalName = templatePhisicalName;
        }

        /// <summary>
        /// The nullable return lets null stand for an unknown id, since every enum value is a real
        /// type.
        /// </summary>
        public OperationType? GetOperationType(string operationId)
        {
            if (!operations.ContainsKey(operationId))
            {
                return null;
            }
            return this.operations[operationId].Type;
        }

        public OperationState? GetOperationState(string operationId)
        {
            if (!operations.ContainsKey(operationId))
            {
                return null;
            }
            return this.operations[operationId].GetState();
        }  

        public void SetOperationState(string operationId, OperationState state)
        {
            if (!operations.ContainsKey(operationId))
            {
                return;
            }
            this.operations[operationId].SetState(state);
        }
    }
}
