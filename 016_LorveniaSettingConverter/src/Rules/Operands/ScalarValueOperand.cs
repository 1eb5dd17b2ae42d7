/*
 * Holds one value as a string plus a unit, and converts it on demand to int, uint or double,
 * optionally rescaled to another unit. Numeric parsing is left to ExpressionFactory. Rescaling
 * multiplies by Unit.GetMultiplier of the requested unit and is skipped when that multiplier is
 * exactly 1.0. The text form tells null, numeric and other text apart, and attaches the unit only
 * to numbers.
 */
using Lorvenia.SettingConverter.Interface.Rules.Operands;
using Lorvenia.SettingConverter.Interface.Rules.Units;
using Lorvenia.SettingConverter.Rules.Consts;

namespace Lorvenia.SettingConverter.Rules.Operands
{
    using Consts = Lorvenia.SettingConverter.Consts;

    // Object representation of a scalar value (single value)
    public class ScalarValueOperand : Operand, IScalarOperand
    {
        /// <summary>
        /// The value is kept as raw text, which may be null or non-numeric; conversion happens only
        /// on read.
        /// </summary>
        public string Value { get; protected set; }


        public ScalarValueOperand(string value, IUnit unit) : base(OperandArity.Nullary, OperandResultType.Scalar, OperandType.Value)
        {
            Value = value;
            this.unit = unit;
        }


        /// <summary>
        /// Without a unit argument the operand keeps the fresh Unit set by the base constructor.
        /// </summary>
        public ScalarValueOperand(string value) : base(OperandArity.Nullary, OperandResultType.Scalar, OperandType.Value)
        {
            Value = value;
        }


        /// <summary>
        /// Numbers are turned into text with the internal format provider, the same provider the
        /// unit-aware string read uses when it writes a rescaled value back.
        /// </summary>
        public ScalarValueOperand(int value) : this(value.ToString(Consts.Globals.InternalFormatProvider))
        {
        }


        public ScalarValueOperand(double value) : this(value.ToString(Consts.Globals.InternalFormatProvider))
        {
        }


        /// <summary>
        /// Unlike the base, a scalar accepts a new unit; the stored text is not rescaled when the
        /// unit changes.
        /// </summary>
        public override void SetUnit(IUnit unit)
        {
            this.unit = unit;
        }


        public string GetValue()
        {
            return Value;
        }


        public string GetValue(IUnit unit)
        {
            string value = Value;
            double multiplier = Unit.GetMultiplier(unit);

            // Only numeric text is rescaled, e.g. the value "2.5" with a multiplier of 1000
            // returns "2500"; text such as "abc" is returned unchanged whatever the multiplier.
            if ((multiplier != 1.0) &&
                (ExpressionFactory.IsDouble(value) == true))
            {
                value = GetDoubleValue(unit).ToString(Consts.Globals.InternalFormatProvider);
            }

            return value;
        }


        public bool SetValue(string value)
        {
            Value = value;
            return true;
        }


        public int GetIntValue()
        {
            return ExpressionFactory.ConvertToInt(Value);
        }


        public int GetIntValue(IUnit unit)
        {
            int value = GetIntValue();
            double multiplier = Unit.GetMultiplier(unit);

            if (multiplier != 1.0)
            {
                // The cast truncates the product toward zero, e.g. 3 with a multiplier of 0.5
                // gives 1.
                value = (int)(value * multiplier);
            }

            return value;
        }


        public uint GetUIntValue()
        {
            return ExpressionFactory.ConvertToUInt(Value);
        }


        public uint GetUIntValue(IUnit unit)
        {
            uint value = GetUIntValue();
            double multiplier = Unit.GetMultiplier(unit);

            if (multiplier != 1.0)
            {
                value = (uint)(value * multiplier);
            }

            return value;
        }


        public double GetDoubleValue()
        {
            return ExpressionFactory.ConvertToDouble(Value);
        }


        public double GetDoubleValue(IUnit unit)
        {
            double value = GetDoubleValue();
            double multiplier = Unit.GetMultiplier(unit);

            if (multiplier != 1.0)
            {
                value = value * multiplier;
            }

            return value;
        }


        public string GetValueString()
        {
            return Value;
        }


        public override string ToFormattedString(OperandFormat format)
        {
            string valueString = GetValueString();
            // Null is checked first, so IsDouble is never asked about a null value.
            OperandValueType valueType = (Value == null) ? OperandValueType.Null : ((ExpressionFactory.IsDouble(Value) == true) ? OperandValueType.Double : OperandValueType.Text);

            switch (valueType)
            {
                case OperandValueType.Null:
                {
                    return RuleConsts.NullValue;
                }
                case OperandValueType.Text:
                {
                    return string.Format(Consts.Globals.InternalFormatProvider, RuleConsts.ValueStringFormat, valueString);
                }
                case OperandValueType.Double:
                default:
                {
                    // Numbers get their unit appended through ValueWithUnitFormat only when the
                    // unit is not empty; plain text is wrapped in ValueStringFormat instead.
                    if (Unit.IsEmpty() == false)
                    {
                        return string.Format(Consts.Globals.InternalFormatProvider, RuleConsts.ValueWithUnitFormat, valueString, Unit.ToString());
                    }
                    else
                    {
                        return valueString;
                    }
                }
            }
        }
    }
}
