/*
 * Gives a logic gate two input slots, index 0 for normal signals and index 1 for inverted ones,
 * and sends each connect request to the matching connection type. The copy constructors sort the
 * source gate's inputs by connection type, turn each group into normal or inverted connections,
 * and then call ChangeOutputConnection on the source. Index lookups find the first input whose In
 * refers to the given item and map its connection type back to a slot. The Builder methods call
 * the same base helpers with an extra false argument.
 */
using System.Collections.Generic;
using System.Linq;
using VelraBex.DomainModel.Logic.Connection;
using VelraBex.DomainModel.Logic.Exceptions;
using DataModel.Logic;
using DataModel.Matrix;
using VelraBex.DomainModel.Logic.Enums;
using VelraBex.DomainModel.Logic.ConcreteLogicGates;
using VelraBex.Infrastructure.Domain.Logic;

namespace VelraBex.DomainModel.Logic.Abstract.LogicGates
{
    public abstract class InvertedInputSupportedLogicGate : LogicGate
    {
        /// <summary>
        /// Slot index for inverted inputs. It sits beside NormalSignalIndex (0) from
        /// SingleTypeInputLogicGate, and both GetConnectionIndex and the index-based ConnectInput
        /// overloads compare against these two values.
        /// </summary>
        internal const int InvertingSignalIndex = 1;

        /// <summary>
        /// Replaces the single-entry table of SingleTypeInputLogicGate: "Normal" maps to 0 and
        /// "Inverted" to 1. The initializer runs per instance, so each gate holds its own
        /// dictionary.
        /// </summary>
        public override IDictionary<string, int> InputTypes { get; } = new Dictionary<string, int>
        {
            {"Normal", SingleTypeInputLogicGate.NormalSignalIndex},
            {"Inverted", InvertingSignalIndex}
        };


        protected InvertedInputSupportedLogicGate()
        {
        }

        protected InvertedInputSupportedLogicGate(FunctionBlock functionBlock) : base(functionBlock)
        {
        }

        /// <summary>
        /// A single-type gate has only a normal slot, so every one of its inputs becomes a normal
        /// connection here.
        /// </summary>
        protected InvertedInputSupportedLogicGate(SingleTypeInputLogicGate logicGate) : base(logicGate)
        {            
            TransformInputConnections<NormalConnection>(logicGate, logicGate.Inputs);
            ChangeOutputConnection(logicGate);
        }

        protected InvertedInputSupportedLogicGate(InvertedInputSupportedLogicGate invertedInputSupportedLogicGate) : base(invertedInputSupportedLogicGate)
        {            
            // Each input stays on its own slot: normal inputs stay normal here and inverted inputs
            // stay inverted below. Inputs of any other connection type are not passed on.
            var normalConnections = invertedInputSupportedLogicGate.Inputs.Where(x => x is NormalConnection).ToList();
            TransformInputConnections<NormalConnection>(invertedInputSupportedLogicGate, normalConnections);

            var inverterConnections = invertedInputSupportedLogicGate.Inputs.Where(x => x is InvertedConnection).ToList();
            TransformInputConnections<InvertedConnection>(invertedInputSupportedLogicGate, inverterConnections);
            ChangeOutputConnection(invertedInputSupportedLogicGate);
        }
        protected InvertedInputSupportedLogicGate(AndOrOrAndLogicGate andOrOrAndLogicGate) : base(andOrOrAndLogicGate)
        {
            // AND inputs go to the normal slot and OR inputs to the inverted slot. The two lists
            // are filtered separately so that each is transformed to its own type.
            var andConnections = andOrOrAndLogicGate.Inputs.Where(x => x is AndConnection).ToList();
            TransformInputConnections<NormalConnection>(andOrOrAndLogicGate, andConnections);

            var orConnections = andOrOrAndLogicGate.Inputs.Where(x => x is OrConnection).ToList();
            TransformInputConnections<InvertedConnection>(andOrOrAndLogicGate, orConnections);
            ChangeOutputConnection(andOrOrAndLogicGate);
        }
        protected InvertedInputSupportedLogicGate(RsLogicGate rsLogicGate) : base(rsLogicGate)
        {
            // Set inputs map to the normal slot and reset inputs to the inverted slot.
            var setConnections = rsLogicGate.Inputs.Where(x => x is SetConnection).ToList();
            TransformInputConnections<NormalConnection>(rsLogicGate, setConnections);

            var resetConnections = rsLogicGate.Inputs.Where(x => x is ResetConnection).ToList();
            TransformInputConnections<InvertedConnection>(rsLogicGate, resetConnections);
            ChangeOutputConnection(rsLogicGate);
        }
        protected InvertedInputSupportedLogicGate(CtLogicGate ctLogicGate) : base(ctLogicGate)
        {
            // Count inputs become normal and reset inputs become inverted.
            var ctConnections = ctLogicGate.Inputs.Where(x => x is CountConnection).ToList();
            TransformInputConnections<NormalConnection>(ctLogicGate, ctConnections);

            var resetConnections = ctLogicGate.Inputs.Where(x => x is ResetConnection).ToList();
            TransformInputConnections<InvertedConnection>(ctLogicGate, resetConnections);
            ChangeOutputConnection(ctLogicGate);
        }
        protected InvertedInputSupportedLogicGate(RsdlLogicGate rsdlLogicGate) : base(rsdlLogicGate)
        {
            // Set and D inputs both land on the normal slot, while load and reset inputs land on
            // the inverted slot. The normal groups are transformed first.
            var setConnections = rsdlLogicGate.Inputs.Where(x => x is SetConnection).ToList();
            TransformInputConnections<NormalConnection>(rsdlLogicGate, setConnections);

            var dConnections = rsdlLogicGate.Inputs.Where(x => x is DConnection).ToList();
            TransformInputConnections<NormalConnection>(rsdlLogicGate, dConnections);

            var loadConnections = rsdlLogicGate.Inputs.Where(x => x is LoadConnection).ToList();
            TransformInputConnections<InvertedConnection>(rsdlLogicGate, loadConnections);


            var resetConnections = rsdlLogicGate.Inputs.Where(x => x is ResetConnection).ToList();
            TransformInputConnections<InvertedConnection>(rsdlLogicGate, resetConnections);
            ChangeOutputConnection(rsdlLogicGate);
        }

        /// <summary>
        /// Reads slot 0 of the backing FunctionBlock.
        /// </summary>
        public Signal NormalSignal => FunctionBlock.GetInputSignal(SingleTypeInputLogicGate.NormalSignalIndex);

        public Signal InvertingSignal => FunctionBlock.GetInputSignal(InvertingSignalIndex);

        /// <summary>
        /// Builds a new filtered list on every read, so adding to the returned list leaves Inputs
        /// unchanged.
        /// </summary>
        public IList<NormalConnection> NormalInputs =>
            Inputs.Where(x => x is NormalConnection).Cast<NormalConnection>().ToList();

        public IList<InvertedConnection> InvertedInputs =>
            Inputs.Where(x => x is InvertedConnection).Cast<InvertedConnection>().ToList();

        /// <summary>
        /// Attaches a plain Input to slot 0 by validating it and then adding it as a
        /// NormalConnection. ConnectInput(Input, int) dispatches here for index 0.
        /// </summary>
        public virtual void ConnectInput(Input input)
        {
            ValidateInputConnection<NormalConnection>(input);
            AddInputConnection<NormalConnection>(input);
        }

        public virtual void ConnectInvertedInput(Input input)
        {
            ValidateInputConnection<InvertedConnection>(input);
            AddInputConnection<InvertedConnection>(input);
        }

        /// <summary>
        /// A gate source goes through the base ConnectInput&lt;T&gt; helper, which has no separate
        /// ValidateInputConnection call here.
        /// </summary>
        public virtual void ConnectInput(LogicGate logicGate)
        {
            ConnectInput<NormalConnection>(logicGate);
        }

        public virtual void ConnectInvertedInput(LogicGate logicGate)
        {
            ConnectInput<InvertedConnection>(logicGate);
        }

        public override int GetConnectionIndex(Input input)
        {
            return GetConnectionIndex(input as ILogicItem);
        }

        public override int GetConnectionIndex(LogicGate logicGate)
        {
            return GetConnectionIndex(logicGate as ILogicItem);
        }

        /// <summary>
        /// A null connection, and any type that is not exactly InvertedConnection, both give slot
        /// 0. The check compares exact runtime types, so a subclass of InvertedConnection would
        /// report 0.
        /// </summary>
        public override int GetConnectionIndex(IConnection connection)
        {
            if (connection == null)
            {
                return SingleTypeInputLogicGate.NormalSignalIndex;
            }

            if (connection.GetType() == typeof(InvertedConnection))
            {
                return InvertingSignalIndex;
            }

            return SingleTypeInputLogicGate.NormalSignalIndex;
        }

        /// <summary>
        /// Matches each connection's In by reference and takes the first hit. If the item is not
        /// among Inputs, found is null and the result is 0. If the same item feeds both slots, the
        /// earlier connection in Inputs decides.
        /// </summary>
        private int GetConnectionIndex(ILogicItem logicItem)
        {
            var found = Inputs.FirstOrDefault(x => ReferenceEquals(x.In, logicItem));
            return GetConnectionIndex(found);
        }

        /// <summary>
        /// Index 0 calls ConnectInput and index 1 calls ConnectInvertedInput, so subclass overrides
        /// of those virtual methods apply. Any other index, for example 2, throws LogicException
        /// with InvalidConnection.
        /// </summary>
        public override void ConnectInput(Input input, int connectionIndex)
        {
            if (connectionIndex == SingleTypeInputLogicGate.NormalSignalIndex)
            {
                ConnectInput(input);
                return;
            }

            if (connectionIndex == InvertingSignalIndex)
            {
                ConnectInvertedInput(input);
                return;
            }

            throw new LogicException($"Invalid connection index:{connectionIndex} for {GetType()} logic gate",
                CompilationError.InvalidConnection);
        }

        /// <summary>
        /// Same dispatch as the Input overload, but it calls the LogicGate overloads.
        /// </summary>
        public override void ConnectInput(LogicGate logicGate, int connectionIndex)
        {
            if (connectionIndex == SingleTypeInputLogicGate.NormalSignalIndex)
            {
                ConnectInput(logicGate);
                return;
            }

            if (connectionIndex == InvertingSignalIndex)
            {
                ConnectInvertedInput(logicGate);
                return;
            }

            throw new LogicException($"Invalid connection index:{connectionIndex} for {GetType()} logic gate",
                CompilationError.InvalidConnection);
        }

        /// <summary>
        /// Same validation and connection type as ConnectInput(Input), but AddInputConnection
        /// receives false.
        /// </summary>
        public virtual void BuilderConnectInput(Input input)
        {
            ValidateInputConnection<NormalConnection>(input);
            AddInputConnection<NormalConnection>(input, false);
        }

        public virtual void BuilderConnectInput(LogicGate logicGate)
        {
            ConnectInput<NormalConnection>(logicGate, false);
        }

        /// <summary>
        /// Builder counterpart of ConnectInvertedInput(Input), passing false to AddInputConnection.
        /// </summary>
        public virtual void BuilderConnectInvertedInput(Input input)
        {
            ValidateInputConnection<InvertedConnection>(input);
            AddInputConnection<InvertedConnection>(input, false);
        }

        public virtual void BuilderConnectInvertedInput(LogicGate logicGate)
        {
            ConnectInput<InvertedConnection>(logicGate, false);
        }
    }
}
