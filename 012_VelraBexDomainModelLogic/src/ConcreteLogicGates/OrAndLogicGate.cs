/*
 * OR-AND gate with two input kinds: Or connections feed function-block signal 0 and And
 * connections feed signal 1, the reverse of AndOrLogicGate. The constructors hand a function block
 * or another gate family to the base class. The two overrides below decide how a source gate's
 * input connections are retyped into Or and And connections.
 */
using DataModel.Matrix;
using VelraBex.DomainModel.Logic.Abstract.LogicGates;
using VelraBex.DomainModel.Logic.Connection;
using VelraBex.Infrastructure.Enums.Logic;
using System.Collections.Generic;

namespace VelraBex.DomainModel.Logic.ConcreteLogicGates
{
  public class OrAndLogicGate : AndOrOrAndLogicGate
	{

		/// <summary>
		/// Signal positions for this gate; they must match the InputTypes entries, and they are
		/// swapped relative to the same constants in AndOrLogicGate.
		/// </summary>
		internal const int OrSignalIndex = 0;
		internal const int AndSignalIndex = 1;

		internal override int OrSignalIdx { get; } = OrSignalIndex;
		internal override int AndSignalIdx { get; } = AndSignalIndex;

		/// <summary>
		/// An OrAndLogicGate Can Be Connected To:
		/// 0. Or input 
		/// 1. And input
		/// </summary>
		public override IDictionary<string, int> InputTypes { get; } = new Dictionary<string, int>
		{
            { "Or", OrSignalIndex},
            { "And", AndSignalIndex},
        };
		public OrAndLogicGate() : base()
		{

		}
        public OrAndLogicGate(DataModel.Logic.FunctionBlock functionBlock) : base(functionBlock)
        {

        }
        public OrAndLogicGate(AndOrOrAndLogicGate andOrOrAndLogicGate) : base(andOrOrAndLogicGate)
		{

		}

		public OrAndLogicGate(SingleTypeInputLogicGate singleTypeInputLogicGate) : base(singleTypeInputLogicGate)
		{

		}

		public OrAndLogicGate(InvertedInputSupportedLogicGate invertedSupportedLogicGate) : base(invertedSupportedLogicGate)
		{

		}

		public OrAndLogicGate(RsLogicGate rsLogicGate) : base(rsLogicGate)
		{
		}

		public OrAndLogicGate(CtLogicGate ctLogicGate) : base(ctLogicGate)
		{
		}
		public OrAndLogicGate(RsdlLogicGate rsdlLogicGate) : base(rsdlLogicGate)
		{
		}

		/// <summary>
		/// Used when the source is another AND-OR or OR-AND gate: it retypes between And and Or
		/// connections in both directions, with the And, Or pairing first, which is the opposite
		/// order to AndOrLogicGate.
		/// </summary>
		protected override void TransformAndOrOrAndLogicGateInputs(AndOrOrAndLogicGate logicGate)
		{
			TransformInputConnections<AndConnection, OrConnection>(logicGate);
			TransformInputConnections<OrConnection, AndConnection>(logicGate);
		}

		/// <summary>
		/// For a source gate without an Or/And split, every input becomes an OrConnection, so all
		/// of them land on signal 0.
		/// </summary>
		protected override void TransformDefaultConnection(LogicGate logicGate)
		{
			TransformInputConnections<OrConnection>(logicGate, logicGate.Inputs);
		}

		public override LogicGateType GateType => LogicGateType.OrAnd;
	}
}
