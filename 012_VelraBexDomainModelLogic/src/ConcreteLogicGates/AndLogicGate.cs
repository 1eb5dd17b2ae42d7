/*
 * AND gate built on the single-input-type base, with an IsIntermediateGate flag that only the bool
 * constructor can set and TransformToNormalAndGate clears.
 */
using DataModel.Matrix;
using VelraBex.DomainModel.Logic.Abstract.LogicGates;
using VelraBex.Infrastructure.Enums.Logic;

namespace VelraBex.DomainModel.Logic.ConcreteLogicGates
{
    public class AndLogicGate : SingleTypeInputLogicGate
	{
		public bool IsIntermediateGate { get; private set; } = false;

		public AndLogicGate(bool isIntermediateGate = false)
		{
			IsIntermediateGate = isIntermediateGate;
		}

		/// <summary>
		/// A call with no arguments binds to the parameterless constructor instead; passing null
		/// skips SetBlockIndex, and IsIntermediateGate stays false here.
		/// </summary>
		public AndLogicGate(int? blockIndex = default)
			: base()
		{
			if (blockIndex.HasValue)
			{
				SetBlockIndex(blockIndex.Value); 
			}
		}
		public AndLogicGate(): base()
		{

		}
        public AndLogicGate(DataModel.Logic.FunctionBlock functionBlock) : base(functionBlock)
        {

        }
        public AndLogicGate(LogicGate logicGate) : base(logicGate)
		{
		}

		public override LogicGateType GateType => LogicGateType.And;
        public void TransformToNormalAndGate()
		{
			IsIntermediateGate = false;
		}
	}
}
