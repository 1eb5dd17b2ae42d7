/*
 * OR gate on the single-input-type base; its constructors pass a function block or any existing
 * LogicGate to the base, and GateType reports Or.
 */
using VelraBex.DomainModel.Logic.Abstract.LogicGates;
using VelraBex.Infrastructure.Enums.Logic;

namespace VelraBex.DomainModel.Logic.ConcreteLogicGates
{
    public class OrLogicGate : SingleTypeInputLogicGate
	{
		public OrLogicGate(): base()
		{

		}
        public OrLogicGate(DataModel.Logic.FunctionBlock functionBlock) : base(functionBlock)
        {

        }
        public OrLogicGate(LogicGate logicGate) : base(logicGate) { }

		public override LogicGateType GateType => LogicGateType.Or;
	}
}
