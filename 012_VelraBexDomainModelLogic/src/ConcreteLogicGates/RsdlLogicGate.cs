/*
 * Models a four-input gate whose Set, D, Load and Reset inputs each map to a fixed slot of the
 * underlying function block. The conversion constructors rebuild a gate of another kind as this
 * one. Each copies the source's workspace, gate setup and output inversion, sorts the source's
 * inputs by connection type onto Set, D or Reset, and then moves the output connection.
 * Connections are added later through ConnectInput, which sends a slot number to a typed connect
 * call. They are read back through GetConnectionIndex, which maps a connection's exact type to the
 * same slot numbers, so the constants, InputTypes and the signal getters must agree.
 */
using System.Collections.Generic;
using System.Linq;
using DataModel.Logic;
using DataModel.Matrix;
using VelraBex.Infrastructure.Domain.Logic;
using VelraBex.Infrastructure.Enums.Logic;
using VelraBex.DomainModel.Logic.Abstract.LogicGates;
using VelraBex.DomainModel.Logic.Connection;
using VelraBex.DomainModel.Logic.Enums;
using VelraBex.DomainModel.Logic.Exceptions;

namespace VelraBex.DomainModel.Logic.ConcreteLogicGates
{
    public class RsdlLogicGate : RsLogicGate
    {
        /// <summary>
        /// Slot numbers in the function block. ConnectInput, GetConnectionIndex, InputTypes and the
        /// signal getters all depend on these four values staying distinct and unchanged.
        /// </summary>
        internal const int SetSignalIndex = 0;
        internal const int DSignalIndex = 1;
        internal const int LoadSignalIndex = 2;
        internal const int ResetSignalIndex = 3;

        /// <summary>
        /// The initializer builds a separate name-to-slot map for each instance, and its values are
        /// exactly the four constants above.
        /// </summary>
        public override IDictionary<string, int> InputTypes { get; } =
            new Dictionary<string, int>
            {
                {"Set", SetSignalIndex},
                {"D", DSignalIndex},
                {"Load", LoadSignalIndex},
                {"Reset", ResetSignalIndex}
            };

        public RsdlLogicGate()
        {
        }

        public RsdlLogicGate(FunctionBlock functionBlock) : base(functionBlock)
        {
        }

        public RsdlLogicGate(SingleTypeInputLogicGate singleTypeInputLogicGate)
            : base(singleTypeInputLogicGate)
        {
        }

        /// <summary>
        /// A normal input of the source becomes a Set input and an inverted input becomes a D
        /// input. Only connections matching one of these two type filters are passed on, and
        /// nothing is passed for Load or Reset.
        /// </summary>
        public RsdlLogicGate(InvertedInputSupportedLogicGate invertedInputSupportedLogicGate)
        {
            Setup(invertedInputSupportedLogicGate.LogicWorkspace);
            SetupGate(invertedInputSupportedLogicGate);
            FunctionBlock.InvertedOutput = invertedInputSupportedLogicGate.HasInvertedOutput;
            // ToList materialises the matches up front, so the lazy filter over the source's
            // Inputs is not run while the transform is working on those connections.
            var setConnections =
                invertedInputSupportedLogicGate.Inputs.Where(x => x is NormalConnection)
                    .ToList();
            TransformInputConnections<SetConnection>(invertedInputSupportedLogicGate, setConnections);
            var dConnections =
                invertedInputSupportedLogicGate.Inputs.Where(x => x is InvertedConnection)
                    .ToList();
            TransformInputConnections<DConnection>(invertedInputSupportedLogicGate, dConnections);
            ChangeOutputConnection(invertedInputSupportedLogicGate);
        }

        /// <summary>
        /// And connections of the source feed Set and Or connections feed D; no connections are
        /// passed for Load or Reset.
        /// </summary>
        public RsdlLogicGate(AndOrOrAndLogicGate andOrOrAndLogicGate)
        {
            Setup(andOrOrAndLogicGate.LogicWorkspace);
            SetupGate(andOrOrAndLogicGate);
            FunctionBlock.InvertedOutput = andOrOrAndLogicGate.HasInvertedOutput;
            var setConnections =
                andOrOrAndLogicGate.Inputs.Where(x => x is AndConnection)
                    .ToList();
            TransformInputConnections<SetConnection>(andOrOrAndLogicGate, setConnections);
            var dConnections =
                andOrOrAndLogicGate.Inputs.Where(x => x is OrConnection)
                    .ToList();
            TransformInputConnections<DConnection>(andOrOrAndLogicGate, dConnections);
            ChangeOutputConnection(andOrOrAndLogicGate);
        }

        /// <summary>
        /// An RS source keeps its Set inputs on Set, and no connections are passed for D or Load.
        /// </summary>
        public RsdlLogicGate(RsLogicGate rsLogicGate)
        {
            Setup(rsLogicGate.LogicWorkspace);
            SetupGate(rsLogicGate);
            FunctionBlock.InvertedOutput = rsLogicGate.HasInvertedOutput;
            var setConnections =
                rsLogicGate.Inputs.Where(x => x is SetConnection)
                    .ToList();
            TransformInputConnections<SetConnection>(rsLogicGate, setConnections);
            var resetConnections =
                rsLogicGate.Inputs.Where(x => x is ResetConnection)
                    .ToList();
            // Reset inputs of the source land on Reset, so the source's Reset slot ends up at
            // index 3.
            TransformInputConnections<ResetConnection>(rsLogicGate, resetConnections);
            ChangeOutputConnection(rsLogicGate);
        }

        /// <summary>
        /// A counter source's Count inputs are placed on the Set slot.
        /// </summary>
        public RsdlLogicGate(CtLogicGate ctLogicGate)
        {
            Setup(ctLogicGate.LogicWorkspace);
            SetupGate(ctLogicGate);
            FunctionBlock.InvertedOutput = ctLogicGate.HasInvertedOutput;
            var setConnections =
                ctLogicGate.Inputs.Where(x => x is CountConnection)
                    .ToList();
            TransformInputConnections<SetConnection>(ctLogicGate, setConnections);
            var resetConnections =
                ctLogicGate.Inputs.Where(x => x is ResetConnection)
                    .ToList();
            // Count inputs went to Set above; Reset inputs land on Reset here, the same as for an RS
            // source.
            TransformInputConnections<ResetConnection>(ctLogicGate, resetConnections);
            ChangeOutputConnection(ctLogicGate);
        }

        /// <summary>
        /// Overridden so that Set and Reset resolve to this gate's slots 0 and 3, with D and Load
        /// between them.
        /// </summary>
        public override Signal SetSignal => FunctionBlock.GetInputSignal(SetSignalIndex);

        public Signal DSignal => FunctionBlock.GetInputSignal(DSignalIndex);

        public Signal LoadSignal => FunctionBlock.GetInputSignal(LoadSignalIndex);

        public override Signal ResetSignal => FunctionBlock.GetInputSignal(ResetSignalIndex);

        public override LogicGateType GateType => LogicGateType.Rsdl;

        /// <summary>
        /// Builds a new list on every read by filtering Inputs on runtime type. Adding to the
        /// returned list connects nothing, and each read repeats the scan.
        /// </summary>
        public IList<DConnection> DInputs => Inputs.Where(x => x is DConnection).Cast<DConnection>().ToList();

        public IList<LoadConnection> LoadInputs => Inputs.Where(x => x is LoadConnection).Cast<LoadConnection>().ToList();

        /// <summary>
        /// Both public overloads cast to ILogicItem so that inputs and gates share one lookup.
        /// </summary>
        public override int GetConnectionIndex(Input input)
        {
            return GetConnectionIndex((ILogicItem)input);
        }

        public override int GetConnectionIndex(LogicGate logicGate)
        {
            return GetConnectionIndex((ILogicItem)logicGate);
        }

        private int GetConnectionIndex(ILogicItem logicItem)
        {
            // The first connection whose source is this same object wins. If one item is wired to
            // two slots, the earlier entry in Inputs decides the returned index.
            var connection = Inputs.FirstOrDefault(x => x.In == logicItem);
            if (connection != null)
            {
                return GetConnectionIndex(connection);
            }
            // An item that is not connected to this gate raises InvalidConnection rather than
            // returning a sentinel index.
            throw new LogicException($"Invalid connection for {logicItem} for {GetType()} logic gate",
                CompilationError.InvalidConnection);
        }

        /// <summary>
        /// Sends a slot number to its typed connect method; Set and Reset use the connect methods
        /// inherited from the RS base. Any other number, such as 4 or -1, throws InvalidConnection.
        /// </summary>
        public override void ConnectInput(Input input, int connectionIndex)
        {
            if (connectionIndex == SetSignalIndex)
            {
                ConnectSetInput(input);
            }
            else if (connectionIndex == DSignalIndex)
            {
                ConnectDInput(input);
            }
            else if (connectionIndex == LoadSignalIndex)
            {
                ConnectLoadInput(input);
            }
            else if (connectionIndex == ResetSignalIndex)
            {
                ConnectResetInput(input);
            }
            else
            {
                throw new LogicException(
                    $"Invalid connection index:{connectionIndex} for {GetType()} logic gate",
                    CompilationError.InvalidConnection);
            }
        }

        /// <summary>
        /// Same dispatch as the Input overload, but it connects another gate's output instead of an
        /// input.
        /// </summary>
        public override void ConnectInput(LogicGate logicGate, int connectionIndex)
        {
            if (connectionIndex == SetSignalIndex)
            {
                ConnectSetInput(logicGate);
            }
            else if (connectionIndex == DSignalIndex)
            {
                ConnectDInput(logicGate);
            }
            else if (connectionIndex == LoadSignalIndex)
            {
                ConnectLoadInput(logicGate);
            }
            else if (connectionIndex == ResetSignalIndex)
            {
                ConnectResetInput(logicGate);
            }
            else
            {
                throw new LogicException(
                    $"Invalid connection index:{connectionIndex} for {GetType()} logic gate",
                    CompilationError.InvalidConnection);
            }
        }

        /// <summary>
        /// Compares the exact runtime type, not assignability, so a class derived from DConnection
        /// would fall through to the exception. For a LoadConnection the result is 2.
        /// </summary>
        public override int GetConnectionIndex(IConnection connection)
        {
            if (connection.GetType() == typeof (SetConnection))
            {
                return SetSignalIndex;
            }
            if (connection.GetType() == typeof (DConnection))
            {
                return DSignalIndex;
            }
            if (connection.GetType() == typeof (LoadConnection))
            {
                return LoadSignalIndex;
            }
            if (connection.GetType() == typeof (ResetConnection))
            {
                return ResetSignalIndex;
            }
            throw new LogicException($"Invalid connection for {GetType()} logic gate",
                                        CompilationError.InvalidConnection);
        }

        /// <summary>
        /// The public connect methods pass true; the internal Builder variants below are identical
        /// except that they pass false.
        /// </summary>
        public virtual void ConnectDInput(Input input)
        {
            ConnectInput<DConnection>(input, true);
        }

        public virtual void ConnectDInput(LogicGate logicGate)
        {
            ConnectInput<DConnection>(logicGate, true);
        }

        public virtual void ConnectLoadInput(Input input)
        {
            ConnectInput<LoadConnection>(input, true);
        }

        public virtual void ConnectLoadInput(LogicGate logicGate)
        {
            ConnectInput<LoadConnection>(logicGate, true);
        }

        /// <summary>
        /// Visible only within the assembly, for callers that need the same connection made with
        /// the flag set to false.
        /// </summary>
        internal void BuilderConnectDInput(Input input)
        {
            ConnectInput<DConnection>(input, false);
        }

        internal void BuilderConnectDInput(LogicGate logicGate)
        {
            ConnectInput<DConnection>(logicGate, false);
        }

        internal void BuilderConnectLoadInput(Input input)
        {
            ConnectInput<LoadConnection>(input, false);
        }

        internal void BuilderConnectLoadInput(LogicGate logicGate)
        {
            ConnectInput<LoadConnection>(logicGate, false);
        }
    }
}
