/*
 * Wraps one fixed boolean as a nullary operand whose result type is BoolScalar. It can be built
 * from an XML boolean string or from a bool, and reads back either as the bool or as lowercase
 * text; any attempt to change it throws.
 */
using Lorvenia.SettingConverter.Interface.Rules.Operands;
using System;

namespace Lorvenia.SettingConverter.Rules.Operands
{
    using Consts = Lorvenia.SettingConverter.Consts;

    // Object representation of a bool scalar value (single value)
    public class BoolScalarValueOperand : Operand, IBoolScalarOperand
    {
        public bool Value { get; }


        public BoolScalarValueOperand(string value) : base(OperandArity.Nullary, OperandResultType.BoolScalar, OperandType.BoolValue)
        {
            // Parsing of the XML text, including what happens on text it cannot read, is left to
            // ExpressionFactory.
            Value = ExpressionFactory.ConvertXmlBooleanToBool(value);
        }


        public BoolScalarValueOperand(bool value) : base(OperandArity.Nullary, OperandResultType.BoolScalar, OperandType.BoolValue)
        {
            Value = value;
        }


        public string GetValue()
        {
            // A bool formats as "True" or "False", so lowercasing yields "true" or "false".
            return Value.ToString(Consts.Globals.InternalFormatProvider).ToLowerInvariant();
        }


        public bool SetValue(string value)
        {
            // The value is read-only after construction, so this always throws an
            // ExpressionException with type InvalidOperationException.
            string message = String.Format(Consts.Globals.ErrorMessageFormatProvider, Properties.Resources.InvalidOperation, "BoolScalarValueOperand", "SetValue");
            throw new ExpressionException(ExpressionExceptionType.InvalidOperationException, message);
        }


        public bool GetBoolValue()
        {
            return Value;
        }


        public string GetValueString()
        {
            return Value.ToString(Consts.Globals.InternalFormatProvider).ToLowerInvariant();
        }


        public override string ToFormattedString(OperandFormat format)
        {
            return GetValueString();
        }
    }
}
