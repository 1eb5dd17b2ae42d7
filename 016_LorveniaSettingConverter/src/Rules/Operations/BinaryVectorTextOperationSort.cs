using Lorvenia.SettingConverter.Consts;
using Lorvenia.SettingConverter.Interface.Rules.Operands;
using Lorvenia.SettingConverter.Rules.Consts;
using Lorvenia.SettingConverter.Tools;
using System.Collections.Generic;
using System.Linq;

namespace Lorvenia.SettingConverter.Rules.Operations
{
    /// <summary>
    /// A class providing methods to sort string vector operands values based on a second string vector operand order.
    /// <para>
    /// The resulting vector contains values from the first vector sorted using the second vector as a reference.
    /// </para>
    /// </summary>
    /// <seealso cref="BinaryVectorAbstractOperation" />
    public class BinaryVectorTextOperationSort : BinaryVectorAbstractOperation
    {
        #region Properties

        /// <summary>
        /// Gets the first operand.
        /// </summary>
        protected IVectorOperand Operand1 => operands[0] as IVectorOperand;

        /// <summary>
        /// Gets the second operand.
        /// </summary>
        protected IVectorOperand Operand2 => operands[1] as IVectorOperand;

        #endregion Properties

        #region Constructors

        /// <summary>
        /// Initializes a new instance of the <see cref="BinaryVectorTextOperationSort"/> class.
        /// </summary>
        /// <param name="operand1">The first operand.</param>
        /// <param name="operand2">The second operand.</param>
        public BinaryVectorTextOperationSort(IOperand operand1, IOperand operand2)
            : base(OperandType.Sort, operand1, operand2)
        {
            // Both operands must be vectors. The first holds the values to order and the second
            // gives the reference order.
            if (!(operand1 is IVectorOperand) || !(operand2 is IVectorOperand))
            {
                throw NewInvalidOperandTypeException(OperandResultType.Vector, OperandResultType.Vector);
            }
        }

        #endregion Constructors

        #region IVectorOperand methods

        public override List<string> GetItems()
        {
            IReadOnlyCollection<string> values1 = Operand1.GetValues();
            // The comparer is built from the reference values on every evaluation, so changes to
            // the reference vector take effect at the next call.
            var comparer = new StringEnumComparer(Operand2.GetValues());

            // OrderBy is a stable sort, so values the comparer ranks as equal keep their original
            // relative order.
            return values1.OrderBy(x => x, comparer).ToList();
        }

        #endregion IVectorOperand methods

        #region IOperand methods

        public override string ToFormattedString(OperandFormat format)
        {
            return string.Format(Globals.InternalFormatProvider, RuleConsts.SortFormat, Operand1.ToFormattedString(format), Operand2.ToFormattedString(format));
        }

        #endregion IOperand methods
    }
}
