/*
 * A base for logic gates whose inputs fall into two groups, AND and OR, each tied to one input
 * index of the function block. The conversion constructors take a gate of another kind and sort
 * its inputs into the two groups by connection type. They then hand the source's output over with
 * ChangeOutputConnection. Connecting and index lookup both route through the subclass-supplied
 * AndSignalIdx and OrSignalIdx. Public Connect* methods and internal Builder* methods differ only
 * in the flag they pass to the inherited generic ConnectInput.
 */
using System.Collections.Generic;
using System.Linq;
using DataModel;
using VelraBex.DomainModel.Logic.Connection;
using VelraBex.DomainModel.Logic.ConcreteLogicGates;
using VelraBex.DomainModel.Logic.Enums;
using VelraBex.DomainModel.Logic.Exceptions;
using VelraBex.Infrastructure.Domain.Logic;

using Signal = DataModel.Matrix.Signal;
using VelraBex.Common;

namespace VelraBex.DomainModel.Logic.Abstract.LogicGates
{
    public abstract class AndOrOrAndLogicGate : LogicGate
    {

        protected AndOrOrAndLogicGate()
        {
        }

        protected AndOrOrAndLogicGate(DataModel.Logic.FunctionBlock functionBlock) : base(functionBlock)
        {
        }

        protected AndOrOrAndLogicGate(AndOrOrAndLogicGate andOrOrAndLogicGate)
            : base(andOrOrAndLogicGate)
        {
            // Inputs are moved before the output, the same order ChangeConnectionsToDefault uses.
            // How an existing AND/OR grouping maps onto this subclass is left to the subclass.
            TransformAndOrOrAndLogicGateInputs(andOrOrAndLogicGate);
            ChangeOutputConnection(andOrOrAndLogicGate);
        }

        protected AndOrOrAndLogicGate(SingleTypeInputLogicGate singleTypeInputLogicGate) : base(singleTypeInputLogicGate)
        {
            // A single-type-input gate has no grouping to preserve, so the subclass decides where
            // its inputs land via TransformDefaultConnection.
            ChangeConnectionsToDefault(singleTypeInputLogicGate);
        }

        protected AndOrOrAndLogicGate(InvertedInputSupportedLogicGate invertedSupportedLogicGate) : base(invertedSupportedLogicGate)
        {
            // Normal inputs go to the AND group and inverted ones to the OR group. Inputs of any
            // other connection type match neither filter and are not transformed here.
            var positiveInputs = invertedSupportedLogicGate.Inputs.Where(x => x is NormalConnection).ToList();
            TransformInputConnections<AndConnection>(invertedSupportedLogicGate, positiveInputs);
            
            var negativeInputs = invertedSupportedLogicGate.Inputs.Where(x => x is InvertedConnection).ToList();
            TransformInputConnections<OrConnection>(invertedSupportedLogicGate, negativeInputs);
            
            ChangeOutputConnection(invertedSupportedLogicGate);
        }

        protected AndOrOrAndLogicGate(RsLogicGate rsLogicGate) : base(rsLogicGate)
        {
            // Set inputs map to AND and reset inputs to OR. The lists are materialised with ToList
            // before each transform call.
            var setInputs = rsLogicGate.Inputs.Where(x => x is SetConnection).ToList();
            TransformInputConnections<AndConnection>(rsLogicGate, setInputs);

            var resetInputs = rsLogicGate.Inputs.Where(x => x is ResetConnection).ToList();
            TransformInputConnections<OrConnection>(rsLogicGate, resetInputs);

            ChangeOutputConnection(rsLogicGate);
        }

        protected AndOrOrAndLogicGate(RsdlLogicGate rsdlLogicGate) : base(rsdlLogicGate)
        {
            var setInputs = rsdlLogicGate.Inputs.Where(x => x is SetConnection).ToList();
            TransformInputConnections<AndConnection>(rsdlLogicGate, setInputs);

            // D inputs join set inputs in the AND group, while load inputs join reset inputs in
            // the OR group.
            var dInputs = rsdlLogicGate.Inputs.Where(x => x is DConnection).ToList();
            TransformInputConnections<AndConnection>(rsdlLogicGate, dInputs);

            var loadInputs = rsdlLogicGate.Inputs.Where(x => x is LoadConnection).ToList();
            TransformInputConnections<OrConnection>(rsdlLogicGate, loadInputs);

            var resetInputs = rsdlLogicGate.Inputs.Where(x => x is ResetConnection).ToList();
            TransformInputConnections<OrConnection>(rsdlLogicGate, resetInputs);

            ChangeOutputConnection(rsdlLogicGate);
        }

        protected AndOrOrAndLogicGate(CtLogicGate ctLogicGate) : base(ctLogicGate)
        {
            var countInputs = ctLogicGate.Inputs.Where(x => x is CountConnection).ToList();
            TransformInputConnections<AndConnection>(ctLogicGate, countInputs);

            var resetInputs = ctLogicGate.Inputs.Where(x => x is ResetConnection).ToList();
            TransformInputConnections<OrConnection>(ctLogicGate, resetInputs);

            ChangeOutputConnection(ctLogicGate);
        }

        protected abstract void TransformAndOrOrAndLogicGateInputs(AndOrOrAndLogicGate logicGate);

        protected abstract void TransformDefaultConnection(LogicGate logicGate);

        /// <summary>
        /// Used when the source gate has no AND/OR meaning. The subclass transform runs first, then
        /// the output is moved.
        /// </summary>
        protected void ChangeConnectionsToDefault(LogicGate logicGate)
        {
            TransformDefaultConnection(logicGate);
            ChangeOutputConnection(logicGate);
        }

        /// <summary>
        /// Builds a new list on every read, so adding to or removing from the result does not
        /// change the gate's connections.
        /// </summary>
        public IList<AndConnection> AndInputs => Inputs.Where(x => x is AndConnection).Cast<AndConnection>().ToList();

        public IList<OrConnection> OrInputs => Inputs.Where(x => x is OrConnection).Cast<OrConnection>().ToList();


        public override int GetConnectionIndex(Input input)
        {
            return GetConnectionIndex((ILogicItem)input);
        }

        public override int GetConnectionIndex(LogicGate logicGate)
        {
            return GetConnectionIndex((ILogicItem)logicGate);
        }

        /// <summary>
        /// Matching uses the exact runtime type, so a type derived from AndConnection or
        /// OrConnection does not match either branch and throws.
        /// </summary>
        public override int GetConnectionIndex(IConnection connection)
        {
            if (connection.GetType() == typeof(AndConnection))
            {
                return AndSignalIdx;
            }

            if (connection.GetType() == typeof(OrConnection))
            {
                return OrSignalIdx;
            }

            throw new LogicException($"Invalid connection for: {GetType()} logic gate", CompilationError.InvalidConnection);
        }

        private int GetConnectionIndex(ILogicItem logicItem)
        {
            // Only the first connection whose In is the item counts. If the same item feeds both
            // groups, the index of whichever group appears first in Inputs is returned.
            var connection = Inputs.FirstOrDefault(x => x.In == logicItem);
            if (connection != null)
            {
                return GetConnectionIndex(connection);
            }

            // An item that feeds this gate through no connection is reported as an
            // InvalidConnection compilation error.
            throw new LogicException($"Invalid connection for: {logicItem} for {GetType()} logic gate", CompilationError.InvalidConnection);
        }


        /// <summary>
        /// AND is tested first. With AndSignalIdx 0 and OrSignalIdx 1, index 0 connects an AND
        /// input, 1 an OR input, and 2 throws. If a subclass returned the same value for both,
        /// every connection would go to AND.
        /// </summary>
        public override void ConnectInput(LogicGate logicGate, int connectionIndex)
        {
            if (connectionIndex == AndSignalIdx)
            {
                ConnectAndInput(logicGate);
            }
            else if (connectionIndex == OrSignalIdx)
            {
                ConnectOrInput(logicGate);
            }
            else
            {
                throw new LogicException($"Invalid connection index:{connectionIndex} for {GetType()} logic gate", CompilationError.InvalidConnection);
            }
        }

        public override void ConnectInput(Input input, int connectionIndex)
        {
            if (connectionIndex == AndSignalIdx)
            {
                ConnectAndInput(input);
            }
            else if (connectionIndex == OrSignalIdx)
            {
                ConnectOrInput(input);
            }
            else
            {
                throw new LogicException($"Invalid connection index:{connectionIndex} for {GetType()} logic gate", CompilationError.InvalidConnection);
            }
        }

        /// <summary>
        /// Public connect methods pass true and the Builder variants pass false. The flag's effect
        /// lies in the inherited ConnectInput.
        /// </summary>
        public virtual void ConnectAndInput(Input input)
        {
            ConnectInput<AndConnection>(input, true);
        }

        public virtual void ConnectOrInput(Input input)
        {
            ConnectInput<OrConnection>(input, true);
        }

        public virtual void ConnectAndInput(LogicGate logicGate)
        {
            ConnectInput<AndConnection>(logicGate, true);
        }

        public virtual void ConnectOrInput(LogicGate logicGate)
        {
            ConnectInput<OrConnection>(logicGate, true);
        }

        internal void BuilderConnectAndInput(Input input)
        {
            ConnectInput<AndConnection>(input, false);
        }

        internal void BuilderConnectOrInput(Input input)
        {
            ConnectInput<OrConnection>(input, false);
        }

        internal virtual void BuilderConnectAndInput(LogicGate logicGate)
        {
            ConnectInput<AndConnection>(logicGate, false);
        }

        internal virtual void BuilderConnectOrInput(LogicGate logicGate)
        {
            ConnectInput<OrConnection>(logicGate, false);
        }

        /// <summary>
        /// Subclasses supply these indices. They drive GetConnectionIndex, ConnectInput and the
        /// AndSignal/OrSignal lookups, so they must match the function block's input layout.
        /// </summary>
        internal abstract int AndSignalIdx { get; }
        internal abstract int OrSignalIdx { get; }

        /// <summary>
        /// Reads the signal at the OR index from the underlying function block on every access.
        /// </summary>
        public Signal OrSignal => FunctionBlock.GetInputSignal(OrSignalIdx);

        public Signal AndSignal => FunctionBlock.GetInputSignal(AndSignalIdx);

    }
}
