namespace Lorvenia.SettingConverter.Rules.Operations
{
    using Lorvenia.SettingConverter.Consts;
    using Lorvenia.SettingConverter.Interface.Rules.Operands;
    using Lorvenia.SettingConverter.Interface.Rules.Units;
    using Lorvenia.SettingConverter.Rules.Consts;
    using System.Collections.Generic;
    using System.Linq;

    /// <summary>
    /// A class providing methods to join a string vector value with a passed separator.
    /// </summary>
    /// <seealso cref="BinaryScalarAbstractOperation" />
    public class BinaryScalarTextOperationJoin : BinaryScalarAbstractOperation
    {
        #region Properties

        /// <summary>
        /// Gets the first operand.
        /// </summary>
        protected IVectorOperand Operand1 => operands[0] as IVectorOperand;

        /// <summary>
        /// Gets the second operand.
        /// </summary>
        protected IScalarOperand Operand2 => operands[1] as IScalarOperand;

        #endregion Properties

        #region Constructors

        /// <summary>
        /// Initializes a new instance of the <see cref="BinaryScalarTextOperationJoin"/> class.
        /// </summary>
        /// <param name="operand1">The first operand.</param>
        /// <param name="operand2">The second operand.</param>
        public BinaryScalarTextOperationJoin(IOperand operand1, IOperand operand2)
            : base(OperandType.Join, operand1, operand2)
        {
            // The vector operand must come first and the separator second. The check runs after
            // the base constructor, so the base class has already stored the operands.
            if (!(operand1 is IVectorOperand) || !(operand2 is IScalarOperand))
            {
                throw NewInvalidOperandTypeException(OperandResultType.Vector, OperandResultType.Scalar);
            }
        }

        #endregion Constructors

        #region IScalarOperand methods

        public override string GetValue()
        {
            // The first operand supplies the items and the second the separator. Example: items a,
            // b, c with separator "-" give "a-b-c". An empty vector gives an empty string.
            IReadOnlyCollection<string> values = Operand1.GetValues();

            return string.Join(Operand2.GetValue(), values);
        }

        /// <summary>
        /// Joined text carries no unit, so the requested unit is ignored.
        /// </summary>
        public override string GetValue(IUnit unit)
        {
            return GetValue();
        }

        #endregion IScalarOperand methods

        #region IOperand methods

        public override string ToFormattedString(OperandFormat format)
        {
            return string.Format(Globals.InternalFormatProvider, RuleConsts.JoinFormat, Operand1.ToFormattedString(format), Operand2.ToFormattedString(format));
        }

        #endregion IOperand methods
    }
}
