using Lorvenia.SettingConverter.Interface.Rules.Operands;

namespace Lorvenia.SettingConverter.Rules.Operations
{
    /// <summary>
    ///     Represents a relational operation with logical value as result and bool operands.
    /// </summary>
    public abstract class BinaryBoolScalarRelationalAbstractOperation : BinaryBoolScalarAbstractOperation
    {
        #region Properties

        /// <summary>
        ///     First operand.
        /// </summary>
        protected IScalarOperand Operand1
        {
            // Returns null for a non-scalar operand, but the constructor rejects those, so this is
            // never null after construction.
            get { return operands[0] as IScalarOperand; }
        }

        /// <summary>
        ///     Second operand.
        /// </summary>
        protected IScalarOperand Operand2
        {
            get { return operands[1] as IScalarOperand; }
        }

        /// <summary>
        ///     Use of numeric comparison or not.
        /// </summary>
        protected bool UseNumericComparison
        {
            // Numeric comparison is allowed only when neither operand is a string or
            // boolean scalar literal; variables and computed operations are still
            // eligible.
            get { return Operand1.Type != OperandType.StringScalarValue && Operand2.Type != OperandType.StringScalarValue && Operand1.Type != OperandType.BooleanScalarValue && Operand2.Type != OperandType.BooleanScalarValue; }
        }

        #endregion Properties

        #region Constructors

        /// <summary>
        ///     Constructor of class.
        /// </summary>
        /// <param name="type">Operand type.</param>
        /// <param name="operand1">First operand.</param>
        /// <param name="operand2">Second operand.</param>
        protected BinaryBoolScalarRelationalAbstractOperation(OperandType type, IOperand operand1, IOperand operand2)
            : base(type, operand1, operand2)
        {
            // Check operands
            if (!(operand1 is IScalarOperand && operand2 is IScalarOperand))
            {
                // Both operands must be scalar; the operand types are checked once at construction
                // so evaluation can assume scalar access.
                throw NewInvalidOperandTypeException(OperandResultType.Scalar, OperandResultType.Scalar);
            }
        }

        #endregion Constructors
    }
}
