/*
 * Base for gates with one input slot, index 0, to which every connect call and index lookup
 * resolves. The copy constructor converts all of the source gate's inputs into normal connections
 * and then calls ChangeOutputConnection on the source. Index-based connects accept only 0 and
 * throw LogicException with InvalidConnection for anything else.
 */
using System.Collections.Generic;
using VelraBex.DomainModel.Logic.Connection;
using VelraBex.DomainModel.Logic.Enums;
using VelraBex.DomainModel.Logic.Exceptions;
using VelraBex.Infrastructure.Domain.Logic;
using DataModel.Logic;
using DataModel.Matrix;

namespace VelraBex.DomainModel.Logic.Abstract.LogicGates
{
    public abstract class SingleTypeInputLogicGate : LogicGate
    {
        /// <summary>
        /// Slot index shared with InvertedInputSupportedLogicGate, which uses it for its normal
        /// slot.
        /// </summary>
        internal const int NormalSignalIndex = 0;

        public override IDictionary<string, int> InputTypes { get; } = new Dictionary<string, int>
        {
            {"Normal", NormalSignalIndex}
        };

        protected SingleTypeInputLogicGate()
        {
        }

        protected SingleTypeInputLogicGate(LogicGate logicGate) : base(logicGate)
        {
            // Every input is converted, whatever its connection type, because this gate has no
            // other slot.
            TransformInputConnections<NormalConnection>(logicGate, logicGate.Inputs);
            ChangeOutputConnection(logicGate);
        }

        protected SingleTypeInputLogicGate(FunctionBlock functionBlock) : base(functionBlock)
        {
        }

        public Signal InputSignal => FunctionBlock.GetInputSignal(NormalSignalIndex);

        public void ConnectInput(Input input)
        {
            ConnectInput<NormalConnection>(input);
        }

        /// <summary>
        /// Index 1 throws here, although an InvertedInputSupportedLogicGate would accept it.
        /// </summary>
        public override void ConnectInput(Input input, int connectionIndex)
        {
            if (connectionIndex == NormalSignalIndex)
            {
                ConnectInput(input);
                return;
            }

            throw new LogicException($"Invalid connection index:{connectionIndex} for {GetType()} logic gate",
                CompilationError.InvalidConnection);
        }

        public override void ConnectInput(LogicGate logicGate, int connectionIndex)
        {
            if (connectionIndex == NormalSignalIndex)
            {
                ConnectInput(logicGate);
                return;
            }

            throw new LogicException($"Invalid connection index:{connectionIndex} for {GetType()} logic gate",
                CompilationError.InvalidConnection);
        }

        /// <summary>
        /// Returns 0 without inspecting the argument, so even a gate that is not connected gets 0.
        /// </summary>
        public override int GetConnectionIndex(LogicGate logicGate)
        {
            return GetConnectionIndex();
        }

        public override int GetConnectionIndex(Input input)
        {
            return GetConnectionIndex();
        }

        public override int GetConnectionIndex(IConnection connection)
        {
            return GetConnectionIndex();
        }

        private int GetConnectionIndex()
        {
            return NormalSignalIndex;
        }

        public void ConnectInput(LogicGate logicGate)
        {
            ConnectInput<NormalConnection>(logicGate);
        }

        /// <summary>
        /// Internal builder variant that passes false to the base ConnectInput helper.
        /// </summary>
        internal void BuilderConnectInput(Input input)
        {
            ConnectInput<NormalConnection>(input, false);
        }

        internal void BuilderConnectInput(LogicGate logicGate)
        {
            ConnectInput<NormalConnection>(logicGate, false);
        }
    }
}
