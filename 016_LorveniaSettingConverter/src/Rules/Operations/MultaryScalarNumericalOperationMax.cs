/*
 * Finds the largest of a list of scalar operands as an int, uint or double, and renders the
 * operands as text. Each numeric getter reads the first operand, then goes through the rest in
 * index order with Math.Max. Every operand is read through the shared operandsUnit, so all values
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
    internal class MultaryScalarNumericalOperationMax : MultaryScalarNumericalAbstractOperation
    {
        public MultaryScalarNumericalOperationMax(IEnumerable<IOperand> operands)
            : base(OperandType.Max, operands)
        {
        }

        /// <summary>
        /// For operands 3, 7, 5 the running value goes 3, 7, 7. With a single operand the loop
        /// starts at index 1 and never runs, so that operand's value is returned unchanged.
        /// </summary>
        public override int GetIntValue()
        {
            var operand = GetTypedOperand(0);
            var value = operand.GetIntValue(operandsUnit);
            for (int i = 1; i < GetOperandCount(); i++)
            {
                operand = GetTypedOperand(i);
                value = Math.Max(value, operand.GetIntValue(operandsUnit));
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
                value = Math.Max(value, operand.GetUIntValue(operandsUnit));
            }
            return value;
        }

        /// <summary>
        /// Math.Max on doubles returns NaN if either argument is NaN, so one NaN operand makes the
        /// whole result NaN.
        /// </summary>
        public override double GetDoubleValue()
        {
            var operand = GetTypedOperand(0);
            var value = operand.GetDoubleValue(operandsUnit);
            for (int i = 1; i < GetOperandCount(); i++)
            {
                operand = GetTypedOperand(i);
                value = Math.Max(value, operand.GetDoubleValue(operandsUnit));
            }
            return value;
        }

        /// <summary>
        /// Each operand is formatted with the same format, in stored order, and the parts are
        /// joined by a comma and a space, as in a, b, c. The joined list is then placed into
        /// RuleConsts.MaxFormat.
        /// </summary>
        public override string ToFormattedString(OperandFormat format)
        {
            var separator = ", ";

            return string.Format(Globals.InternalFormatProvider,
                                 RuleConsts.MaxFormat,
                                 string.Join(separator, operands.Select(x => x.ToFormattedString(format))));
        }
    }

}
