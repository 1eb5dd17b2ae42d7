using Lorvenia.SettingConverter.Consts;
using Lorvenia.SettingConverter.Interface.Rules.Operands;
using Lorvenia.SettingConverter.Properties;
using System.Collections.Generic;


namespace Lorvenia.SettingConverter.Rules.Operations
{
    /// <summary>
    /// A base class for vector operands that apply an operation on two operands.
    /// </summary>
    public abstract class BinaryVectorAbstractOperation : BinaryAbstractOperation, IVectorOperand
    {
        #region Constructors

        /// <summary>
        /// Initializes a new instance of the <see cref="BinaryVectorAbstractOperation"/> class.
        /// </summary>
        /// <param name="type">The type.</param>
        /// <param name="operand1">The first operand.</param>
        /// <param name="operand2">The second operand.</param>
        protected BinaryVectorAbstractOperation(OperandType type, IOperand operand1, IOperand operand2)
            : base(OperandResultType.Vector, type, operand1, operand2)
        {
        }

        #endregion Constructors

        #region IVectorOperand methods

        /// <summary>
        /// Items are rebuilt from the operands on every call. Nothing is cached, so each read
        /// reflects the current operand values.
        /// </summary>
        public virtual IReadOnlyCollection<string> GetValues()
        {
            List<string> result = GetItems();

            return result;
        }

        public abstract List<string> GetItems();

        /// <summary>
        /// Each indexed read recomputes the whole item list. Reading n items one by one performs n
        /// full evaluations.
        /// </summary>
        public virtual string GetValue(int index)
        {
            List<string> items = GetItems();

            // An index equal to or above the count is reported as an expression error that
            // includes both the index and the count.
            if (index >= items.Count)
            {
                throw new ExpressionException(ExpressionExceptionType.IndexOutOfRangeException, string.Format(Globals.ErrorMessageFormatProvider, Resources.IndexOutOfRange, index, items.Count));
            }

            return items[index];
        }

        /// <summary>
        /// The result is derived from other operands, so it cannot be written, and numeric reads
        /// per item are not supported either.
        /// </summary>
        public virtual bool SetValue(int index, string value)
        {
            throw new ExpressionException(ExpressionExceptionType.InvalidOperationException, string.Format(Globals.ErrorMessageFormatProvider, Resources.InvalidOperation, nameof(BinaryVectorAbstractOperation), nameof(SetValue)));
        }

        public virtual int GetIntValue(int index)
        {
            throw new ExpressionException(ExpressionExceptionType.InvalidOperationException, string.Format(Globals.ErrorMessageFormatProvider, Resources.InvalidOperation, nameof(BinaryVectorAbstractOperation), nameof(GetIntValue)));
        }

        public virtual uint GetUIntValue(int index)
        {
            throw new ExpressionException(ExpressionExceptionType.InvalidOperationException, string.Format(Globals.ErrorMessageFormatProvider, Resources.InvalidOperation, nameof(BinaryVectorAbstractOperation), nameof(GetUIntValue)));
        }

        public virtual double GetDoubleValue(int index)
        {
            throw new ExpressionException(ExpressionExceptionType.InvalidOperationException, string.Format(Globals.ErrorMessageFormatProvider, Resources.InvalidOperation, nameof(BinaryVectorAbstractOperation), nameof(GetDoubleValue)));
        }

        /// <summary>
        /// Checks if a text value is present in the operand's items.
        /// </summary>
        /// <param name="value">The value to find.</param>
        /// <returns><c>true</c> if the operand contains the searched value; <c>false</c> otherwise.</returns>
        public virtual bool Contains(string value)
        {
            // A linear, case-sensitive search over freshly computed items.
            return GetItems().Contains(value);
        }

        #endregion IVectorOperand methods
    }
}
