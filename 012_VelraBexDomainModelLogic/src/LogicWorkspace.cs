/*
 * Holds the editable logic diagram for one LogicScript (inputs, logic gates, logic outputs and
 * outputs) and compiles it into the script's logic blocks. Every edit goes through Do, which
 * pushes a command on the undo/redo stack, recounts gate columns, rebuilds the logic blocks and
 * raises WorkspaceStateChanged. Multi-step edits such as Remove and TransformTo wrap their
 * commands in a WorkspaceTransaction, so the event fires once and a TransactionCommand records how
 * many commands the step took. While auto-read data is enabled, an edit first raises
 * BeforeWorkspaceChanged and goes ahead only if a handler asks to disable auto-read. Gates sit in
 * columns by LogicGateColumnIndex and in rows by RowIndex. Each column becomes one LogicBlock
 * whose bit masks link gate outputs to signal positions in the next block, and Validate checks the
 * built result against the script's limits.
 */
namespace VelraBex.DomainModel.Logic
{
    using VelraBex.Common;
    using VelraBex.DomainModel.Logic.Abstract;
    using VelraBex.DomainModel.Logic.Abstract.LogicGates;
    using VelraBex.DomainModel.Logic.Commands;
    using VelraBex.DomainModel.Logic.Enums;
    using VelraBex.DomainModel.Logic.Exceptions;
    using VelraBex.Infrastructure.Domain.Logic;
    using VelraBex.Infrastructure.Enums;
    using VelraBex.Infrastructure.UndoRedo;
    using DataModel.G5.Logic;
    using DataModel.Logic;
    using DataModel.Matrix;
    
    using System;
    using System.Collections.Generic;
    using System.Linq;
    using VelraBex.Common.DataTypes;

    public class LogicWorkspace : ILogicWorkspace
    {
        /// <summary>
        /// Holds the key of the outer transaction and counts the commands done inside it. Do,
        /// StartTransactionCommand and DoneTransactionCommand all share this state.
        /// </summary>
        private WorkspaceTransaction workspaceTransaction = new WorkspaceTransaction();
        internal UndoRedoStack UndoRedoStack;

        /// <summary>
        /// Set only at the end of a successful constructor. BuildLogicBlocks writes timer data to
        /// the script only once this is true.
        /// </summary>
        private bool isReady;

        /// <summary>
        /// Builds the diagram from the script, then fixes the row indexes and the list order. If
        /// the builder throws a LogicException, the failure is logged, BuildWorkspaceFailed is set
        /// and construction stops early. In that case row indexes are not calculated, gates are not
        /// reordered, the undo stack is not reset and isReady stays false.
        /// </summary>
        public LogicWorkspace(LogicScript logicScript)
        {
            LogicScript = logicScript;
            UndoRedoStack = new UndoRedoStack();
            Inputs = new List<Input>();
            Outputs = new List<Output>();
            LogicOutputs = new List<LogicOutput>();
            LogicGates = new List<LogicGate>();
            try
            {
                WorkspaceBuilder.BuildWorkspace(this);
            }
            catch (LogicException logicException)
            {
                EPLogger.Current.Warn(LogPrefix.LogicWorkspace, "LogicWorkspace.LogicWorkspace Build workspace thrown LogicException ", logicException);
                BuildWorkspaceFailed = true;
                return;
            }
            
            // Row indexes must exist before ReorderLogicGates, which sorts the gate list by
            // RowIndex.
            RowIndexCalculator.CalculateRowIndexes(this);
            ReorderLogicGates();
            // Clearing the stack after building keeps the builder's own steps from being undoable.
            UndoRedoStack.Reset();
            isReady = true;
        }

        public delegate void BeforeWorkspaceChangedEventHandler(object sender, BeforeWorkspaceChanged args);

        public delegate void WorkspaceStateChangedEventHandler(object sender, WorkspaceStateChanged args);

        public bool BuildWorkspaceFailed { get; }

        public bool IsTimerModeEnabled
        {
            get { return LogicScript.IsTimerModeEnabled; }
        }

        public LogicScript LogicScript { get; }

        public bool IsWorkspaceBuilds { get; private set; }

        public bool IsAutoReadDataEnabled { get; private set; }

        public event WorkspaceStateChangedEventHandler WorkspaceStateChanged;

        public event BeforeWorkspaceChangedEventHandler BeforeWorkspaceChanged;

        /// <summary>
        /// The highest column index plus one, so gaps count. Gates in columns 0 and 2 give 3, and
        /// column 1 then becomes an empty logic block in BuildLogicBlocks.
        /// </summary>
        public int LogicGateColumnsCount
        {
            get
            {
                if (LogicGates.Any() == false)
                {
                    return 0;
                }

                return LogicGates.Max(x => x.LogicGateColumnIndex) + 1;
            }
        }

        public IList<Input> Inputs { get; }

        public IList<LogicGate> LogicGates { get; }

        public IList<LogicOutput> LogicOutputs { get; }

        public IList<Output> Outputs { get; }

        /// <summary>
        /// Sums InputSignalCount over the gates that have an input connected; gates without one add
        /// nothing.
        /// </summary>
        public int ConnectedInputSignalsCount
        {
            get
            {
                return LogicGates.Where(x => x.HasInputConnected).Sum(x => x.InputSignalCount);
            }
        }

        public int ConnectedLogicOutputsCount
        {
            get
            {
                return LogicOutputs.Count(x => x.HasLogicGateConnection && x.IsMapped);
            }
        }

        /// <summary>
        /// For example, 12 connected input signals with a LogicBitCount of 48 give 25.0. The
        /// division is done in double, so a bit count of zero yields infinity or NaN rather than an
        /// exception.
        /// </summary>
        public double InputPercentage
        {
            get { return (ConnectedInputSignalsCount * 100.0) / LogicScript.LogicBitCount; }
        }

        public double MemoryUsage
        {
            get { return LogicScript.GetMemoryUsage(); }
        }

        /// <summary>
        /// Same pattern, measured against the number of logic outputs the script offers.
        /// </summary>
        public double LogicOutputPercentage
        {
            get { return (ConnectedLogicOutputsCount * 100.0) / LogicScript.LogicOutputs.Count; }
        }

        public bool UndoEnabled
        {
            get { return UndoRedoStack.UndoCount > 0; }
        }

        public bool RedoEnabled
        {
            get { return UndoRedoStack.RedoCount > 0; }
        }

        public bool HasUnmappedElements
        {
            get { return Inputs.Any(x => x.IsMapped == false) || LogicOutputs.Any(x => x.IsMapped == false) || Outputs.Any(x => x.IsMapped == false); }
        }

        public bool HasDuplicatedInputOrOutput
        {
            get { return Inputs.Any(x => x.IsDuplicated) || Outputs.Any(x => x.IsDuplicated); }
        }

        /// <summary>
        /// All four lists must be valid. An empty workspace counts as valid, because All is true on
        /// an empty list.
        /// </summary>
        public bool IsValid
        {
            get { return Inputs.All(x => x.IsValid) && LogicOutputs.All(x => x.IsValid) && Outputs.All(x => x.IsValid) && LogicGates.All(x => x.IsValid); }
        }

        internal bool AllowedGateConnectionOnInputOfFirstGate { get; private set; }

        /// <summary>
        /// Normal, except between a StartTransactionCommand called with another context and the
        /// commit that resets it.
        /// </summary>
        internal CommandContext CommandContext { get; private set; }

        public bool IsEmpty
        {
            get { return Inputs.Any() == false && LogicGates.Any() == false && LogicOutputs.Any() == false && Outputs.Any() == false; }
        }

        /// <summary>
        /// Compares the number of mapped logic outputs with the number of distinct signal numbers
        /// among them. Mapped outputs on signals 4, 4 and 7 give 3 against 2, so the result is
        /// false. Unmapped outputs are ignored.
        /// </summary>
        public bool IsLogicOutputsUnique
        {
            get { return LogicOutputs.Count(x => x.IsMapped) == LogicOutputs.Where(x => x.IsMapped).Select(x => x.SignalNumber).Distinct().Count(); }
        }

        /// <summary>
        /// The stack step runs first, so column recounting and the logic block rebuild see the
        /// restored diagram before listeners are told.
        /// </summary>
        public void Undo()
        {
            UndoRedoStack.Undo();
            RefreshWorkspaceState();
            InvokeWorkspaceStateChanged();
        }

        public void Redo()
        {
            UndoRedoStack.Redo();
            RefreshWorkspaceState();
            InvokeWorkspaceStateChanged();
        }

        /// <summary>
        /// Runs a command if WorkspaceChangesAllowed agrees, and reports whether it did. Inside a
        /// transaction the command is counted for the later TransactionCommand, and
        /// WorkspaceStateChanged is held back until DoneTransactionCommand; outside one, the event
        /// fires at once. The diagram is refreshed after every command either way, so
        /// IsWorkspaceBuilds tracks each step.
        /// </summary>
        internal bool Do(ICommand command)
        {

            bool workspaceChangesAllowed = WorkspaceChangesAllowed();
            if (workspaceChangesAllowed)
            {
                UndoRedoStack.Do(command);
                workspaceTransaction.DoneCommand();

                RefreshWorkspaceState();

                if (workspaceTransaction.IsTransactionStarted == false)
                {
                    InvokeWorkspaceStateChanged();
                }
            }
            return workspaceChangesAllowed;
        }

        /// <summary>
        /// Row indexes are recalculated only in the normal context. During a transformation they
        /// are left as they are until the context is reset.
        /// </summary>
        private void InvokeWorkspaceStateChanged()
        {
            if (CommandContext == CommandContext.Normal)
            {
                RowIndexCalculator.CalculateRowIndexes(this);
            }

            WorkspaceStateChanged?.Invoke(this, new WorkspaceStateChanged());
        }

        /// <summary>
        /// With auto-read off, edits are always allowed. With it on, BeforeWorkspaceChanged is
        /// raised, and the edit goes ahead only when a handler sets DisableAutoRead. That same
        /// answer switches auto-read off, so later edits pass without asking. If DisableAutoRead
        /// stays false, auto-read stays on and the edit is refused.
        /// </summary>
        private bool WorkspaceChangesAllowed()
        {
            if (IsAutoReadDataEnabled == false)
            {
                return true;
            }

            BeforeWorkspaceChanged args = new BeforeWorkspaceChanged();
            {
                BeforeWorkspaceChanged?.Invoke(this, args);
                IsAutoReadDataEnabled = (args.DisableAutoRead == false);
            }

            return args.DisableAutoRead;
        }

        /// <summary>
        /// Returns null when the edit is refused, which every caller here treats as doing nothing.
        /// Otherwise it sets the context and returns a key. Only the first call made while no
        /// transaction is open gets the key that can commit. A call nested inside another
        /// transaction receives a key that DoneTransactionCommand rejects, so the outer caller
        /// commits everything.
        /// </summary>
        internal Guid? StartTransactionCommand(CommandContext commandContext = CommandContext.Normal)
        {
            if (WorkspaceChangesAllowed())
            {
                CommandContext = commandContext;
                return workspaceTransaction.StartTransaction();
            }

            return null;
        }

        /// <summary>
        /// Drops the open transaction without pushing a TransactionCommand. The next
        /// StartTransactionCommand then opens a fresh transaction instead of finding the old one
        /// still open.
        /// </summary>
        public void HandledExceptionOccured()
        {
            workspaceTransaction.ClearTransaction();
        }

        /// <summary>
        /// Commits only when the key matches the open transaction and at least one command was done
        /// in it. It then pushes a TransactionCommand built from the count of commands done so far,
        /// clears the transaction, raises WorkspaceStateChanged once for the whole step and
        /// restores the normal context. With a foreign key, or with no commands done, it returns
        /// false and changes nothing.
        /// </summary>
        internal bool DoneTransactionCommand(Guid transactionCommandKey)
        {
            if (workspaceTransaction.IsTransactionLocked(transactionCommandKey))
            {
                var transactionCommand = new TransactionCommand(workspaceTransaction.RollbackCount);
                {
                    // Going through Do means this command passes the same auto-read check and the
                    // same refresh as every other command.
                    Do(transactionCommand);
                }
                // Committing after Do keeps the transaction open while the TransactionCommand
                // runs. Do therefore holds back its own event, and the single event below covers
                // the whole step.
                workspaceTransaction.Commit();
                InvokeWorkspaceStateChanged();
                CommandContext = CommandContext.Normal;
                return true;
            }

            return false;
        }

        /// <summary>
        /// Column indexes are recounted only in the normal context, so a transformation keeps its
        /// gates' columns. The logic blocks are rebuilt in every context.
        /// </summary>
        private void RefreshWorkspaceState()
        {
            if (CommandContext == CommandContext.Normal)
            {
                RecountLogicGateIndexes();
            }

            RefreshLogicBlocks();
        }

        /// <summary>
        /// Reassigns column indexes for three kinds of gate: gates with a connected input, gates
        /// that only have outputs, and gates with no connection at all. A source gate (no inputs, a
        /// gate on its output) is skipped only when all three of these hold. An earlier-column gate
        /// shares its row. The walk from its output finds a gate with more than one connected gate
        /// input without marking that row gate. A second walk starting from the row gate reaches
        /// the row gate itself.
        /// </summary>
        private void RecountLogicGateIndexes()
        {
            // The filter is turned into a list once, before any gate's column index is reassigned
            // in the loop.
            foreach (LogicGate logicGate in LogicGates
                             .Where(x => x.HasInputConnected || (x.Inputs.Any() == false && x.Outputs.Any()) || x.HasAnyConnection == false)
                             .ToList())
            {
                if (!logicGate.Inputs.Any() && logicGate.HasLogicGateConnectedOnOutput)
                {
                    // The leftmost gate in an earlier column that shares this gate's row. Gates
                    // without a row index never match.
                    LogicGate firstRowAndColumnLogicGate = LogicGates.OrderBy(l => l.LogicGateColumnIndex).FirstOrDefault(l => l.RowIndex.HasValue && l.RowIndex == logicGate.RowIndex && logicGate != l && l.LogicGateColumnIndex < logicGate.LogicGateColumnIndex);
                    if (firstRowAndColumnLogicGate != null)
                    {
                        bool skipItem = false;
        
                        bool sameRow = false;
                        LogicGate childFoundSplit = null;
                        // The callback receives the gates reached from logicGate's output. It
                        // remembers the first one with more than one connected gate input and
                        // notes whether the row gate is met. Because of the else, the visit that
                        // records the split gate does not also set sameRow.
                        LogicGate.OutputLogicGateAction(logicGate, nextGate =>
                        {
                            if (childFoundSplit == null && nextGate.ConnectedLogicGateInputs.Count > 1)
                            {
                                childFoundSplit = nextGate;
                            }
                            else if (nextGate == firstRowAndColumnLogicGate)
                            {
                                sameRow = true;
                            }
                        });

                        if (childFoundSplit != null && sameRow == false)
                        {
                            // Reached only when a split was found and the row gate was not marked.
                            // A second walk, starting at the row gate, decides whether to skip.
                            LogicGate.OutputLogicGateAction(firstRowAndColumnLogicGate, nextGate =>
                            {
                                if (nextGate == firstRowAndColumnLogicGate)
                                {
                                    skipItem = true;
                                }
                            });
                        }
        
                        if (skipItem)
                        {
                            continue;
                        }
                    }
                }

                // Gates that are not skipped recalculate their own column index.
                logicGate.SetLogicGateColumnIndex();
            }
        }

        /// <summary>
        /// Any exception from BuildLogicBlocks, including the LogicExceptions it throws when an
        /// output cannot be linked, is swallowed here. It is recorded only as IsWorkspaceBuilds
        /// being false, which Validate reports as InternalError.
        /// </summary>
        public void RefreshLogicBlocks()
        {
            try
            {
                BuildLogicBlocks();
                IsWorkspaceBuilds = true;
            }
            catch (Exception)
            {
                IsWorkspaceBuilds = false;
            }
        }

        /// <summary>
        /// Duplicates are rejected before any command is made. Adding goes through Do, so it is
        /// undoable and may be refused while auto-read is on.
        /// </summary>
        public void Add(Input input)
        {
            if (Inputs.Contains(input))
            {
                throw new LogicException("This input element is already on the list", CompilationError.DuplicatedElement);
            }

            var command = new AddLogicItemCommand<Input>(Inputs, input, this);
            {
                Do(command);
            }
        }

        /// <summary>
        /// ItemsBuildIndex is taken from the gate's position in the list after the command has run.
        /// </summary>
        public void Add(LogicGate logicGate)
        {
            ValidateLogicGateBeforeAdd(logicGate);

            var command = new AddLogicGateCommand<LogicGate>(LogicGates, logicGate, this);
            {
                Do(command);
            }

            logicGate.ItemsBuildIndex = LogicGates.IndexOf(logicGate);
        }

        /// <summary>
        /// Adds the gate without a command, so nothing reaches the undo stack and no refresh or
        /// event happens; Setup is called directly.
        /// </summary>
        internal void BuilderAdd(LogicGate logicGate)
        {
            ValidateLogicGateBeforeAdd(logicGate);
            LogicGates.Add(logicGate);
            logicGate.Setup(this);
            logicGate.ItemsBuildIndex = LogicGates.IndexOf(logicGate);
        }

        private void ValidateLogicGateBeforeAdd(LogicGate logicGate)
        {
            if (LogicGates.Contains(logicGate))
            {
                throw new LogicException("This logic gate element is already on the list", CompilationError.DuplicatedElement);
            }
        }

        public void Add(LogicOutput logicOutput)
        {
            if (LogicOutputs.Contains(logicOutput))
            {
                throw new LogicException("This logic output element is already on the list", CompilationError.DuplicatedElement);
            }

            var command = new AddLogicItemCommand<LogicOutput>(LogicOutputs, logicOutput, this);
            {
                Do(command);
            }
        }

        public void Add(Output output)
        {
            if (Outputs.Contains(output))
            {
                throw new LogicException("This output element is already on the list", CompilationError.DuplicatedElement);
            }

            var command = new AddLogicItemCommand<Output>(Outputs, output, this);
            {
                Do(command);
            }
        }

        /// <summary>
        /// Empties every list and the script directly rather than through commands, then resets the
        /// undo stack. A clear therefore cannot be undone, and no auto-read check is made.
        /// </summary>
        public void Clear()
        {
            Inputs.Clear();
            LogicGates.Clear();
            LogicOutputs.Clear();
            Outputs.Clear();
            LogicScript.Clear();

            UndoRedoStack.Reset();
            InvokeWorkspaceStateChanged();
        }

        /// <summary>
        /// Disconnects first, then removes, all inside one transaction, so the step commits as one
        /// TransactionCommand. If the key is null because the edit was refused, nothing happens and
        /// no error is raised.
        /// </summary>
        public void Remove(Input input)
        {
            Guid? transactionCommandKey = StartTransactionCommand();
            {
                if (transactionCommandKey != null)
                {
                    if (input.HasLogicGateConnection)
                    {
                        input.Disconnect(input.LogicGate);
                    }

                    var command = new RemoveLogicItemCommand<Input>(Inputs, input, this);
                    {
                        Do(command);
                    }
                    DoneTransactionCommand(transactionCommandKey.Value);
                }
            }
        }

        /// <summary>
        /// Detaches every link before the removal command runs, in this order: downstream gates,
        /// the logic output, upstream gates, then inputs.
        /// </summary>
        public void Remove(LogicGate logicGate)
        {
            Guid? transactionCommandKey = StartTransactionCommand();
            {
                if (transactionCommandKey != null)
                {
                    if (logicGate.HasLogicGateConnectedOnOutput)
                    {
                        foreach (LogicGate logicGateOutput in logicGate.ConnectedOutputLogicGates)
                        {
                            logicGate.DisconnectOutput(logicGateOutput);
                        }
                    }

                    if (logicGate.HasLogicOutputConnected)
                    {
                        logicGate.DisconnectOutput(logicGate.ConnectedLogicOutput);
                    }

                    foreach (LogicGate logicGateInput in logicGate.ConnectedLogicGateInputs)
                    {
                        logicGate.DisconnectInput(logicGateInput);
                    }

                    foreach (Input input in logicGate.ConnectedInputs)
                    {
                        input.Disconnect(logicGate);
                    }

                    var command = new RemoveLogicGateCommand<LogicGate>(LogicGates, logicGate, this);
                    {
                        Do(command);
                    }

                    DoneTransactionCommand(transactionCommandKey.Value);
                }
            }
        }

        /// <summary>
        /// Detaches the outputs fed by this logic output first, then the gate link. Timer mode is
        /// switched off before the item itself is removed.
        /// </summary>
        public void Remove(LogicOutput logicOutput)
        {
            Guid? transactionCommandKey = StartTransactionCommand();
            {
                if (transactionCommandKey != null)
                {
                    foreach (Output output in logicOutput.ConnectedOutputs)
                    {
                        output.Disconnect(logicOutput);
                    }

                    if (logicOutput.HasLogicGateConnection)
                    {
                        logicOutput.Disconnect(logicOutput.LogicGate);
                    }

                    if (logicOutput.IsTimerModeEnabled)
                    {
                        logicOutput.DisableTimerMode();
                    }

                    var command = new RemoveLogicItemCommand<LogicOutput>(LogicOutputs, logicOutput, this);
                    {
                        Do(command);
                    }

                    DoneTransactionCommand(transactionCommandKey.Value);
                }
            }
        }

        public void Remove(Output output)
        {
            Guid? transactionCommandKey = StartTransactionCommand();
            {
                if (transactionCommandKey != null)
                {
                    if (output.HasLogicOutputConnection)
                    {
                        output.Disconnect(output.LogicOutput);
                    }

                    var command = new RemoveLogicItemCommand<Output>(Outputs, output, this);
                    {
                        Do(command);
                    }

                    DoneTransactionCommand(transactionCommandKey.Value);
                }
            }
        }
        
        /// <summary>
        /// Builds the replacement from T's constructor that takes the source gate, so T needs such
        /// a constructor or Activator throws. The transaction runs in the transformation context,
        /// which skips column recounting and row recalculation until it commits. When the edit is
        /// refused, the source gate is returned unchanged.
        /// </summary>
        public LogicGate TransformTo<T>(LogicGate source) where T : LogicGate
        {
            Guid? transactionCommandKey = StartTransactionCommand(CommandContext.TransformationCommand);
            {
                if (transactionCommandKey != null)
                {
                    var t = (T)Activator.CreateInstance(typeof(T), source);
                    var command = new TransformLogicGateCommand<LogicGate>(source, t, this);
                    {
                        Do(command);
                    }

                    DoneTransactionCommand(transactionCommandKey.Value);
                    return t;
                }
            }

            return source;
        }

        /// <summary>
        /// SingleOrDefault returns null when no gate owns the block, and throws if two gates do.
        /// </summary>
        public LogicGate FindLogicGate(FunctionBlock functionBlock)
        {
            return LogicGates.SingleOrDefault(x => x.FunctionBlock == functionBlock);
        }

        /// <summary>
        /// Matches each gate's logic output signal number against the signal's SignalNro.
        /// </summary>
        public LogicGate FindLogicGate(Signal outputSignal)
        {
            return LogicGates.SingleOrDefault(x => x.LogicOutputSignalNumber == outputSignal.SignalNro);
        }

        /// <summary>
        /// Only mapped logic outputs are compared, and the match is by the signal's DbName.
        /// </summary>
        public LogicOutput FindLogicOutput(Signal signal)
        {
            return LogicOutputs.SingleOrDefault(x => x.IsMapped && x.Signal.DbName == signal.DbName);
        }

        private IList<LogicGate> FindLogicGatesForColumn(int column)
        {
            return LogicGates.Where(x => x.LogicGateColumnIndex == column).ToList();
        }

        /// <summary>
        /// Compiles the diagram into the script in two passes. The first pass creates one logic
        /// block per column and adds each gate's function block in RowIndex order. Gates wired to a
        /// logic output get consecutive redirect numbers and a zero output mask: with such gates A
        /// and B in column 0 and C in column 1, they get 0, 1 and 2. The second pass sets invert
        /// bits for each block, and an output mask for each gate that feeds other gates.
        /// </summary>
        private void BuildLogicBlocks()
        {
            LogicScript.ClearLogicBlocks();
            LogicScript.ResetUsageCounters();

            int outputSignalNumber = 0;
            int columnCount = LogicGateColumnsCount;
            // With no gates, the script is told to produce empty logic and both loops are skipped.
            LogicScript.ProduceEmptyLogic = columnCount == 0;

            for (int column = 0; column < columnCount; column++)
            {
                LogicBlock currentLogicBlock = LogicScript.NewLogicBlock();
                // The row order here fixes each function block's position, which the second pass
                // uses as its bit index.
                foreach (LogicGate logicGate in FindLogicGatesForColumn(column).OrderBy(x => x.RowIndex))
                {
                    currentLogicBlock.AddFunctionBlock(logicGate.FunctionBlock);
                    logicGate.FunctionBlock.CanSetInfoText = logicGate.IsValidInfoText;

                    if (logicGate.HasLogicOutputConnected)
                    {
                        LogicScript.AddOutputCount(1);
                        logicGate.FunctionBlock.RedirectSignalNro = outputSignalNumber++;
                        logicGate.FunctionBlock.OutputMask = (BitMaskExtended)0;
                    }
                }
            }

            for (int column = 0; column < columnCount; column++)
            {
                LogicBlock currentLogicBlock = LogicScript.GetLogicBlock(column);

                // Grabs the next block, which may not exist
                LogicBlock nextLogicBlock = LogicScript.GetLogicBlock(column + 1);

                var functionBlocks = currentLogicBlock.FunctionBlocks;
                for (int functionBlockIndex = 0; functionBlockIndex < functionBlocks.Count; functionBlockIndex++)
                {
                    LogicGate logicGate = FindLogicGate(functionBlocks[functionBlockIndex]);
                    // The bit index is the gate's position in its block: the third function block
                    // sets bit 2 of OutputInvertMask.
                    if (logicGate.HasInvertedOutput)
                    {
                        UInt128 ulongRowMask = (UInt128)currentLogicBlock.OutputInvertMask;
                        ulongRowMask |= (UInt128)1 << functionBlockIndex;
                        currentLogicBlock.OutputInvertMask = (BitMaskExtended)ulongRowMask;
                    }

                    // A gate that feeds other gates must have a next column to feed; without one,
                    // the build fails.
                    if (logicGate.HasLogicGateConnectedOnOutput)
                    {
                        if (nextLogicBlock == null)
                        {
                            throw new LogicException("Logic script is build incorrectly", CompilationError.UncompilableLogic);
                        }

                        // Produces one signal for each input connection from this gate on each
                        // downstream gate. A gate wired twice into the same downstream gate
                        // therefore contributes two signals.
                        List<Signal> signals = logicGate.ConnectedOutputLogicGates.Select(outputLogicGate => new { outputLogicGate, connections = outputLogicGate.Inputs.Where(x => x.In == logicGate) }).SelectMany(i => i.connections, (i, connection) => LogicScriptConnectionManager.GetInputSignal(connection, i.outputLogicGate)).ToList();
                        if (signals.Count == 0)
                        {
                            throw new LogicException("Logic script is build incorrectly", CompilationError.UncompilableLogic);
                        }

                        UInt128 ulongRowMask = 0;
                        foreach (Signal signal in signals)
                        {
                            // Each signal's position among the next block's inputs becomes a bit,
                            // so positions 0 and 3 give a mask of 9. A position of -1 means the
                            // signal is not in the next block, and the build fails.
                            int signalSignalIndex = LogicScript.GetIndexForInputSignal(nextLogicBlock, signal);
                            if (signalSignalIndex == -1)
                            {
                                throw new LogicException("Logic script is build incorrectly", CompilationError.UncompilableLogic);
                            }

                            // The shift is done on UInt128, so positions up to 127 fit.
                            ulongRowMask |= (UInt128)1UL << signalSignalIndex;
                        }

                        if (ulongRowMask == 0)
                        {
                            throw new LogicException("Logic script is build incorrectly", CompilationError.UncompilableLogic);
                        }

                        logicGate.FunctionBlock.OutputMask = (BitMaskExtended)ulongRowMask;
                    }
                }
            }

            // Timer data is written only when timer mode is on and the constructor has finished.
            if (IsTimerModeEnabled && isReady)
            {
                UpdateLogicOutputTimerData();
            }
        }

        /// <summary>
        /// Clears the script's timer data, then writes one entry for each logic output in timer
        /// mode, keyed by the timer's signal number.
        /// </summary>
        private void UpdateLogicOutputTimerData()
        {
            LogicScript.ClearLogicOutputTimerData();

            foreach (LogicOutputTimer logicOutputTimer in LogicOutputs.Where(x => x.IsTimerModeEnabled).Select(x => x.LogicOutputTimer))
            {
                LogicScript.SetLogicOutputTimerData(logicOutputTimer.SignalNumber, logicOutputTimer.T1, logicOutputTimer.T2, logicOutputTimer.TimerMode);
            }
        }

        /// <summary>
        /// Collects every problem found rather than stopping at the first one.
        /// </summary>
        public ValidationResult Validate()
        {
            var result = new ValidationResult();

            if (HasUnmappedElements)
            {
                result.Errors.Add(CompilationError.UnmappedElements);
            }

            if (IsLogicOutputsUnique == false)
            {
                result.Errors.Add(CompilationError.MultiUseOfOutput);
            }

            if (HasDuplicatedInputOrOutput)
            {
                result.Errors.Add(CompilationError.DuplicatedElement);
            }

            if (this.IsWorkspaceBuilds == false)
            {
                result.Errors.Add(CompilationError.InternalError);
            }

            if (this.LogicGateColumnsCount > LogicScript.MAX_MAJOR_ORDER)
            {
                result.Errors.Add(CompilationError.TooBigMajorOrder);
            }

            // Checked column by column, so TooBigMinorOrder is added once for each column that
            // holds more gates than MaxMinorOrder.
            for (int i = 0; i < this.LogicGateColumnsCount; i++)
            {
                if (LogicGates.Count(x => x.LogicGateColumnIndex == i) > LogicScript.MaxMinorOrder)
                {
                    result.Errors.Add(CompilationError.TooBigMinorOrder);
                }
            }

            // InvalidWorkspace is only a fallback for when no earlier check has reported an error.
            // The two count checks below are added regardless.
            if (IsValid == false && result.Errors.Any() == false)
            {
                result.Errors.Add(CompilationError.InvalidWorkspace);
            }

            if (ConnectedInputSignalsCount > LogicScript.LogicBitCount)
            {
                result.Errors.Add(CompilationError.InputSignalMaxCountReached);
            }

            if (ConnectedLogicOutputsCount > LogicScript.LogicOutputs.Count)
            {
                result.Errors.Add(CompilationError.LogicOutputMaxCountReached);
            }

            return result;
        }

        public void AllowGateConnectionOnInputOfFirstGate()
        {
            AllowedGateConnectionOnInputOfFirstGate = true;
        }

        internal void DisallowGateConnectionOnInputOfFirstGate()
        {
            AllowedGateConnectionOnInputOfFirstGate = false;
        }

        /// <summary>
        /// Tracks one open transaction at a time: a started flag, the key of the caller that opened
        /// it, and how many commands Do has run since.
        /// </summary>
        private class WorkspaceTransaction
        {
            private bool transactionCommandStarted;
            private Guid? transactionCommandKey;

            public int RollbackCount { get; private set; }

            /// <summary>
            /// Always returns a new key, but stores it only when no transaction is open. A nested
            /// call gets a key that never matches, and the count is not reset for it.
            /// </summary>
            public Guid StartTransaction()
            {
                Guid transactionCommandKey = Guid.NewGuid();
                {
                    if (transactionCommandStarted == false)
                    {
                        RollbackCount = 0;
                        transactionCommandStarted = true;
                        this.transactionCommandKey = transactionCommandKey;
                    }
                }
                return transactionCommandKey;
            }

            internal bool IsTransactionStarted
            {
                get { return transactionCommandStarted; }
            }

            /// <summary>
            /// True only for the stored key, and only after at least one command was done. An empty
            /// transaction therefore cannot be committed and stays open until ClearTransaction.
            /// </summary>
            public bool IsTransactionLocked(Guid transactionCommandKey)
            {
                if (RollbackCount > 0 && transactionCommandStarted)
                {
                    return this.transactionCommandKey == transactionCommandKey;
                }

                return false;
            }

            public void Commit()
            {
                ClearTransaction();
            }

            /// <summary>
            /// Commands done outside a transaction are not counted.
            /// </summary>
            public void DoneCommand()
            {
                if (transactionCommandStarted)
                {
                    RollbackCount++;
                }
            }

            public void ClearTransaction()
            {
                transactionCommandStarted = false;
                RollbackCount = 0;
                transactionCommandKey = null;
            }
        }
        
        /// <summary>
        /// Sorts the gate list by RowIndex and moves each misplaced gate to its sorted slot,
        /// setting that slot as its ItemsBuildIndex. OrderBy is stable and puts gates without a row
        /// index first. Only moved gates get a new ItemsBuildIndex.
        /// </summary>
        private void ReorderLogicGates()
        {
            LogicGate[] orderedLogicGates = LogicGates.OrderBy(x => x.RowIndex).ToArray();
            for (int i = 0; i < orderedLogicGates.Length; i++)
            {
                LogicGate logicGate = orderedLogicGates[i];
                if (LogicGates.IndexOf(logicGate) != i)
                {
                    LogicGates.Remove(logicGate);
                    LogicGates.Insert(i, logicGate);
                    logicGate.ItemsBuildIndex = i;
                }
            }
        }

        /// <summary>
        /// Turning auto-read on here means later edits must pass the BeforeWorkspaceChanged check.
        /// A first entry with the prefix tested below sends the data to UpdateActiveSignals.
        /// Anything else, including an empty array, goes to UpdateLogicGatesMatrixState.
        /// </summary>
        public void UpdateAutoReadData(string[] data)
        {
            IsAutoReadDataEnabled = true;
            if (data.Any() && data[0].StartsWith("OMC_"))
            {
                MatrixStateParser.UpdateActiveSignals(this, data);
            }
            else
            {
                MatrixStateParser.UpdateLogicGatesMatrixState(this, data);
            }
        }

        /// <summary>
        /// Turns auto-read off, marks every input, logic output and output as inactive, and clears
        /// each gate's matrix data.
        /// </summary>
        public void ClearAutoReadData()
        {
            IsAutoReadDataEnabled = false;

            DeactivateSignals(Inputs);
            // Overload resolution picks the LogicOutput version, which also deactivates the timers
            // of outputs in timer mode.
            DeactivateSignals(LogicOutputs);
            DeactivateSignals(Outputs);
            
            foreach (var logicGate in LogicGates)
            {
                logicGate.ClearMatrixData();
            }
        }

        private static void DeactivateSignals(IEnumerable<SignalSupportedLogicItem> signalSupportedLogicItems)
        {
            foreach (var signalSupportedLogicItem in signalSupportedLogicItems)
            {
                signalSupportedLogicItem.SetAsUnActiveSignal();
            }
        }

        private static void DeactivateSignals(IEnumerable<LogicOutput> logicOutputs)
        {
            foreach (var logicOutput in logicOutputs)
            {
                logicOutput.SetAsUnActiveSignal();
                if (logicOutput.IsTimerModeEnabled)
                {
                    logicOutput.LogicOutputTimer.Deactivate();
                }
            }
        }

        /// <summary>
        /// Returns the timer of the first logic output whose timer has this signal number, or null
        /// if none does.
        /// </summary>
        public LogicOutputTimer GetLogicOutputTimer(int signalNumber)
        {
            return LogicOutputs.Where(x => x.LogicOutputTimer != null && x.LogicOutputTimer.SignalNumber == signalNumber).Select(t => t.LogicOutputTimer).FirstOrDefault();
        }
    }
}
