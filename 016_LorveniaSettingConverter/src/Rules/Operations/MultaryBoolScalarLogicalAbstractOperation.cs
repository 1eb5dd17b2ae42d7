using System.Collections.Generic;
using System.Linq;
using Lorvenia.SettingConverter.Consts;
using Lorvenia.SettingConverter.Interface.Rules.Operands;
using Lorvenia.SettingConverter.Properties;

namespace Lorvenia.SettingConverter.Rules.Operations
{
    /// <summary>
    /// Logical operation over any number of bool operands, with a bool result.
    /// </summary>
    public abstract class MultaryBoolScalarLogicalAbstractOperation : MultaryAbstractOperation, IBoolScalarOperand
    {
        protected MultaryBoolScalarLogicalAbstractOperation(OperandType type, IEnumerable<IOperand> operands) : base(OperandResultType.BoolScalar, type, operands)
        {
            if (operands.Any(x => !(x is IBoolScalarOperand)))
            {
                throw NewInvalidOperandTypeException(Enumerable.Repeat(OperandResultType.BoolScalar, operands.Count()));
            }
        }

        public abstract bool GetBoolValue();

        public string GetValue()
        {
            return GetBoolValue().ToString(Globals.InternalFormatProvider).ToLowerInvariant();
        }

        public bool SetValue(string value)
        {
            throw new ExpressionException(ExpressionExceptionType.InvalidOperationException, string.Format(Globals.ErrorMessageFormatProvider, Resources.InvalidOperation, nameof(MultaryBoolScalarLogicalAbstractOperation), nameof(SetValue)));
        }

        protected IBoolScalarOperand GetTypedOperand(int index) => GetOperand(index) as IBoolScalarOperand;
    }
}
