/*
 * Models one logic gate in an editable logic diagram, backed by a FunctionBlock record that is
 * added to or removed from the workspace's logic script. Connections to Input elements, to other
 * gates and to a single LogicOutput are checked before the base class stores them. The checks
 * reject loops, mixed output kinds and out-of-order columns. LogicGateColumnIndex is derived from
 * the gates feeding this one, and SetLogicGateColumnIndex pushes a recount down the output chain;
 * IncludeInRecount lets a gate keep an index assigned by hand. Row indexes flow from first-column
 * gates to their inputs and logic output. Static helpers walk the gate graph upstream, downstream
 * or both.
 */
namespace VelraBex.DomainModel.Logic.Abstract.LogicGates
{
    using DataModel.Logic;
    using DataModel.Matrix;
    using VelraBex.DomainModel.Logic.Commands;
    using Exceptions;
    using VelraBex.DomainModel.Logic.Connection;
    using VelraBex.DomainModel.Logic.Enums;
    using VelraBex.Infrastructure.Domain.Logic;
    using VelraBex.Infrastructure.Enums.Logic;
    using System;
    using System.Collections.Generic;
    using System.Linq;

    public abstract class LogicGate : LogicItem, ILogicGate
    {
        /// <summary>
        /// Data-model record behind the gate. The property getters below read it directly, and the
        /// Set* methods change it only through workspace commands.
        /// </summary>
        internal FunctionBlock FunctionBlock;

        /// <summary>
        /// Backing field that SetupGate and BuilderSetLogicGateColumnIndex write directly,
        /// bypassing the private setter.
        /// </summary>
        private int logicGateColumnIndex;        

        /// <summary>
        /// When false, SetLogicGateColumnIndex leaves this gate's column unchanged unless that
        /// column is 0. ConnectInput and ConnectOutput clear it after assigning a column by hand.
        /// </summary>
        public bool IncludeInRecount { get; set; } = true;

        public abstract LogicGateType GateType { get; }

        /// <summary>
        /// Stores the values read by HasActiveSignal and the RealTime delay properties;
        /// ClearMatrixData resets all three.
        /// </summary>
        internal void SetMatrixData(bool hasInputActive, int delay, bool hasOutputActive)
        {
            HasInputActive = hasInputActive;
            LMatrixDelay = delay;
            HasOutputActive = hasOutputActive;
        }

        public abstract IDictionary<string, int> InputTypes { get; }

        public abstract void ConnectInput(Input input, int connectionIndex);

        public abstract void ConnectInput(LogicGate logicGate, int connectionIndex);

        public abstract int GetConnectionIndex(Input input);

        public abstract int GetConnectionIndex(LogicGate input);

        public abstract int GetConnectionIndex(IConnection connection);

        public int LMatrixDelay { get; private set; }

        public bool HasOutputActive { get; private set; }

        public bool HasInputActive { get; private set; }

        public bool HasActiveSignal => HasInputActive || HasOutputActive;

        /// <summary>
        /// Stays null until SetBlockIndex is called.
        /// </summary>
        public int? BlockIndex { get; private set; }

        /// <summary>
        /// Example: with HasInputActive true and a delay of 5 this yields 5, and with a delay of 0
        /// it yields null. RealTimeOffDelay applies the same rule to the output flag, so both can
        /// be non-null at once.
        /// </summary>
        public int? RealTimeOnDelay => HasInputActive && LMatrixDelay > 0 ? LMatrixDelay : default(int?);

        public int? RealTimeOffDelay => HasOutputActive && LMatrixDelay > 0 ? LMatrixDelay : default(int?);

        /// <summary>
        /// True for every SingleTypeInputLogicGate subclass, whatever its gate type.
        /// </summary>
        public bool HasSingleInput => this is SingleTypeInputLogicGate;

        /// <summary>
        /// Requires at least one connection on each side, plus a column below the script's
        /// MAX_MAJOR_ORDER.
        /// </summary>
        public override bool IsValid => Inputs.Any() &&
                               Outputs.Any() &&
                               this.LogicGateColumnIndex < LogicScript.MAX_MAJOR_ORDER;

        public int LogicGateColumnIndex
        {
            get => logicGateColumnIndex;
            private set
            {
                if (value != logicGateColumnIndex)
                {
                    logicGateColumnIndex = value;
                }
            }
        }

        /// <summary>
        /// Only gate-to-gate links count here; connections to Input elements or LogicOutput
        /// elements are ignored.
        /// </summary>
        public bool HasAnyLogicGateConnection
        {
            get => Inputs.Any(x => x.In is LogicGate) || Outputs.Any(x => x.Out is LogicGate);
        }

        /// <summary>
        /// Uses the given FunctionBlock as is and skips Setup, so UIObject and CanSetInfoText are
        /// not assigned by this constructor.
        /// </summary>
        protected LogicGate(FunctionBlock functionBlock) => this.FunctionBlock = functionBlock;

        protected LogicGate()
        {
            // GateType is abstract and is read here, during base construction, before the derived
            // constructor body has run. Overrides must therefore not depend on state set in that
            // body. HasSignalOutput starts false to match the empty Outputs.
            FunctionBlock = new FunctionBlock { Type = GateType, HasSignalOutput = false };
            Setup();
        }

        /// <summary>
        /// Runs the parameterless constructor first, so the copy gets a fresh FunctionBlock. It
        /// then joins the source gate's workspace and copies its layout settings. Connections are
        /// not copied.
        /// </summary>
        protected LogicGate(LogicGate logicGate) : this()
        {
            Setup(logicGate.LogicWorkspace);
            SetupGate(logicGate);
        }

        /// <summary>
        /// Of the FunctionBlock settings, only the inverted-output flag is copied; delays and info
        /// text are not. The initial point is copied only when both coordinates have values.
        /// </summary>
        protected void SetupGate(LogicGate logicGate)
        {
            this.FunctionBlock.InvertedOutput = logicGate.HasInvertedOutput;
            this.logicGateColumnIndex = logicGate.LogicGateColumnIndex;
            this.RowIndex = logicGate.RowIndex;
            this.IncludeInRecount = logicGate.IncludeInRecount;
            if (logicGate.InitialPositionX.HasValue && logicGate.InitialPositionY.HasValue)
            {
                this.SetInitPoint(logicGate.InitialPositionX.Value, logicGate.InitialPositionY.Value);
            }
        }

        public new IList<IConnection> Inputs => base.Inputs;

        /// <summary>
        /// Acts only when includedInRecount is false: it restores the given column and pins the
        /// gate. A true argument leaves everything unchanged.
        /// </summary>
        internal void SetLogicGateColumnIndex(bool includedInRecount, int OldColumnIndex)
        {
            if (!includedInRecount)
            {
                IncludeInRecount = false;
                LogicGateColumnIndex = OldColumnIndex;
            }
        }

        public new IList<IConnection> Outputs => base.Outputs;

        /// <summary>
        /// Needs both a stored output and FunctionBlock.HasSignalOutput, which
        /// SetFunctionBlockOutput keeps in step with Outputs.
        /// </summary>
        public bool HasOutputConnected => base.Outputs.Any() && FunctionBlock.HasSignalOutput;

        /// <summary>
        /// Counts Input elements only, not feeding gates.
        /// </summary>
        public bool HasInputConnected => base.Inputs.Any(x => x.In is Input);

        public bool HasAnyConnection => Inputs.Any() || Outputs.Any();

        /// <summary>
        /// Sorted by connection Index, then by OrderNumber, with a null OrderNumber placed last via
        /// int.MaxValue. This order sets the in-row slot each input receives in
        /// SetInputsInRowIndexes.
        /// </summary>
        public IList<Input> ConnectedInputs =>
            base.Inputs.Where(x => x.In is Input).OrderBy(x => x.Index).ThenBy(i => i.In.OrderNumber ?? int.MaxValue).Select(x => x.In as Input)
                .ToList();

        /// <summary>
        /// Re-sorts the row-ordered gate connections by Index and build index. Because LINQ OrderBy
        /// is stable, ties keep the row order of InputLogicGatesConnections.
        /// </summary>
        public IList<LogicGate> ConnectedLogicGateInputs => InputLogicGatesConnections
            .OrderBy(x => x.Index)
            .ThenBy(x => x.In.ItemsBuildIndex)
            .Select(x => x.In as LogicGate)
            .ToList();

        public IEnumerable<IConnection> InputLogicGatesConnections => base.Inputs
                                   .OrderBy(x => x.In.RowIndex)
                                   .ThenBy(i => i.In.InRowIndex)
                                   .ThenBy(x => x.In.ItemsBuildIndex)
                                   .Where(x => x.In is LogicGate);

        public IList<ILogicItem> ConnectedOutputs =>
            base.Outputs.Select(x => x.Out).ToList();

        public bool HasLogicGateConnectedOnOutput => ConnectedOutputLogicGates.Any();

        public IEnumerable<IConnection> OutputLogicGatesConnections => base.Outputs
            .Where(x => x.Out is LogicGate)
            .OrderBy(x => x.Out.ItemsBuildIndex);

        public IList<LogicGate> ConnectedOutputLogicGates => OutputLogicGatesConnections
            .Select(x => x.Out as LogicGate)
            .ToList();

        public bool HasLogicOutputConnected => ConnectedLogicOutput != null;

        /// <summary>
        /// Null when no output is a LogicOutput.
        /// </summary>
        public LogicOutput ConnectedLogicOutput => ConnectedOutputs.FirstOrDefault(x => x is LogicOutput) as LogicOutput;

        public Signal OutputSignal => FunctionBlock.GetOutputSignal();

        public bool HasInvertedOutput => FunctionBlock.InvertedOutput;

        /// <summary>
        /// A gate with no connections, or with only Input elements and output gates at column 1 or
        /// less, counts as first. With a feeding gate, Inputs is non-empty and the result is false.
        /// With an output gate above column 1, the gate counts as first only if it has no inputs at
        /// all.
        /// </summary>
        public bool IsFirstLogicGateElement
        {
            get
            {
                if (ConnectedLogicGateInputs.Any() ||
                    (this.HasLogicGateConnectedOnOutput &&
                     this.ConnectedOutputLogicGates.Select(x => x.LogicGateColumnIndex).ToArray().Max() > 1))
                {
                    return !Inputs.Any();
                }

                return true;
            }
        }

        public bool IsLastLogicGateElement => !HasLogicGateConnectedOnOutput || HasLogicOutputConnected;

        /// <summary>
        /// Setup copies this into FunctionBlock.CanSetInfoText only once, at construction.
        /// </summary>
        public bool IsValidInfoText => IsFirstLogicGateElement;

        /// <summary>
        /// Whitespace-only text is reported as null, so HasInfoText is false for it.
        /// </summary>
        public string InfoText => !string.IsNullOrWhiteSpace(FunctionBlock.InfoText) ? FunctionBlock.InfoText : null;

        public bool HasInfoText => !string.IsNullOrEmpty(InfoText);

        public int OnDelay => FunctionBlock.DelayON;

        public int OffDelay => FunctionBlock.DelayOFF;

        public int InputSignalCount => FunctionBlock.InputSignalNumber;

        public int LogicOutputSignalNumber => FunctionBlock.OutputSignalNro;

        /// <summary>
        /// A gate drives either one logic output or other gates, never both; these three flags
        /// express that rule to callers.
        /// </summary>
        public bool CanConnectLogicOutput => !HasLogicOutputConnected && !HasLogicGateConnectedOnOutput;

        public bool CanConnectLogicGateOnInput => !HasInputConnected;

        public bool CanConnectLogicGateOnOutput => !HasLogicOutputConnected;

        /// <summary>
        /// Runs while the gate has no connections, so IsValidInfoText is true at this point.
        /// </summary>
        private void Setup()
        {
            FunctionBlock.UIObject = this;
            FunctionBlock.CanSetInfoText = IsValidInfoText;
        }

        /// <summary>
        /// Example: feeding gates at columns 0 and 2 give 3, and no feeding gates give 0.
        /// </summary>
        private int CountLogicGateColumnIndex()
        {
            if (ConnectedLogicGateInputs.Any())
            {
                return 1 + ConnectedLogicGateInputs
                    .OrderByDescending(x => x.LogicGateColumnIndex).First().LogicGateColumnIndex;
            }

            return 0;
        }

        /// <summary>
        /// Recomputes this gate's column and then recurses into each output gate after forcing its
        /// IncludeInRecount to true. The recursion has no visited set, so it depends on the loop
        /// checks in ValidateLoopedConnection.
        /// </summary>
        public void SetLogicGateColumnIndex()
        {
            if (IncludeInRecount)
            {
                var old = logicGateColumnIndex;

                LogicGateColumnIndex = CountLogicGateColumnIndex();
                
                // A gate leaving column 0 no longer maps input rows. Its row index and those of
                // all downstream gates are cleared, to be set again later.
                if (old == 0 && old != logicGateColumnIndex)
                {
                    ClearOutputLogicGateRowIndex(this);
                }

                foreach (var connectedOutputLogicGate in this.ConnectedOutputLogicGates)
                {
                    connectedOutputLogicGate.IncludeInRecount = true;
                    connectedOutputLogicGate.SetLogicGateColumnIndex();
                }
            }
            else if (LogicGateColumnIndex == 0)
            {
                this.IncludeInRecount = true;
                this.SetLogicGateColumnIndex();
            }
        }

        /// <summary>
        /// Sets the column without touching IncludeInRecount or triggering a recount.
        /// </summary>
        internal void BuilderSetLogicGateColumnIndex(int index)
        {
            this.logicGateColumnIndex = index;
        }

        /// <summary>
        /// Selects connections whose runtime type is exactly TOld; subclasses of TOld are not
        /// matched. ToList gives a copy that the other overload can consume while it edits the live
        /// collection.
        /// </summary>
        protected void TransformInputConnections<TOld, TNew>(LogicGate logicGate) where TOld : Abstract.Connection where TNew : Abstract.Connection
        {
            TransformInputConnections<TNew>(
                logicGate,
                logicGate.Inputs.Where(x => x.GetType() == typeof(TOld)).ToList());
        }

        /// <summary>
        /// Removes each old connection from both ends and recreates it as TNew on this gate. It can
        /// convert this gate's own inputs, or move the inputs of another gate onto this one.
        /// Duplicates collapse: two old connections from the same source produce one new
        /// connection.
        /// </summary>
        protected void TransformInputConnections<TNew>(LogicGate logicGate, IList<IConnection> oldConnections)
            where TNew : IConnection
        {
            // The list is consumed by always taking and removing its first entry, so it must not
            // be the live Inputs collection.
            while (oldConnections.Any())
            {
                var connection = oldConnections.First();
                var input = connection.In as LogicItem;
                input.RemoveOutputConnection(connection);
                logicGate.Inputs.Remove(connection);
                oldConnections.Remove(connection);
                if (!InputConnectionExists<TNew>(input))
                {
                    AddInputConnection<TNew>(input, true);
                }
            }
        }

        /// <summary>
        /// Two sources count as the same if they are one object, or if both are signal-supported
        /// and share the same Signal instance.
        /// </summary>
        private bool InputConnectionExists<TNew>(LogicItem input) where TNew : IConnection
        {
            var inputsCollections = Inputs.Where(x => x is TNew).ToList();
            foreach (var inItem in inputsCollections)
            {
                if (ReferenceEquals(inItem.In, input)) return true;

                if (input is SignalSupportedLogicItem inputSignalItem &&
                    inItem.In is SignalSupportedLogicItem signalItemIn &&
                    ReferenceEquals(inputSignalItem.Signal, signalItemIn.Signal))
                    return true;
            }

            return false;
        }

        /// <summary>
        /// Moves every output of the given gate onto this gate. A downstream gate is reattached at
        /// the input slot it used before, and a LogicOutput is reconnected directly. The loop runs
        /// while the given gate still has outputs, so each pass must take the current connection
        /// out of it.
        /// </summary>
        protected void ChangeOutputConnection(LogicGate logicGate)
        {
            while (logicGate.Outputs.Any())
            {
                var connection = logicGate.Outputs.First();
                var output = connection.Out as LogicItem;

                // Non-gate outputs have no slot, so they keep 0.
                var inputIndex = 0;
                if (output is LogicGate stLogicGate)
                {
                    inputIndex = stLogicGate.GetConnectionIndex(logicGate);
                }

                output.RemoveInputConnection(connection);

                switch (output)
                {
                    case LogicGate logicGateOutput:
                        // Sets the workspace flag so the user-interaction column checks in
                        // ConnectInput are skipped for this one reconnection; ConnectInput clears
                        // it again.
                        LogicWorkspace.AllowGateConnectionOnInputOfFirstGate();
                        logicGateOutput.ConnectInput(this, inputIndex);
                        break;
                    case LogicOutput logicOutput:
                        logicOutput.Connect(this);
                        break;
                    default:
                        // Only gates and logic outputs can be outputs; any other item type throws.
                        throw new NotSupportedException();
                }
            }
        }

        /// <summary>
        /// Only a differing value issues a ChangePropertyCommand, so setting the current delay does
        /// nothing. The command receives the FunctionBlock and the property name as a string. The
        /// other three setters follow the same pattern.
        /// </summary>
        public void SetOnDelay(int delay)
        {
            if (this.FunctionBlock.DelayON != delay)
            {
                this.LogicWorkspace.Do(new ChangePropertyCommand<LogicGate>(this, "DelayON", delay, FunctionBlock));
            }
        }

        public void SetOffDelay(int delay)
        {
            if (this.FunctionBlock.DelayOFF != delay)
            {
                this.LogicWorkspace.Do(new ChangePropertyCommand<LogicGate>(this, "DelayOFF", delay, FunctionBlock));
            }
        }

        public void SetInfoText(string infoText)
        {
            if (this.FunctionBlock.InfoText != infoText)
            {
                this.LogicWorkspace.Do(new ChangePropertyCommand<LogicGate>(this, "InfoText", infoText, FunctionBlock));
            }
        }

        public void SetInvertedOutput(bool isInverted)
        {
            if (this.FunctionBlock.InvertedOutput != isInverted)
            {
                this.LogicWorkspace.Do(new ChangePropertyCommand<LogicGate>(this, "InvertedOutput", isInverted, FunctionBlock));
            }
        }

        /// <summary>
        /// After storing the connection, input in-row slots are refreshed so the new input gets its
        /// position in ConnectedInputs order.
        /// </summary>
        protected void ConnectInput<T>(Input input, bool isUserInteractionConnection = true) where T : IConnection
        {
            ValidateInputConnection<T>(input);
            AddInputConnection<T>(input, isUserInteractionConnection);
            RefreshInputsInRowIndexes();
        }

        /// <summary>
        /// Throws only when the input has no gate connection at all; it does not check which gate
        /// that connection belongs to.
        /// </summary>
        public virtual void DisconnectInput(Input input)
        {
            if (!input.HasLogicGateConnection)
                throw new LogicException("The input element has no connection",
                    CompilationError.InvalidConnection);

            RemoveInputConnection(input);
        }

        /// <summary>
        /// The argument is the gate that feeds this gate's input. The source must not already drive
        /// a logic output, and this gate must not already hold Input elements. The three column
        /// checks run only for user connections, when the workspace flag is not set. The loop check
        /// always runs.
        /// </summary>
        protected virtual void ConnectInput<T>(LogicGate logicGate, bool isUserInteractionConnection = true) where T : IConnection
        {
            ValidateAlreadyLogicOutputConnected(logicGate);
            ValidateAlreadyInputConnected();
            if (isUserInteractionConnection && !LogicWorkspace.AllowedGateConnectionOnInputOfFirstGate)
            {
                ValidatePreviousLogicBlockConnection(this, logicGate);
                ValidateIntermediateLogicGateSuggestion(logicGate);
                ValidateCanConnectLogicGateOnInput(logicGate);
            }
            ValidateLoopedConnection<T>(logicGate);
            /*
             * I can have a gate with no connections at all for instance:
             * 4x AND -> OR -> OUTPUT
             * In this case as there isn't any connection to the first of AND gates, their LogicGateColumnIndex value isn't taken into account when counting LogicGateColumnIndex value.
             * Then, when i will try to perform a connection to AND gate i need to take AND gate LogicGateColumnIndex = 0, but not those of 2,3,4.
             * In this situation i need when do not need to perform re-count for the first free gate.
             * When it will be connected then re-count will be performed.
            */
            if (!HasAnyConnection && !logicGate.IncludeInRecount)
            {
                // Example: an unconnected gate fed by a pinned source at column 2 becomes column 3
                // and is pinned as well.
                LogicGateColumnIndex = logicGate.LogicGateColumnIndex + 1;
                IncludeInRecount = false;
            }
            /*
             * If logic gate has NO connections from left side but only on output then we need to decrement input logic gate LogicGateColumnIndex
             * for example:
             * IN* -> OR -> AND -> OR -> OUT - in this case AND will have LogicGateColumnIndex = 1
             * Now let's add one more OR gate connected to AND gate input - result will be:
             * OR -> AND -> OR -> OUT. In that case first OR without input connections also changes it`s LogicGateColumnIndex as well
             * When we will perform a save, the "IN*" input will be removed.
             * First OR LogicGateColumnIndex will remain 1 and we need to decrement it to set it to 0,
             * in other case build will fail, as it will processed as standalone logic that is invalid case
             */
            else if (!logicGate.Inputs.Any() &&
                     (!LogicWorkspace.AllowedGateConnectionOnInputOfFirstGate || !logicGate.HasAnyConnection))
            {
                // Example: if this gate is at column 0, the result is -1, so the source is clamped
                // to 0 and pinned.
                var logicGateColumnIndex = LogicGateColumnIndex - 1;
                logicGate.LogicGateColumnIndex =
                    logicGateColumnIndex >= 0
                        ? logicGateColumnIndex
                        : 0;
                logicGate.IncludeInRecount = false;
            }

            // The flag is cleared before storing the connection, so an allowance covers a single
            // connection.
            LogicWorkspace.DisallowGateConnectionOnInputOfFirstGate();
            AddInputConnection<T>(logicGate, isUserInteractionConnection);
        }

        /// <summary>
        /// Passes when the source is past column 0 and this gate has an output, or when this gate
        /// has no output at all. It throws only when this gate sits at column 0 and already has an
        /// output.
        /// </summary>
        private void ValidateCanConnectLogicGateOnInput(LogicGate logicGate)
        {
            //Validate OR connected to AND validation rule
            if (logicGate.LogicGateColumnIndex > 0 && HasOutputConnected)
            {
                //This connection is allowed.
                return;
            }

            if (LogicGateColumnIndex - 1 < 0 && HasOutputConnected)
            {
                throw new InvalidUsageOfDomainModelException("If you want to add gate before zero gate index use service method " +
                                                             "ConnectGateOnInputWithIntermediateGatesAdding");
            }
        }

        /// <summary>
        /// Gates fed by Input elements must stay first gates, so they cannot also take a gate on
        /// their input.
        /// </summary>
        private void ValidateAlreadyInputConnected()
        {
            if (HasInputConnected)
                throw new LogicException(
                    "Logic gate output can't be connected into logic gate input from previous logic block",
                    CompilationError.ConnectionExists);
        }

        /// <summary>
        /// Example: a target at column 2 fed by a source at column 2 throws, while a source at
        /// column 1 passes. A target at column 0 always passes.
        /// </summary>
        private static void ValidatePreviousLogicBlockConnection(LogicGate logicGate1, LogicGate logicGate2)
        {
            if (logicGate1.LogicGateColumnIndex > 0 && logicGate1.LogicGateColumnIndex <= logicGate2.LogicGateColumnIndex)
                throw new LogicException(
                    "Logic gate output can't be connected into logic gate input from previous logic block",
                    CompilationError.InvalidConnection);
        }

        private static void ValidateAlreadyLogicOutputConnected(LogicGate logicGate)
        {
            if (logicGate.HasLogicOutputConnected)
                throw new LogicException("Logic gate has already logic output connected",
                    CompilationError.OnlyOneConnectionLogicOutput);
        }

        /// <summary>
        /// Skips the check for isolated or zero-column cases. Otherwise both columns are recounted
        /// from current inputs rather than read from stored values. Example: recounts of 3 and 1
        /// differ by 2 and throw, which suggests adding an intermediate gate.
        /// </summary>
        protected void ValidateIntermediateLogicGateSuggestion(LogicGate logicGate)
        {
            if (
                (!logicGate.HasAnyLogicGateConnection && !logicGate.ConnectedInputs.Any()) ||
                this.LogicGateColumnIndex == 0 ||
                (!this.HasAnyLogicGateConnection && !logicGate.ConnectedLogicGateInputs.Any() || !this.HasAnyConnection))
            {
                return;
            }

            var thisColumnIndex = CountLogicGateColumnIndex();
            var logicGateColumnIndex = logicGate.CountLogicGateColumnIndex();

            if (Math.Abs(thisColumnIndex - logicGateColumnIndex) > 1)
                throw new SuggestIntermediateLogicGateException(
                    "Difference for the LogicGateColumnIndex field for logic gates is too big. Only connections that differ by 1 are supported");
        }

        public virtual void DisconnectInput(LogicGate logicGate)
        {
            RemoveInputConnection(logicGate);
        }

        /// <summary>
        /// Here this gate is the source. If it is pinned, the target gets this column plus 1 and is
        /// pinned too; for example, a source at 1 gives a target at 2.
        /// </summary>
        public virtual void ConnectOutput(SingleTypeInputLogicGate logicGate)
        {
            ValidateAlreadyLogicOutputConnected(this);
            ValidateIntermediateLogicGateSuggestion(logicGate);
            ValidateLoopedConnection<NormalConnection>(logicGate);
            if (!IncludeInRecount)
            {
                logicGate.LogicGateColumnIndex = LogicGateColumnIndex + 1;
                logicGate.IncludeInRecount = false;
            }
            ConnectOutput(logicGate, true);
        }

        /// <summary>
        /// Builder path: same checks, but no column pinning, and the connection is stored as
        /// non-user.
        /// </summary>
        internal void BuilderConnectOutput(SingleTypeInputLogicGate logicGate)
        {
            ValidateAlreadyLogicOutputConnected(this);
            ValidateIntermediateLogicGateSuggestion(logicGate);
            ValidateLoopedConnection<NormalConnection>(logicGate);
            ConnectOutput(logicGate, false);
        }

        /// <summary>
        /// Refreshes HasSignalOutput so HasOutputConnected reflects the removal.
        /// </summary>
        public virtual void DisconnectOutput(LogicGate logicGate)
        {
            RemoveOutputConnection(logicGate);
            SetFunctionBlockOutput();
        }

        public virtual void ConnectOutput(LogicOutput logicOutput)
        {
            ValidateBeforeConnectLogicOutput(logicOutput);
            ConnectOutput(logicOutput, true);
        }

        internal void BuilderConnectOutput(LogicOutput logicOutput)
        {
            ValidateBeforeConnectLogicOutput(logicOutput);
            ConnectOutput(logicOutput, false);
        }

        /// <summary>
        /// Enforces three rules: the logic output is free, this gate has no logic output yet, and
        /// it drives no gate.
        /// </summary>
        private void ValidateBeforeConnectLogicOutput(LogicOutput logicOutput)
        {
            if (logicOutput.HasLogicGateConnection)
                throw new LogicException("The logic output element already has a connection",
                    CompilationError.OnlyOneConnectionLogicOutput);

            if (HasLogicOutputConnected)
                throw new LogicException("The logic gate element can have only one logic output connected",
                    CompilationError.OnlyOneConnectionLogicOutput);

            if (this.HasLogicGateConnectedOnOutput)
                throw new LogicException(
                    "The logic gate cannot be connected to a logic output and a logic gate simultaneously",
                    CompilationError.OnlyOneConnectionLogicOutput);
        }

        /// <summary>
        /// Throws when the logic output has no gate connection at all.
        /// </summary>
        public virtual void DisconnectOutput(LogicOutput logicOutput)
        {
            if (!logicOutput.HasLogicGateConnection)
                throw new LogicException("The logic output element has no connection",
                    CompilationError.InvalidConnection);

            RemoveOutputConnection(logicOutput);
        }

        /// <summary>
        /// Only column-0 gates assign rows to their inputs. The logic output always receives the
        /// same row and in-row index. A gate without connections keeps its previous RowIndex.
        /// </summary>
        public override void SetRowIndex(int rowIndex, int inRowIndex = 0)
        {
            //Input row indexes are set only for first logic gates,
            //signals of the next gates are mapped automatically
            if (LogicGateColumnIndex == 0)
                SetInputsInRowIndexes(rowIndex);

            if (HasLogicOutputConnected)
                this.ConnectedLogicOutput.SetRowIndex(rowIndex, inRowIndex);

            /*
             * If logic gate has no output or input connections then assigning of the row index field that is used in visualization is not required
             */
            if (!HasAnyConnection) return;

            base.SetRowIndex(rowIndex, inRowIndex);
        }

        /// <summary>
        /// Does nothing while RowIndex is null.
        /// </summary>
        internal void RefreshInputsInRowIndexes()
        {
            if (RowIndex != null)
            {
                SetInputsInRowIndexes(RowIndex.Value);
            }
        }

        /// <summary>
        /// Example: three connected inputs receive in-row indexes 0, 1 and 2 in ConnectedInputs
        /// order.
        /// </summary>
        private void SetInputsInRowIndexes(int rowIndex)
        {
            var logicInputs = ConnectedInputs;
            for (var index = 0; index < logicInputs.Count; index++)
            {
                var input = logicInputs[index];
                input.SetRowIndex(rowIndex, index);
            }
        }

        /// <summary>
        /// The duplicate check compares Signal.DbName only among connections whose type is exactly
        /// T, and only when both inputs are mapped. The last rule limits inputs to gates that are
        /// first and at column 0.
        /// </summary>
        protected void ValidateInputConnection<T>(Input input) where T : IConnection
        {
            if (input.HasLogicGateConnection)
                throw new LogicException("The input element already has a connection",
                    CompilationError.ConnectionExists);

            if (Inputs.Where(x => x.GetType() == typeof(T) && x.In is Input)
                .Select(x => x.In as Input)
                .Any(x => x.IsMapped && input.IsMapped && x.Signal.DbName == input.Signal.DbName))
                throw new LogicException("The logic gate item element already has a the same input signal connection",
                    CompilationError.ConnectionExists);

            if (!this.IsFirstLogicGateElement || LogicGateColumnIndex > 0)
            {
                throw new SuggestIntermediateLogicGateException("Only first logic gates can be connected with inputs");
            }
        }

        /// <summary>
        /// Rejects a self link, or a gate already found upstream or downstream of this one.
        /// </summary>
        protected void ValidateLoopedConnection<T>(LogicGate logicGate) where T : IConnection
        {
            if (ReferenceEquals(logicGate, this) ||
                IsElementInPreviousLogicGateBlock<T>(this, logicGate) ||
                IsElementInNextLogicGateBlock<T>(this, logicGate))
            {
                throw new LogicException("Looped connections for logic gates item are not supported",
                    CompilationError.LoopDetected);
            }
        }

        internal void SetLogicOutputSignalNumber(int outputSignalSignalNro)
        {
            FunctionBlock.OutputSignalNro = outputSignalSignalNro;
        }

        /// <summary>
        /// Resets both the output and the redirect signal numbers to -1.
        /// </summary>
        internal void ClearLogicOutputConnection()
        {
            SetLogicOutputSignalNumber(-1);
            FunctionBlock.RedirectSignalNro = -1;
        }

        /// <summary>
        /// Output connections are always NormalConnection. HasSignalOutput is updated right after
        /// the connection is stored.
        /// </summary>
        private void ConnectOutput(LogicItem logicItem, bool isUserInteractionConnection)
        {
            AddOutputConnection<NormalConnection>(logicItem, isUserInteractionConnection);
            SetFunctionBlockOutput();
        }

        internal void SetFunctionBlockOutput()
        {
            FunctionBlock.HasSignalOutput = this.Outputs.Any();
        }

        /// <summary>
        /// The direct match counts only connections of exact type T, but the recursion follows
        /// feeding gates over any connection type. It has no visited set and relies on the graph
        /// having no loops.
        /// </summary>
        private bool IsElementInPreviousLogicGateBlock<T>(LogicGate checkedLogicGate, LogicGate element) where T : IConnection
        {
            return
                checkedLogicGate.InputLogicGatesConnections.Where(x => x.GetType() == typeof(T)).Any(z => z.In == element) ||
                checkedLogicGate
                    .ConnectedLogicGateInputs
                    .Any(logicGateInput => IsElementInPreviousLogicGateBlock<T>(logicGateInput, element));
        }

        /// <summary>
        /// Returns true on a direct T-type output to the element; otherwise it searches through
        /// every output gate recursively.
        /// </summary>
        private bool IsElementInNextLogicGateBlock<T>(LogicGate checkedLogicGate, LogicGate element) where T : IConnection
        {
            if (!checkedLogicGate.HasLogicGateConnectedOnOutput ||
                !checkedLogicGate.OutputLogicGatesConnections.Where(x => x.GetType() == typeof(T)).Any(x => x.Out == element))
            {
                return checkedLogicGate.HasLogicGateConnectedOnOutput && checkedLogicGate
                    .ConnectedOutputLogicGates
                    .Any(logicGateOutput => IsElementInNextLogicGateBlock<T>(logicGateOutput, element));
            }

            return true;
        }

        /// <summary>
        /// The script holds the FunctionBlock, not the gate, so the script sees only the
        /// FunctionBlock's data.
        /// </summary>
        internal void AddLogicGateIntoLogicScript()
        {
            LogicWorkspace.LogicScript.AddFunctionBlock(FunctionBlock);
        }

        internal void RemoveFromLogicScript()
        {
            LogicWorkspace.LogicScript.RemoveFunctionBlock(FunctionBlock);
        }

        /// <summary>
        /// Resets the in-row slot to 0 together with clearing the row.
        /// </summary>
        internal void ClearRowIndex()
        {
            this.RowIndex = null;
            this.InRowIndex = 0;
        }

        internal void SetBlockIndex(int blockIndex)
        {
            BlockIndex = blockIndex;
        }

        internal void ClearMatrixData()
        {
            HasInputActive = false;
            LMatrixDelay = 0;
            HasOutputActive = false;
        }

        /// <summary>
        /// Has no visited set, so a gate reached by two paths is cleared twice; clearing gives the
        /// same result each time.
        /// </summary>
        internal static void ClearOutputLogicGateRowIndex(LogicGate currentGate)
        {
            currentGate.ClearRowIndex();
            if (!currentGate.HasLogicGateConnectedOnOutput) return;
            foreach (var nextGate in currentGate.ConnectedOutputLogicGates)
            {
                ClearOutputLogicGateRowIndex(nextGate);
            }
        }

        /// <summary>
        /// A null row sets nothing and only walks downstream. Each gate is set with in-row index 0.
        /// </summary>
        internal static void SetOutputsAllRowIndex(LogicGate currentGate, int? rowIndex)
        {
            if (rowIndex.HasValue)
            {
                currentGate.SetRowIndex(rowIndex.Value);
            }

            if (!currentGate.HasLogicGateConnectedOnOutput) return;
            foreach (var nextGate in currentGate.ConnectedOutputLogicGates)
            {
                SetOutputsAllRowIndex(nextGate, rowIndex);
            }
        }

        /// <summary>
        /// Starting from first element of logic gate - recursively do some stuff through all logic gates
        /// </summary>
        /// <param name="currentGate">Logic gate which will be referenced with Action</param>
        /// <param name="action">Lambda expression</param>
        internal static void OutputLogicGateAction(LogicGate currentGate, Action<LogicGate> action)
        {
            // Runs pre-order, before any downstream gate. A gate reachable along several paths
            // gets the action once per path.
            action(currentGate);
            if (!currentGate.HasLogicGateConnectedOnOutput) return;
            foreach (var nextGate in currentGate.ConnectedOutputLogicGates)
            {
                OutputLogicGateAction(nextGate, action);
            }
        }

        /// <summary>
        /// Upstream counterpart of OutputLogicGateAction, with the same pre-order and
        /// repeated-visit behaviour.
        /// </summary>
        internal static void InputLogicGateAction(LogicGate currentGate, Action<LogicGate> action)
        {
            action(currentGate);
            if (currentGate.ConnectedLogicGateInputs.Count <= 0) return;
            foreach (var nextGate in currentGate.ConnectedLogicGateInputs)
            {
                InputLogicGateAction(nextGate, action);
            }
        }

        /// <summary>
        /// Walks both directions, so it reaches the whole connected group of gates. The action runs
        /// before the visited check. Example: for A feeding B, the order is A, B, then A again from
        /// B's inputs, and the walk stops there. Actions may therefore run more than once per gate.
        /// </summary>
        internal static void TraverseLogicTree(LogicGate currentGate, Action<LogicGate> action, ref List<LogicGate> visitedGates)
        {
            action(currentGate);

            if (visitedGates.Contains(currentGate)) return;

            visitedGates.Add(currentGate);

            if (currentGate.HasLogicGateConnectedOnOutput)
            {
                foreach (var gateInput in currentGate.ConnectedOutputLogicGates)
                {
                    TraverseLogicTree(gateInput, action, ref visitedGates);
                }
            }

            if (currentGate.ConnectedLogicGateInputs.Count > 0)
            {
                foreach (var gateInput in currentGate.ConnectedLogicGateInputs)
                {
                    TraverseLogicTree(gateInput, action, ref visitedGates);
                }
            }

        }

        /// <summary>
        /// True for the same gate, or for any gate in this gate's connected group, whichever
        /// direction links them.
        /// </summary>
        public bool IsAlreadyConnected(LogicGate destGate)
        {
            return this == destGate || IsConnected(destGate);
        }

        bool IsConnected(LogicGate destGate)
        {
            bool result = false;
            List<LogicGate> visitedGates = new List<LogicGate>();
            // The return inside the lambda leaves only the lambda, so the traversal still covers
            // the whole group.
            TraverseLogicTree(this, gate =>
            {
                if (gate == destGate)
                {
                    result = true;
                    return;
                }
            }, ref visitedGates);

            return result;
        }

        /// <summary>
        /// Recursively from right to left check all logic gates to make sure that they have valid logic expression.
        /// If some of gate contains empty inputs or logic gate itself back from output to input will return false
        /// </summary>
        /// <returns>
        /// True - if logic gate has valid logic expression
        /// False - if at least one of the previous gates contains invalid logic expression
        /// </returns>
        public bool HasPreviousGatesValidEquation()
        {
            // A column-0 gate needs at least one valid Input element and must be valid itself. A
            // later gate needs every feeding gate to pass recursively. A pinned later gate with no
            // feeding gates passes All on an empty list and depends on IsValid alone.
            if (LogicGateColumnIndex == 0)
            {
                return this.ConnectedInputs.Any() && this.IsValid && this.ConnectedInputs.All(x => x.IsValid);
            }

            return this.ConnectedLogicGateInputs.All(gateInput => gateInput.HasPreviousGatesValidEquation()) && this.IsValid;
        }
    }
}
