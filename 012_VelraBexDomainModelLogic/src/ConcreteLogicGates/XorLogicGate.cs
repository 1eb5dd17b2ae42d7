/*
 * XOR gate on the single-input-type base; GateType reports Xor.
 */
using VelraBex.DomainModel.Logic.Abstract.LogicGates;
using VelraBex.Infrastructure.Enums.Logic;

namespace VelraBex.DomainModel.Logic.ConcreteLogicGates
{
    public class XorLogicGate : SingleTypeInputLogicGate
    {

		/// <summary>
		/// With no parameterless constructor, a call with no arguments lands here with null, and
		/// SetBlockIndex is then skipped.
		/// </summary>
		public XorLogicGate(int? blockIndex = default)
			: base()
		{
			if (blockIndex.HasValue)
			{
				SetBlockIndex(blockIndex.Value); 
			}
		}
		public XorLogicGate(DataModel.Logic.FunctionBlock functionBlock) : base(functionBlock)
		{

		}
		public XorLogicGate(LogicGate logicGate) : base(logicGate)
        {
     
        }

        public override LogicGateType GateType
        { 
            get { return LogicGateType.Xor; }
        }


    }


}
