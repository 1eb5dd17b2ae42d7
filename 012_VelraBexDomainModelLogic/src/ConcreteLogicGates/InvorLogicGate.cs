using VelraBex.DomainModel.Logic.Abstract.LogicGates;
using VelraBex.Infrastructure.Enums.Logic;

namespace VelraBex.DomainModel.Logic.ConcreteLogicGates
{
	/// <summary>
	/// Inverted-OR counterpart of InvandLogicGate with the same set of conversion constructors,
	/// each delegating straight to the inverted-input-supported base. GateType reports InvOr.
	/// </summary>
	public class InvorLogicGate : InvertedInputSupportedLogicGate
	{
		public InvorLogicGate() : base()
		{
			
		}
		public InvorLogicGate(DataModel.Logic.FunctionBlock functionBlock) : base(functionBlock)
		{

		}
		public InvorLogicGate(SingleTypeInputLogicGate logicGate) : base(logicGate) { }

		public InvorLogicGate(InvertedInputSupportedLogicGate logicGate) : base(logicGate) { }

		public InvorLogicGate(AndOrOrAndLogicGate andOrOrAndLogicGate) : base(andOrOrAndLogicGate)
		{
		}

		public InvorLogicGate(RsLogicGate rsLogicGate) : base(rsLogicGate)
		{
		}

		public InvorLogicGate(CtLogicGate ctLogicGate) : base(ctLogicGate)
		{
		}
		public InvorLogicGate(RsdlLogicGate rsdlLogicGate) : base(rsdlLogicGate)
		{
		}

		public override LogicGateType GateType => LogicGateType.InvOr;
	}
}
