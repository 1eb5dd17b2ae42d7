/*
 * Extension methods that carry out edits of a LogicWorkspace, each as one transaction command:
 * adding inputs, gates, logic outputs and outputs, wiring gates together, and removing items. Each
 * public method asks the workspace to start a transaction and returns false if none is granted.
 * Otherwise it makes its changes and returns whatever DoneTransactionCommand reports. Gates sit in
 * numbered columns, and a connection that skips columns is padded with AndLogicGate instances
 * built with true, one per skipped column. ValidateAndAddIntermediateGate re-checks those gaps
 * after a connection and then walks downstream through each gate fed by the changed one.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using VelraBex.DomainModel.Logic.Abstract;
using VelraBex.DomainModel.Logic.Abstract.LogicGates;
using VelraBex.DomainModel.Logic.ConcreteLogicGates;
using VelraBex.DomainModel.Logic.Enums;
using VelraBex.DomainModel.Logic.Exceptions;
using VelraBex.Infrastructure.Domain.Logic;

namespace VelraBex.DomainModel.Logic
{
    public static class LogicWorkspaceExtension
    {
        /// <summary>
        /// Links an input to a gate through a chain of new intermediate gates, one for each column
        /// of the target gate. Each pass adds a gate, plugs it into the current gate's input and
        /// moves to it. Only the first link uses connectionIndex; later links use slot 0. Example:
        /// a gate in column 2 gets target ← g1 at connectionIndex and g1 ← g2 at slot 0, and the
        /// input then connects to g2.
        /// </summary>
        public static bool ConnectInputIntermediateGate(this LogicWorkspace logicWorkspace, Input input, LogicGate logicGate, int connectionIndex)
        {
            var transactionId = logicWorkspace.StartTransactionCommand(CommandContext.Normal);
            if (transactionId != null)
            {
                for (int columnIndex = logicGate.LogicGateColumnIndex; columnIndex != 0; columnIndex--)
                {
                    var intermediateLogicGate = new AndLogicGate(true);
                    logicWorkspace.Add(intermediateLogicGate);
                    logicWorkspace.AllowGateConnectionOnInputOfFirstGate();
                    logicGate.ConnectInput(intermediateLogicGate, connectionIndex);
                    logicGate = intermediateLogicGate;
                    connectionIndex = 0;
                }
                // After the loop, logicGate refers to the chain gate farthest from the original
                // target, which is the one that receives the input.
                input.Connect(logicGate as AndLogicGate);
                return logicWorkspace.DoneTransactionCommand(transactionId.Value);
            }
            return false;
        }

        /// <summary>
        /// Connects a source gate to a slot of a destination gate, adding one intermediate gate for
        /// each column strictly between them. With a column difference d, d - 1 gates are chained
        /// from the source by ConnectOutput. The last of them, or the source itself when d is 0 or
        /// 1, goes into connectionIndex. Example: source in column 1 and destination in column 4
        /// give d = 3 and two intermediate gates.
        /// </summary>
        public static bool ConnectInputIntermediateGate(this LogicWorkspace logicWorkspace, LogicGate sourceLogicGate,
            LogicGate destinationLogicGate, int connectionIndex)
        {
            var transactionId = logicWorkspace.StartTransactionCommand(CommandContext.Normal);
            if (transactionId != null)
            {
                var sourceColumnIndex = sourceLogicGate.LogicGateColumnIndex;
                var logicGateDiffers = Math.Abs(destinationLogicGate.LogicGateColumnIndex - sourceColumnIndex);
                for (int i = 0; i < logicGateDiffers - 1; i++)
                {
                    var intermediateLogicGate = new AndLogicGate(true);
                    logicWorkspace.Add(intermediateLogicGate);
                    sourceLogicGate.ConnectOutput(intermediateLogicGate);
                    sourceLogicGate = intermediateLogicGate;
                }
                logicWorkspace.AllowGateConnectionOnInputOfFirstGate();
                destinationLogicGate.ConnectInput(sourceLogicGate, connectionIndex);
                return logicWorkspace.DoneTransactionCommand(transactionId.Value);
            }
            return false;
        }

        /// <summary>
        /// Adds a new AND gate fed by the input, but only when the input reports it can take a
        /// gate; otherwise no transaction is started and false is returned.
        /// </summary>
        public static bool AddLogicGate(this LogicWorkspace logicWorkspace, Input input)
        {
            if (input.CanConnectLogicGate)
            {
                var transactionId = logicWorkspace.StartTransactionCommand(CommandContext.Normal);
                if (transactionId != null)
                {
                    var andLogicGate = new AndLogicGate();
                    logicWorkspace.Add(andLogicGate);
                    andLogicGate.ConnectInput(input);
                    return logicWorkspace.DoneTransactionCommand(transactionId.Value);
                }
            }
            return false;
        }

        /// <summary>
        /// Adds a new input and connects it to the gate's connectionIndex slot. The direct route
        /// through ConnectInputWithIntermediateGatesAdding is tried first. If that throws
        /// SuggestIntermediateLogicGateException, the input is wired through the chain built by
        /// ConnectInputIntermediateGate instead. Both calls start their own transactions while this
        /// one is still open.
        /// </summary>
        public static bool AddInput(this LogicWorkspace logicWorkspace, LogicGate logicGate, int connectionIndex = 0)
        {
            var transactionId = logicWorkspace.StartTransactionCommand(CommandContext.Normal);
            if (transactionId != null)
            {
                var input = new Input();
                logicWorkspace.Add(input);
                try
                {
                    logicWorkspace.ConnectInputWithIntermediateGatesAdding(input, logicGate, connectionIndex);
                }
                catch (SuggestIntermediateLogicGateException)
                {
                    logicWorkspace.ConnectInputIntermediateGate(input, logicGate, connectionIndex);
                }
                return logicWorkspace.DoneTransactionCommand(transactionId.Value);
            }
            return false;
        }

        /// <summary>
        /// Adds a new logic output and connects the given gate to it.
        /// </summary>
        public static bool AddLogicOutput(this LogicWorkspace logicWorkspace, LogicGate logicGate)
        {
            var transactionId = logicWorkspace.StartTransactionCommand(CommandContext.Normal);
            if (transactionId != null)
            {
                var logicOutput = new LogicOutput();
                logicWorkspace.Add(logicOutput);
                logicOutput.Connect(logicGate);
                return logicWorkspace.DoneTransactionCommand(transactionId.Value);
            }
            return false;
        }

        #region Signal Source
        /// <summary>
        /// Adds a new AND gate beside an existing one. With connectInInput true it feeds the
        /// existing gate's connectionIndex slot; otherwise it is attached to the existing gate's
        /// output.
        /// </summary>
        public static bool AddLogicGate(this LogicWorkspace logicWorkspace, LogicGate logicGate, bool connectInInput, int connectionIndex = 0)
        {
            var transactionId = logicWorkspace.StartTransactionCommand(CommandContext.Normal);
            if (transactionId != null)
            {
                var andLogicGate = new AndLogicGate();
                logicWorkspace.Add(andLogicGate);
                if (connectInInput)
                {
                    // A target in column 0 goes through
                    // ConnectGateOnInputWithIntermediateGatesAdding, which also re-checks column
                    // gaps; targets in other columns take the new gate directly.
                    if (logicGate.LogicGateColumnIndex == 0)
                    {
                        logicWorkspace.ConnectGateOnInputWithIntermediateGatesAdding(andLogicGate, logicGate, connectionIndex);
                    }
                    else
                    {
                        logicGate.ConnectInput(andLogicGate, connectionIndex);
                    }
                }
                else
                {
                    logicGate.ConnectOutput(andLogicGate);
                }
                return logicWorkspace.DoneTransactionCommand(transactionId.Value);
            }
            return false;
        }

        /// <summary>
        /// Adds a new AND gate and connects it to the given logic output.
        /// </summary>
        public static bool AddLogicGate(this LogicWorkspace logicWorkspace, LogicOutput logicOutput)
        {
            var transactionId = logicWorkspace.StartTransactionCommand(CommandContext.Normal);
            if (transactionId != null)
            {
                var logicGate = new AndLogicGate();
                logicWorkspace.Add(logicGate);
                logicOutput.Connect(logicGate);
                return logicWorkspace.DoneTransactionCommand(transactionId.Value);
            }
            return false;
        }

        /// <summary>
        /// Attaches an Output to the logic output, reusing a free one when possible, and latches it
        /// when isLatched is true.
        /// </summary>
        public static bool AddOutput(this LogicWorkspace logicWorkspace, LogicOutput logicOutput, ISignal signal = null, bool isLatched=false)
        {
            var transactionId = logicWorkspace.StartTransactionCommand(CommandContext.Normal);
            if (transactionId != null)
            {
                Output output = null;
                if (signal != null)
                {
                    // Reuse rule: take the first existing output whose signal has the same DbName
                    // and that is not yet connected to any logic output.
                    output = logicWorkspace.Outputs.FirstOrDefault(x => x.Signal != null && x.Signal.DbName == signal.DbName && !x.HasLogicOutputConnection);
                }
                if (output == null)
                {
                    // A new output is bound to the signal only when it is a
                    // DataModel.Matrix.Signal; any other ISignal, or none, gives an unbound
                    // Output.
                    output = signal != null ? 
                        signal is DataModel.Matrix.Signal
                        ? new Output(signal as DataModel.Matrix.Signal) 
                        : new Output() : new Output();
                    logicWorkspace.Add(output);
                }
                logicOutput.Connect(output);
                if (isLatched)
                {
                    // SetLatched issues a command only when the flag changes, so a reused output
                    // that is already latched is left as it is.
                    output.SetLatched(true);
                }
                return logicWorkspace.DoneTransactionCommand(transactionId.Value);
            }
            return false;
        }
        #endregion

        #region ConnectionWithIntermediateGate
        /// <summary>
        /// Adds a new logic output and connects the given output to it.
        /// </summary>
        public static bool AddLogicOutput(this LogicWorkspace logicWorkspace, Output output)
        {
            var transactionId = logicWorkspace.StartTransactionCommand(CommandContext.Normal);
            if (transactionId != null)
            {
                var logicOutput = new LogicOutput();
                logicWorkspace.Add(logicOutput);
                output.Connect(logicOutput);
                return logicWorkspace.DoneTransactionCommand(transactionId.Value);
            }
            return false;
        }

        /// <summary>
        /// Connects a source gate into a destination gate's slot and then repairs column gaps
        /// around the destination. AllowGateConnectionOnInputOfFirstGate is called first when both
        /// gates are in column 0. A LogicException with ConnectionExists is thrown before anything
        /// connects when three things hold: the source is in a higher column, it is already
        /// connected to the destination, and the destination has no inputs.
        /// </summary>
        public static bool ConnectGateOnInputWithIntermediateGatesAdding(this LogicWorkspace logicWorkspace, LogicGate sourceLogicGate,
            LogicGate destinationLogicGate, int connectionIndex)
        {
            var transactionId = logicWorkspace.StartTransactionCommand(CommandContext.Normal);
            if (transactionId != null)
            {
                if (destinationLogicGate.LogicGateColumnIndex == 0 && sourceLogicGate.LogicGateColumnIndex == 0)
                {
                    logicWorkspace.AllowGateConnectionOnInputOfFirstGate();
                }
                if (sourceLogicGate.LogicGateColumnIndex > destinationLogicGate.LogicGateColumnIndex &&
                    sourceLogicGate.IsAlreadyConnected(destinationLogicGate) && destinationLogicGate.Inputs.Count == 0)
                {
                    throw new LogicException("We should not allow to connect logic gates when we have connection already between them", CompilationError.ConnectionExists);
                }
                destinationLogicGate.ConnectInput(sourceLogicGate, connectionIndex);
                logicWorkspace.ValidateAndAddIntermediateGate(destinationLogicGate);
                return logicWorkspace.DoneTransactionCommand(transactionId.Value);
            }
            return false;
        }

        /// <summary>
        /// Connects the input straight into the gate's slot and runs the same gap repair. Nothing
        /// here catches exceptions, so AddInput can catch SuggestIntermediateLogicGateException
        /// from this call.
        /// </summary>
        public static bool ConnectInputWithIntermediateGatesAdding(this LogicWorkspace logicWorkspace, Input input, LogicGate logicGate, int connectionIndex)
        {
            var transactionId = logicWorkspace.StartTransactionCommand(CommandContext.Normal);
            if (transactionId != null)
            {
                logicGate.ConnectInput(input, connectionIndex);
                logicWorkspace.ValidateAndAddIntermediateGate(logicGate);
                return logicWorkspace.DoneTransactionCommand(transactionId.Value);
            }
            return false;
        }

        /// <summary>
        /// Re-checks each gate feeding logicGate, highest column first, and then recurses into each
        /// gate it feeds, so one change ripples downstream. It starts no transaction of its own and
        /// runs inside the caller's. A feeding gate in the same column leads to
        /// SetLogicGateColumnIndex on logicGate. A gap of more than one column is replaced by an
        /// intermediate chain.
        /// </summary>
        private static void ValidateAndAddIntermediateGate(this LogicWorkspace workspace, LogicGate logicGate)
        {
            foreach (var connectedGate in logicGate.ConnectedLogicGateInputs.OrderByDescending(x => x.LogicGateColumnIndex))
            {
                if (logicGate.LogicGateColumnIndex == connectedGate.LogicGateColumnIndex)
                {
                    logicGate.SetLogicGateColumnIndex();
                }
                else if (Math.Abs(logicGate.LogicGateColumnIndex - connectedGate.LogicGateColumnIndex) > 1)
                {
                    // The slot number is read before disconnecting so the chain is plugged back
                    // into the same slot. Example: a gate in column 5 fed from column 2 (gap 3) is
                    // disconnected and reconnected through two intermediate gates.
                    var connectionIndex = logicGate.GetConnectionIndex(connectedGate);
                    logicGate.DisconnectInput(connectedGate);
                    workspace.ConnectInputIntermediateGate(connectedGate, logicGate, connectionIndex);
                }
            }
            foreach (var connectedGate in logicGate.ConnectedOutputLogicGates)
            {
                workspace.ValidateAndAddIntermediateGate(connectedGate);
            }
        }
        #endregion

        /// <summary>
        /// Removes the listed items in one transaction; an empty list returns false without
        /// starting one.
        /// </summary>
        public static bool RemoveLogicItems(this LogicWorkspace logicWorkspace, IList<ILogicItem> removeItems)
        {
            if (!removeItems.Any())
            {
                return false;
            }
            var transactionId = logicWorkspace.StartTransactionCommand(CommandContext.Normal);
            if (transactionId != null)
            {
                foreach (var removeItem in removeItems)
                {
                    switch (removeItem)
                    {
                        case Input input:
                            logicWorkspace.Remove(input);
                            break;
                        case LogicGate gate:
                            logicWorkspace.Remove(gate);
                            break;
                        // A timer is not removed; only its timer mode is turned off. Cases are
                        // tried in order, so an item matching both this case and the LogicOutput
                        // case lands here. Items that match no case are skipped.
                        case LogicOutputTimer timer:
                            timer.DisableTimerMode();
                            break;
                        case LogicOutput logicOutput:
                            logicWorkspace.Remove(logicOutput);
                            break;
                        case Output output:
                            logicWorkspace.Remove(output);
                            break;
                    }
                }
                return logicWorkspace.DoneTransactionCommand(transactionId.Value);
            }
            return false;
        }
    }
}
