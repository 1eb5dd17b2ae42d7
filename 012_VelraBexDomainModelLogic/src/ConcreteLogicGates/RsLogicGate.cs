/*
 * Set/reset gate with two inputs: Set connections drive function-block signal 0 and Reset
 * connections drive signal 1. Conversion constructors take a gate of another family, sort its
 * input connections by type into Set or Reset, and then call ChangeOutputConnection on the source
 * gate. Connection indices come only from the exact connection type, so ConnectInput with an index
 * and GetConnectionIndex are inverses for the two allowed values. Any other index or connection
 * type raises LogicException with CompilationError.InvalidConnection.
 */
using DataModel.Matrix;
using VelraBex.DomainModel.Logic.Abstract.LogicGates;
using VelraBex.DomainModel.Logic.Connection;
using VelraBex.DomainModel.Logic.Enums;
using VelraBex.DomainModel.Logic.Exceptions;
using VelraBex.Infrastructure.Domain.Logic;
using VelraBex.Infrastructure.Enums.Logic;
using System.Collections.Generic;
using System.Linq;

namespace VelraBex.DomainModel.Logic.ConcreteLogicGates
{
    public class RsLogicGate : ResetLogicGate
    {
        internal const int SetSignalIndex = 0;
        internal const int ResetSignalIndex = 1;

        /// <summary>
        /// An RsLogicGate Can Be Connected To:
        /// 0. Set input
        /// 1. Reset input
        /// </summary>
        public override IDictionary<string, int> InputTypes { get; } = new Dictionary<string, int>
        {
            {"Set", SetSignalIndex},
            {"Reset", ResetSignalIndex},
        };

        public RsLogicGate() { }
        public RsLogicGate(DataModel.Logic.FunctionBlock functionBlock) : base(functionBlock)
        {

        }

        #region Transformers
        /// <summary>
        /// A single-type gate has one input kind, so every input becomes a Set connection and the
        /// Reset side starts empty.
        /// </summary>
        public RsLogicGate(SingleTypeInputLogicGate singleInputTypeLogicGate) : base(singleInputTypeLogicGate)
        {
            TransformInputConnections<SetConnection>(singleInputTypeLogicGate, singleInputTypeLogicGate.Inputs);

            ChangeOutputConnection(singleInputTypeLogicGate);
        }

        public RsLogicGate(CtLogicGate ctLogicGate) : base(ctLogicGate)
        {
            // ToList evaluates each filter once, before TransformInputConnections runs. Count
            // inputs map to Set and Reset inputs stay Reset; only these two types are passed on.
            var countConnections = ctLogicGate.Inputs.Where(x => x is CountConnection).ToList();
            TransformInputConnections<SetConnection>(ctLogicGate, countConnections);

            var resetConnections = ctLogicGate.Inputs.Where(x => x is ResetConnection).ToList();
            TransformInputConnections<ResetConnection>(ctLogicGate, resetConnections);

            ChangeOutputConnection(ctLogicGate);
        }

        public RsLogicGate(InvertedInputSupportedLogicGate invertedInputSupportedLogicGate) : base(invertedInputSupportedLogicGate)
        {
            // Normal inputs become Set and inverted inputs become Reset; inputs of any other type
            // are not passed on.
            var normalConnections = invertedInputSupportedLogicGate.Inputs.Where(x => x is NormalConnection).ToList();
            TransformInputConnections<SetConnection>(invertedInputSupportedLogicGate, normalConnections);

            var invertedConnections = invertedInputSupportedLogicGate.Inputs.Where(x => x is InvertedConnection).ToList();
            TransformInputConnections<ResetConnection>(invertedInputSupportedLogicGate, invertedConnections);

            ChangeOutputConnection(invertedInputSupportedLogicGate);
        }
        public RsLogicGate(AndOrOrAndLogicGate andOrOrAndLogicGate) : base(andOrOrAndLogicGate)
        {
            // And inputs become Set and Or inputs become Reset.
            var andConnections = andOrOrAndLogicGate.Inputs.Where(x => x is AndConnection).ToList();
            TransformInputConnections<SetConnection>(andOrOrAndLogicGate, andConnections);

            var orConnections = andOrOrAndLogicGate.Inputs.Where(x => x is OrConnection).ToList();
            TransformInputConnections<ResetConnection>(andOrOrAndLogicGate, orConnections);

            ChangeOutputConnection(andOrOrAndLogicGate);
        }

        public RsLogicGate(RsdlLogicGate rsdlLogicGate) : base(rsdlLogicGate)
        {
            // Set and D inputs both go to Set, while Load and Reset inputs both go to Reset, in
            // four separate passes.
            var setConnections = rsdlLogicGate.Inputs.Where(x => x is SetConnection).ToList();
            TransformInputConnections<SetConnection>(rsdlLogicGate, setConnections);

            var dConnections = rsdlLogicGate.Inputs.Where(x => x is DConnection).ToList();
            TransformInputConnections<SetConnection>(rsdlLogicGate, dConnections);

            var loadConnections = rsdlLogicGate.Inputs.Where(x => x is LoadConnection).ToList();
            TransformInputConnections<ResetConnection>(rsdlLogicGate, loadConnections);

            var clearConnections = rsdlLogicGate.Inputs.Where(x => x is ResetConnection).ToList();
            TransformInputConnections<ResetConnection>(rsdlLogicGate, clearConnections);

            ChangeOutputConnection(rsdlLogicGate);
        }
        #endregion

        /// <summary>
        /// Copy constructor that only runs the base copy; no connections are retyped.
        /// </summary>
        protected RsLogicGate(RsLogicGate rsLogicGate) : base(rsLogicGate)
        {

        }

        /// <summary>
        /// Both signals are read from the function block at the fixed indices, 0 for Set and 1 for
        /// Reset.
        /// </summary>
        public virtual Signal SetSignal => FunctionBlock.GetInputSignal(SetSignalIndex);

        public virtual Signal ResetSignal => FunctionBlock.GetInputSignal(ResetSignalIndex);

        public override LogicGateType GateType => LogicGateType.Rs;

        /// <summary>
        /// The casts pick the private ILogicItem overload, which finds the connection whose In is
        /// this item.
        /// </summary>
        public override int GetConnectionIndex(Input input) { return GetConnectionIndex((ILogicItem)input); }
        public override int GetConnectionIndex(LogicGate logicGate) { return GetConnectionIndex((ILogicItem)logicGate); }

        /// <summary>
        /// Compares exact runtime types, so a type derived from SetConnection or ResetConnection is
        /// not matched and throws.
        /// </summary>
        public override int GetConnectionIndex(VelraBex.Infrastructure.Domain.Logic.IConnection connection)
        {
            if (connection.GetType() == typeof(SetConnection))
            {
                return SetSignalIndex;
            }

            if (connection.GetType() == typeof(ResetConnection))
            {
                return ResetSignalIndex;
            }

            throw new LogicException(
                $"Invalid connection for {GetType()} logic gate",
                CompilationError.InvalidConnection);
        }

        /// <summary>
        /// FirstOrDefault means that if the item feeds this gate more than once, the first matching
        /// connection decides the index. An item that is not connected throws.
        /// </summary>
        private int GetConnectionIndex(ILogicItem logicItem)
        {
            var connection = Inputs.FirstOrDefault(x => x.In == logicItem);

            if (connection != null)
            {
                return GetConnectionIndex(connection);
            }

            throw new LogicException(
                $"Invalid connection for: {logicItem} for {GetType()} logic gate",
                CompilationError.InvalidConnection);
        }

        /// <summary>
        /// Index 0 routes to ConnectSetInput and 1 to ConnectResetInput. These are the same values
        /// GetConnectionIndex returns, so a round trip keeps the side.
        /// </summary>
        public override void ConnectInput(Input input, int connectionIndex)
        {
            switch (connectionIndex)
            {
                case SetSignalIndex:
                    ConnectSetInput(input);
                    break;

                case ResetSignalIndex:
                    ConnectResetInput(input);
                    break;

                default:
                    {
                        throw new LogicException(
                            $"Invalid connection index:{connectionIndex} for {GetType()} logic gate",
                            CompilationError.InvalidConnection);
                    }
            }
        }

        public override void ConnectInput(LogicGate logicGate, int connectionIndex)
        {
            switch (connectionIndex)
            {
                case SetSignalIndex:
                    ConnectSetInput(logicGate);
                    break;

                case ResetSignalIndex:
                    ConnectResetInput(logicGate);
                    break;

                default:
                    {
                        throw new LogicException(
                            $"Invalid connection index:{connectionIndex} for {GetType()} logic gate",
                            CompilationError.InvalidConnection);
                    }
            }
        }

        /// <summary>
        /// Each read filters Inputs again and returns a new list, so adding to or removing from the
        /// result does not change the gate's connections.
        /// </summary>
        public IList<SetConnection> SetInputs => Inputs.Where(x => x is SetConnection).Cast<SetConnection>().ToList();

        /// <summary>
        /// Public connect path; it passes true as the second argument to
        /// ConnectInput&lt;SetConnection&gt;, whereas the Builder variants below pass false.
        /// </summary>
        public virtual void ConnectSetInput(Input input)
        {
            ConnectInput<SetConnection>(input, true);
        }

        public virtual void ConnectSetInput(LogicGate logicGate)
        {
            base.ConnectInput<SetConnection>(logicGate, true);
        }


        
        /// <summary>
        /// Internal builder variant that differs from ConnectSetInput only in passing false as the
        /// second argument.
        /// </summary>
        internal void BuilderConnectSetInput(Input input)
        {
            ConnectInput<SetConnection>(input, false);
        }

       

    internal void BuilderConnectSetInput(LogicGate logicGate)
       {
        base.ConnectInput<SetConnection>(logicGate, false);
        }
    }
}
