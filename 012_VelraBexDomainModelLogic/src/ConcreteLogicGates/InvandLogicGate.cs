/*
 * Inverted-AND gate on the inverted-input-supported base. It adds nothing beyond reporting InvAnd
 * as its gate type. Each constructor only passes a function block, or a gate of another family, to
 * the matching base constructor for conversion.
 */
using VelraBex.DomainModel.Logic.Abstract.LogicGates;
using VelraBex.Infrastructure.Enums.Logic;

namespace VelraBex.DomainModel.Logic.ConcreteLogicGates
{
	public class InvandLogicGate : InvertedInputSupportedLogicGate
	{
		public InvandLogicGate() : base()
		{

		}
        public InvandLogicGate(DataModel.Logic.FunctionBlock functionBlock) : base(functionBlock)
        {

        }
        public InvandLogicGate(SingleTypeInputLogicGate logicGate) : base(logicGate) { }

		public InvandLogicGate(InvertedInputSupportedLogicGate logicGate) : base(logicGate) { }

		public InvandLogicGate(AndOrOrAndLogicGate andOrOrAndLogicGate) : base(andOrOrAndLogicGate)
		{
		}

		public InvandLogicGate(RsLogicGate rsLogicGate) : base(rsLogicGate)
		{
		}

		public InvandLogicGate(CtLogicGate ctLogicGate) : base(ctLogicGate)
		{
		}
		public InvandLogicGate(RsdlLogicGate rsdlLogicGate) : base(rsdlLogicGate)
		{
		}

		public override LogicGateType GateType => LogicGateType.InvAnd;
	}
}
