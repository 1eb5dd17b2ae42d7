/*
 * Common base for expression operands. It holds arity, result type and operand type, which the
 * constructor sets once, plus a unit that starts as a fresh Unit. Subclasses supply the text form,
 * and ToString routes through it with the Generic format.
 */
using Lorvenia.SettingConverter.Interface.Rules.Operands;
using Lorvenia.SettingConverter.Interface.Rules.Units;
using Lorvenia.SettingConverter.Rules.Units;

namespace Lorvenia.SettingConverter.Rules.Operands
{
    using Consts = Lorvenia.SettingConverter.Consts;

    public abstract class Operand : IOperand
    {
        public OperandArity Arity { get; protected set; }
        public OperandResultType ResultType { get; protected set; }
        public OperandType Type { get; protected set; }

        protected IUnit unit;
        public virtual IUnit Unit => unit;


        protected Operand(OperandArity arity, OperandResultType resultType, OperandType type)
        {
            Arity = arity;
            ResultType = resultType;
            Type = type;
            unit = new Unit();
        }


        /// <summary>
        /// By default a new unit is refused with an ExpressionException; only subclasses that
        /// override this accept one.
        /// </summary>
        public virtual void SetUnit(IUnit unit)
        {
            string message = string.Format(Consts.Globals.ErrorMessageFormatProvider, Properties.Resources.InvalidOperation, "Operand", "SetUnit");
            throw new ExpressionException(ExpressionExceptionType.InvalidOperationException, message);
        }


        public override string ToString()
        {
            return ToFormattedString(OperandFormat.Generic);
        }


        public abstract string ToFormattedString(OperandFormat format);
    }
}
