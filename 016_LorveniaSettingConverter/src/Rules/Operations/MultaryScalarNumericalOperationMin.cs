/*
 * Finds the smallest of a list of scalar operands as an int, uint or double, and renders the
 * operands as text. Every getter starts from the first operand and folds in the rest in index
 * order with Math.Min. Each operand is first read through the shared operandsUnit, so all values
 * are compared in one unit.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Lorvenia.SettingConverter.Interface.Rules.Operands;
using Lorvenia.SettingConverter.Consts;
using Lorvenia.SettingConverter.Rules.Consts;

namespace Lorvenia.SettingConverter.Rules.Operations
{
    internal class MultaryScalarNumericalOperationMin : MultaryScalarNumericalAbstractOperation
    {
        public MultaryScalarNumericalOperationMin(IEnumerable<IOperand> operands)
            : base(OperandType.Min, operands)
        {
        }

        /// <summary>
        /// For operands 3, 7, 5 the running value stays 3, and 3 is returned. A single operand is
        /// returned unchanged, because the loop starts at index 1.
        /// </summary>
        public override int GetIntValue()
        {
            var operand = GetTypedOperand(0);
            var value = operand.GetIntValue(operandsUnit);
            for (int i = 1; i < GetOperandCount(); i++)
            {
                operand = GetTypedOperand(i);
                value = Math.Min(value, operand.GetIntValue(operandsUnit));
            }
            return value;
        }

        public override uint GetUIntValue()
        {
            var operand = GetTypedOperand(0);
            var value = operand.GetUIntValue(operandsUnit);
            for (int i = 1; i < GetOperandCount(); i++)
            {
                operand = GetTypedOperand(i);
                value = Math.Min(value, operand.GetUIntValue(operandsUnit));
            }
            return value;
        }
        
        /// <summary>
        /// Math.Min on doubles returns NaN if either argument is NaN, so one NaN operand turns the
        /// whole result into NaN.
        /// </summary>
        public override double GetDoubleValue()
        {
            var operand = GetTypedOperand(0);
            var value = operand.GetDoubleValue(operandsUnit);
            for (int i = 1; i < GetOperandCount(); i++)
            {
                operand = GetTypedOperand(i);
                value = Math.Min(value, operand.GetDoubleValue(operandsUnit));
            }
            return value;
        }

        /// <summary>
        /// Operands are formatted in stored order with the same format and joined by a comma and a
        /// space. The joined list is then placed into RuleConsts.MinFormat.
        /// </summary>
        public override string ToFormattedString(OperandFormat format)
        {
            var separator = ", ";

            return string.Format(Globals.InternalFormatProvider,
                                 RuleConsts.MinFormat,
                                 string.Join(separator, operands.Select(x => x.ToFormattedString(format))));
        }
    }
}
