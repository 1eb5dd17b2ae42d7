/*
 * AND-OR gate with two input kinds: And connections feed function-block signal 0 and Or
 * connections feed signal 1, as both InputTypes and the index properties report. The constructors
 * hand a function block or another gate family to the base class. The two overrides below decide
 * how a source gate's input connections are retyped into And and Or connections.
 */
using DataModel.Matrix;
using VelraBex.DomainModel.Logic.Abstract.LogicGates;
using VelraBex.DomainModel.Logic.Connection;
using VelraBex.Infrastructure.Enums.Logic;
using System.Collections.Generic;

namespace VelraBex.DomainModel.Logic.ConcreteLogicGates
{
	public class AndOrLogicGate : AndOrOrAndLogicGate
	{
		/// <summary>
		/// Signal positions for this gate; OrAndLogicGate uses the reverse order, so these values
		/// must stay in step with the InputTypes entries.
		/// </summary>
		internal const int AndSignalIndex = 0;
		internal const int OrSignalIndex = 1;

		internal override int AndSignalIdx { get; } = AndSignalIndex;
		internal override int OrSignalIdx { get; } = OrSignalIndex;

		/// <summary>
		/// An AndOrLogicGate Can Be Connected To:
		/// 0. And input
		/// 1. Or input 
		/// </summary>
		public override IDictionary<string, int> InputTypes { get; } = new Dictionary<string, int>
		{
            { "And", AndSignalIndex},
            { "Or", OrSignalIndex},
		};

		public AndOrLogicGate() : base()
		{

		}
        public AndOrLogicGate(DataModel.Logic.FunctionBlock functionBlock) : base(functionBlock)
        {

        }
        public AndOrLogicGate(AndOrOrAndLogicGate andOrOrAndLogicGate) : base(andOrOrAndLogicGate)
        {
			
		}
        
        public AndOrLogicGate(SingleTypeInputLogicGate singleTypeInputLogicGate) : base(singleTypeInputLogicGate)
		{
		}

		public AndOrLogicGate(InvertedInputSupportedLogicGate invertedSupportedLogicGate) : base(invertedSupportedLogicGate)
		{

		}
		public AndOrLogicGate(RsLogicGate rsLogicGate) : base(rsLogicGate)
		{
		}

		public AndOrLogicGate(CtLogicGate ctLogicGate) : base(ctLogicGate)
		{
		}
		public AndOrLogicGate(RsdlLogicGate rsdlLogicGate) : base(rsdlLogicGate)
		{
		}
		/// <summary>
		/// Used when the source is another AND-OR or OR-AND gate: it retypes between Or and And
		/// connections in both directions, with the Or, And pairing first. OrAndLogicGate makes the
		/// same two calls in the opposite order.
		/// </summary>
		protected override void TransformAndOrOrAndLogicGateInputs(AndOrOrAndLogicGate logicGate)
		{
			TransformInputConnections<OrConnection, AndConnection>(logicGate);
			TransformInputConnections<AndConnection, OrConnection>(logicGate);
		}
		/// <summary>
		/// For a source gate without an And/Or split, every input becomes an AndConnection, so all
		/// of them land on signal 0.
		/// </summary>
		protected override void TransformDefaultConnection(LogicGate logicGate)
		{
			TransformInputConnections<AndConnection>(logicGate, logicGate.Inputs);
		}

		public override LogicGateType GateType => LogicGateType.AndOr;
	}
}
