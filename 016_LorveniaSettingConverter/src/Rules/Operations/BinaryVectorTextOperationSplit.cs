namespace Lorvenia.SettingConverter.Rules.Operations
{
    using Lorvenia.SettingConverter.Consts;
    using Lorvenia.SettingConverter.Interface.Rules.Operands;
    using Lorvenia.SettingConverter.Rules.Consts;
    using System.Collections.Generic;
    using System.Linq;

    /// <summary>
    /// A class providing methods to split a string value based on a passed separator value.
    /// <para>
    /// The resulting vector contains values from the first scalar operand split using the second scalar operand as a separator.
    /// </para>
    /// </summary>
    /// <seealso cref="BinaryVectorAbstractOperation" />
    public class BinaryVectorTextOperationSplit : BinaryVectorAbstractOperation
    {
        #region Properties

        /// <summary>
        /// Gets the first operand.
        /// </summary>
        protected IScalarOperand Operand1 => operands[0] as IScalarOperand;

        /// <summary>
        /// Gets the second operand.
        /// </summary>
        protected IScalarOperand Operand2 => operands[1] as IScalarOperand;

        #endregion Properties

        #region Constructors

        /// <summary>
        /// Initializes a new instance of the <see cref="BinaryVectorTextOperationSplit"/> class.
        /// </summary>
        /// <param name="operand1">The first operand.</param>
        /// <param name="operand2">The second operand.</param>
        public BinaryVectorTextOperationSplit(IOperand operand1, IOperand operand2)
            : base(OperandType.Split, operand1, operand2)
        {
            // Both operands must be scalars: the text to split first and the separator string
            // second.
            if (!(operand1 is IScalarOperand) || !(operand2 is IScalarOperand))
            {
                throw NewInvalidOperandTypeException(OperandResultType.Scalar, OperandResultType.Scalar);
            }
        }

        #endregion Constructors

        #region IVectorOperand methods

        public override List<string> GetItems()
        {
            string value1 = Operand1.GetValue();
            string value2 = Operand2.GetValue();

            // The whole second value is one multi-character separator, and empty pieces are
            // dropped. Example: "a,,b," split by "," gives a and b, not four items.
            return value1.Split(new[] { value2 }, System.StringSplitOptions.RemoveEmptyEntries).ToList();
        }

        #endregion IVectorOperand methods

        #region IOperand methods

        public override string ToFormattedString(OperandFormat format)
        {
            return string.Format(Globals.InternalFormatProvider, RuleConsts.SplitFormat, Operand1.ToFormattedString(format), Operand2.ToFormattedString(format));
        }

        #endregion IOperand methods
    }
}
