/*
 * Adds reset inputs to a logic gate. Public and internal builder methods attach an Input or
 * another gate as a ResetConnection through the base ConnectInput helper, and ResetInputs filters
 * Inputs down to those connections.
 */
using System.Collections.Generic;
using System.Linq;
using VelraBex.DomainModel.Logic.Connection;
using VelraBex.Infrastructure.Domain.Logic;
using DataModel.Logic;

namespace VelraBex.DomainModel.Logic.Abstract.LogicGates
{
    public abstract class ResetLogicGate : LogicGate
    {
        protected ResetLogicGate()
        {
        }

        protected ResetLogicGate(LogicGate logicGate) : base(logicGate)
        {
        }

        protected ResetLogicGate(FunctionBlock functionBlock) : base(functionBlock)
        {
        }
        /// <summary>
        /// Builds a new list on every read. Changes to the returned list do not reach Inputs.
        /// </summary>
        public IList<ResetConnection> ResetInputs =>
            Inputs.Where(x => x is ResetConnection).Cast<ResetConnection>().ToList();

        public virtual void ConnectResetInput(Input input)
        {
            ConnectInput<ResetConnection>(input);
        }

        public virtual void ConnectResetInput(LogicGate logicGate)
        {
            ConnectInput<ResetConnection>(logicGate);
        }

        /// <summary>
        /// Internal builder variant that passes false to the base helper.
        /// </summary>
        internal void BuilderConnectResetInput(Input input)
        {
            ConnectInput<ResetConnection>(input, false);
        }

        internal void BuilderConnectResetInput(LogicGate logicGate)
        {
            ConnectInput<ResetConnection>(logicGate, false);
        }
    }
}
