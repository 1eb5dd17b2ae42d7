using Lorvenia.SettingConverter.Interface.Rules.Operands;

namespace Lorvenia.SettingConverter.Rules.Parser
{
	/// <summary>
	/// One kind of item of an expression: its type, the item types it may follow, its precedence,
	/// associativity and, for operators and functions, the operation it builds and its arity.
	/// </summary>
	public class ExpressionItem
	{
		#region Public accessors

		public ExpressionItemType Type { get; }

		public ExpressionItemType Predecessors { get; }

		public ExpressionItemPrecedence Precedence { get; }

		public ExpressionItemAssociativity Associativity { get; }

		public OperandType OperationType { get; }

		/// <summary>
		/// Number of operands the operation takes; grows while the parser reads a repeated
		/// operator or the arguments of a function.
		/// </summary>
		public int OperationArity { get; set; }

		#endregion

		#region Constructors

		public ExpressionItem(ExpressionItemType type, ExpressionItemType predecessors, ExpressionItemPrecedence precedence,
			ExpressionItemAssociativity associativity, OperandType operationType, int operationArity)
		{
			Type = type;
			Predecessors = predecessors;
			Precedence = precedence;
			Associativity = associativity;
			OperationType = operationType;
			OperationArity = operationArity;
		} // ExpressionItem

		public ExpressionItem(ExpressionItem item)
			: this(item.Type, item.Predecessors, item.Precedence, item.Associativity, item.OperationType, item.OperationArity)
		{
		} // ExpressionItem

		#endregion
	} // ExpressionItem
} // Lorvenia.SettingConverter.Rules.Parser
