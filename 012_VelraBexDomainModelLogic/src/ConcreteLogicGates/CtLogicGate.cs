using System.Collections.Generic;
using System.Linq;
using VelraBex.DomainModel.Logic.Abstract.LogicGates;
using VelraBex.DomainModel.Logic.Commands;
using VelraBex.DomainModel.Logic.Connection;
using VelraBex.DomainModel.Logic.Enums;
using VelraBex.DomainModel.Logic.Exceptions;
using VelraBex.Infrastructure.Domain.Logic;
using VelraBex.Infrastructure.Enums.Logic;

namespace VelraBex.DomainModel.Logic.ConcreteLogicGates
{
    /// <summary>
    ///     Counter logic gate.
    /// </summary>
    public class CtLogicGate : ResetLogicGate
    {
        /// <summary>
        ///     Count signal index.
        /// </summary>
        internal const int CountSignalIndex = 0;

        /// <summary>
        ///     Reset signal index.
        /// </summary>
        internal const int ResetSignalIndex = 1;

        /// <summary>
        ///     Input types with their connection indexes.
        /// </summary>
        public override IDictionary<string, int> InputTypes { get; } = new Dictionary<string, int>
        {
            { "Count", CountSignalIndex },
            { "Reset", ResetSignalIndex }
        };

        /// <summary>
        ///     Counter logic gate constructor.
        /// </summary>
        public CtLogicGate()
        {
        }

        /// <summary>
        ///     Counter logic gate constructor with the function block.
        /// </summary>
        /// <param name="functionBlock">Function block.</param>
        public CtLogicGate(DataModel.Logic.FunctionBlock functionBlock) : base(functionBlock)
        {
        }

        /// <summary>
        ///     Counter logic gate constructor with single type input logic gate. <br />
        ///     Single type input logic gate's input connections are transformed to counter logic gate's relative connection
        ///     types.
        /// </summary>
        /// <param name="singleTypeInputLogicGate">Single type input logic gate.</param>
        public CtLogicGate(SingleTypeInputLogicGate singleTypeInputLogicGate)
            : base(singleTypeInputLogicGate)
        {
            // Every input of a single-type gate becomes a count input, so the resulting counter
            // starts with no reset connection.
            TransformInputConnections<CountConnection>(singleTypeInputLogicGate, singleTypeInputLogicGate.Inputs);

            ChangeOutputConnection(singleTypeInputLogicGate);
        }

        /// <summary>
        ///     Counter logic gate constructor with reset/set logic gate. <br />
        ///     Reset/Set logic gate's input connections are transformed to counter logic gate's relative connection
        ///     types. <br />
        ///     <br />
        ///     Set connections are transformed to counter connections. <br />
        ///     Reset connections are kept as they are.
        /// </summary>
        /// <param name="rsLogicGate">RS logic gate.</param>
        public CtLogicGate(RsLogicGate rsLogicGate)
            : base(rsLogicGate)
        {
            // ToList snapshots the filtered connections before the transform runs. The deferred
            // Where is therefore not re-evaluated against Inputs while connections are being
            // replaced.
            var setConnections = rsLogicGate.Inputs.Where(x => x is SetConnection).ToList();
            TransformInputConnections<CountConnection>(rsLogicGate, setConnections);

            var resetConnections = rsLogicGate.Inputs.Where(x => x is ResetConnection).ToList();
            // Reset connections still go through the transform, even though their type stays the
            // same. This moves them onto the new gate along with the count connections.
            TransformInputConnections<ResetConnection>(rsLogicGate, resetConnections);

            // The output is moved only after all inputs have been remapped, so the old gate is
            // emptied completely before the new gate takes its place.
            ChangeOutputConnection(rsLogicGate);
        }

        /// <summary>
        ///     Counter logic gate constructor with inverted input supported logic gate. <br />
        ///     Inverted input supported logic gate's input connections are transformed to counter logic gate's relative connection
        ///     types. <br />
        ///     <br />
        ///     Inverted connections are transformed to reset connections. <br />
        ///     Normal connections are transformed to counter connections.
        /// </summary>
        /// <param name="invertedInputSupportedLogicGate">Inverted input supported logic gate.</param>
        public CtLogicGate(InvertedInputSupportedLogicGate invertedInputSupportedLogicGate)
            : base(invertedInputSupportedLogicGate)
        {
            var normalConnections = invertedInputSupportedLogicGate.Inputs.Where(x => x is NormalConnection).ToList();
            // Only NormalConnection and InvertedConnection are selected. Any other connection type
            // on the source gate is not transformed.
            TransformInputConnections<CountConnection>(invertedInputSupportedLogicGate, normalConnections);

            var invertedConnections =
                invertedInputSupportedLogicGate.Inputs.Where(x => x is InvertedConnection).ToList();
            TransformInputConnections<ResetConnection>(invertedInputSupportedLogicGate, invertedConnections);

            ChangeOutputConnection(invertedInputSupportedLogicGate);
        }

        /// <summary>
        ///     Counter logic gate constructor with AND-OR/OR-AND logic gate. <br />
        ///     AND-OR/OR-AND logic gate's input connections are transformed to counter logic gate's relative connection
        ///     types. <br />
        ///     <br />
        ///     And connections are transformed to counter connections. <br />
        ///     Or connections are transformed to reset connections.
        /// </summary>
        /// <param name="andOrOrAndLogicGate">AND-OR/OR-AND logic gate.</param>
        public CtLogicGate(AndOrOrAndLogicGate andOrOrAndLogicGate)
            : base(andOrOrAndLogicGate)
        {
            var andConnections = andOrOrAndLogicGate.Inputs.Where(x => x is AndConnection).ToList();
            // AND inputs drive counting and OR inputs drive reset. Other connection types are left
            // untransformed.
            TransformInputConnections<CountConnection>(andOrOrAndLogicGate, andConnections);

            var orConnections = andOrOrAndLogicGate.Inputs.Where(x => x is OrConnection).ToList();
            TransformInputConnections<ResetConnection>(andOrOrAndLogicGate, orConnections);

            ChangeOutputConnection(andOrOrAndLogicGate);
        }

        /// <summary>
        ///     Counter logic gate constructor with RSDL logic gate. <br />
        ///     RSDL logic gate's input connections are transformed to counter logic gate's relative connection
        ///     types. <br />
        ///     <br />
        ///     Set connections are transformed to counter connections. <br />
        ///     D connections are transformed to counter connections. <br />
        ///     Load connections are transformed to reset connections. <br />
        /// Reset connections are kept as they are.
        /// </summary>
        /// <param name="rsdlLogicGate">RSDL logic gate.</param>
        public CtLogicGate(RsdlLogicGate rsdlLogicGate)
            : base(rsdlLogicGate)
        {
            var setConnections = rsdlLogicGate.Inputs.Where(x => x is SetConnection).ToList();
            TransformInputConnections<CountConnection>(rsdlLogicGate, setConnections);

            var dConnections = rsdlLogicGate.Inputs.Where(x => x is DConnection).ToList();
            // Both Set and D inputs become count inputs, so the counter can end up with several
            // count connections.
            TransformInputConnections<CountConnection>(rsdlLogicGate, dConnections);

            var loadConnections = rsdlLogicGate.Inputs.Where(x => x is LoadConnection).ToList();
            // Load and Reset both map to reset, which merges two distinct source inputs into one
            // reset index.
            TransformInputConnections<ResetConnection>(rsdlLogicGate, loadConnections);

            var resetConnections = rsdlLogicGate.Inputs.Where(x => x is ResetConnection).ToList();
            TransformInputConnections<ResetConnection>(rsdlLogicGate, resetConnections);

            ChangeOutputConnection(rsdlLogicGate);
        }

        /// <summary>
        ///     Count signal.
        /// </summary>
        public DataModel.Matrix.Signal CountSignal
        {
            // The count and reset signals are read from the function block by the same indexes
            // that GetConnectionIndex returns: 0 for count and 1 for reset.
            get { return FunctionBlock.GetInputSignal(CountSignalIndex); }
        }

        /// <summary>
        ///     Reset signal.
        /// </summary>
        public DataModel.Matrix.Signal ResetSignal
        {
            get { return FunctionBlock.GetInputSignal(ResetSignalIndex); }
        }

        /// <summary>
        ///     Count connection inputs.
        /// </summary>
        public IList<CountConnection> CountInputs
        {
            // A new list is built on every access, so adding to the returned list does not connect
            // anything to the gate.
            get { return Inputs.Where(x => x is CountConnection).Cast<CountConnection>().ToList(); }
        }

        /// <summary>
        ///     Counter logic gate's user-specified count.
        /// </summary>
        public int Count
        {
            get { return FunctionBlock.CounterSetting; }
        }

        /// <summary>
        /// Counter  of lmatrix.
        /// </summary>
        public int LMatrixCounter { get; private set; }

        /// <summary>
        ///     Counter logic gate type.
        /// </summary>
        public override LogicGateType GateType
        {
            // Identifies this gate as CT, independent of which gate kind it was converted from.
            get { return LogicGateType.CT; }
        }

        /// <summary>
        ///     Sets counter logic gate's count.
        /// </summary>
        /// <param name="count">New count.</param>
        public void SetCount(int count)
        {
            // The command is issued only when the value differs. Setting the same count again
            // therefore adds no entry to the workspace command history.
            if (Count != count)
            {
                // The change goes through LogicWorkspace.Do and not a direct assignment. This
                // keeps CounterSetting edits as commands, applied to the FunctionBlock that Count
                // reads from.
                LogicWorkspace.Do(new ChangePropertyCommand<LogicGate>(this, nameof(FunctionBlock.CounterSetting), count,
                                                                       FunctionBlock));
            }
        }

        /// <summary>
        ///     Gets connection index for input.
        /// </summary>
        /// <param name="input">Input.</param>
        /// <returns>Connection index (0 for count, 1 for reset)</returns>
        public override int GetConnectionIndex(Input input)
        {
            // The cast selects the private ILogicItem overload. Without it, the call would resolve
            // back to this public overload and recurse.
            return GetConnectionIndex((ILogicItem) input);
        }

        /// <summary>
        ///     Gets connection index for logic gate.
        /// </summary>
        /// <param name="logicGate">Logic gate.</param>
        /// <returns>Connection index (0 for count, 1 for reset)</returns>
        public override int GetConnectionIndex(LogicGate logicGate)
        {
            return GetConnectionIndex((ILogicItem) logicGate);
        }

        /// <summary>
        ///     Gets connection index for connection.
        /// </summary>
        /// <param name="connection">Connection.</param>
        /// <returns>Connection index (0 for count, 1 for reset)</returns>
        /// <exception cref="LogicException">All cases of a connection is not handled.</exception>
        public override int GetConnectionIndex(IConnection connection)
        {
            // Matching uses the exact runtime type, so a class derived from CountConnection or
            // ResetConnection does not map to an index and falls through to the exception below.
            if (connection.GetType() == typeof(CountConnection))
            {
                return CountSignalIndex;
            }

            if (connection.GetType() == typeof(ResetConnection))
            {
                return ResetSignalIndex;
            }

            throw new LogicException(string.Format("Invalid connection for {0} logic gate", GetType()),
                                     CompilationError.InvalidConnection);
        }

        /// <summary>
        ///     Gets connection index for logic item.
        /// </summary>
        /// <param name="logicItem">Logic item.</param>
        /// <returns>Connection index (0 for count, 1 for reset)</returns>
        /// <exception cref="LogicException">Cannot find connection index from logic item.</exception>
        private int GetConnectionIndex(ILogicItem logicItem)
        {
            // Only the first connection whose In is this item is used. If the same item feeds both
            // count and reset, the index of whichever connection comes first in Inputs is
            // returned.
            var connection = Inputs.FirstOrDefault(x => x.In == logicItem);
            if (connection != null)
            {
                return GetConnectionIndex(connection);
            }

            // Reached when the item is not connected to this gate at all. The error is tagged
            // InvalidConnection, so it surfaces as a compilation error rather than as a missing
            // index.
            throw new LogicException(
                string.Format("Invalid connection for: {0} for {1} logic gate", logicItem, GetType()),
                CompilationError.InvalidConnection);
        }

        /// <summary>
        ///     Connects input to counter logic gate using connection index.
        /// </summary>
        /// <param name="input">Input.</param>
        /// <param name="connectionIndex">Connection index (0 for count, 1 for reset).</param>
        /// <exception cref="LogicException">Cannot find connection with connection index.</exception>
        public override void ConnectInput(Input input, int connectionIndex)
        {
            if (connectionIndex == CountSignalIndex)
            {
                ConnectCountInput(input);
                return;
            }

            if (connectionIndex == ResetSignalIndex)
            {
                ConnectResetInput(input);
                return;
            }

            // Only indexes 0 and 1 are valid. Any other value, including a negative one, throws
            // instead of being ignored.
            throw new LogicException(
                string.Format("Invalid connection index:{0} for {1} logic gate", connectionIndex, GetType()),
                CompilationError.InvalidConnection);
        }

        /// <summary>
        ///     Connects logic gate to counter logic gate using connection index.
        /// </summary>
        /// <param name="logicGate">Logic gate.</param>
        /// <param name="connectionIndex">Connection index (0 for count, 1 for reset).</param>
        /// <exception cref="LogicException">Cannot find connection with connection index.</exception>
        public override void ConnectInput(LogicGate logicGate, int connectionIndex)
        {
            if (connectionIndex == CountSignalIndex)
            {
                ConnectCountInput(logicGate);
                return;
            }

            if (connectionIndex == ResetSignalIndex)
            {
                ConnectResetInput(logicGate);
                return;
            }

            // Same index rule as for Input: anything other than 0 or 1 is rejected.
            throw new LogicException(
                string.Format("Invalid connection index:{0} for {1} logic gate", connectionIndex, GetType()),
                CompilationError.InvalidConnection);
        }

        /// <summary>
        ///     Connects input to counter logic gate's count input.
        /// </summary>
        /// <param name="input">Input.</param>
        public virtual void ConnectCountInput(Input input)
        {
            // The public connect path passes true, while the builder variants below pass false for
            // the same connection type.
            ConnectInput<CountConnection>(input, true);
        }

        /// <summary>
        ///     Connects logic gate to counter logic gate's count input.
        /// </summary>
        /// <param name="logicGate">Logic gate.</param>
        public virtual void ConnectCountInput(LogicGate logicGate)
        {
            ConnectInput<CountConnection>(logicGate, true);
        }

        /// <summary>
        ///     Connects input to counter logic gate's count input. This method is useful only for container builder.
        /// </summary>
        /// <param name="input">Input.</param>
        internal virtual void BuilderConnectCountInput(Input input)
        {
            // The builder passes false here; otherwise this behaves like ConnectCountInput for an
            // Input.
            ConnectInput<CountConnection>(input, false);
        }

        /// <summary>
        ///     Connects logic gate to counter logic gate's count input. This method is useful only for container builder.
        /// </summary>
        /// <param name="logicGate">Logic gate.</param>
        internal void BuilderConnectCountInput(LogicGate logicGate)
        {
            // Unlike the Input overload, this overload is not virtual, so subclasses cannot change
            // how the builder connects a gate to the count input.
            ConnectInput<CountConnection>(logicGate, false);
        }

        #region Matrix part

        /// <summary>
        /// Sets Matrix configuration of counter logic gate.
        /// </summary>
        /// <param name="count">Counter value without RESET.</param>
        /// <param name="hasInputActive">Indicates whether this logic gate has active input signal which means count &gt; 0</param>
        /// <param name="delay">Delay value for ST.</param>
        /// <param name="hasOutputActive">Indicates whether this logic gates has output signal.</param>
        internal void SetMatrixData(int count, bool hasInputActive, int delay, bool hasOutputActive)
        {
            LMatrixCounter = count;
            // Count inputs are examined only when the counter is above zero. At zero the caller's
            // hasInputActive is passed on unchanged. This step can turn the flag on but never
            // turns it off.
            if (LMatrixCounter > 0)
            {
                foreach (var connection in CountInputs)
                {
                    var logicItem = connection.ReferenceTo(this);
                    var input = logicItem as Input;
                    // && binds tighter than ||. The test is therefore true for an active Input or
                    // for a LogicGate whose output is active. Items that are neither leave the
                    // flag as it was.
                    if (input != null && input.IsActiveSignal ||
                        logicItem is LogicGate g && g.HasOutputActive)
                    {
                        hasInputActive = true;
                    }
                }
            }

            // The counter value must be stored before the base overload runs, because that
            // overload only receives the flags and delay.
            SetMatrixData(hasInputActive, delay, hasOutputActive);
        }

        /// <summary>
        ///     Clears counter value and data related to Matrix.
        /// </summary>
        internal void ClearMatrixData()
        {
            // The counter is reset here because the base clear has no knowledge of LMatrixCounter.
            // Without it, a stale count would remain visible after clearing.
            LMatrixCounter = 0;
            base.ClearMatrixData();
        }
        #endregion
    }
}
