using System.Collections.Generic;
using Lorvenia.SettingConverter.Consts;
using Lorvenia.SettingConverter.Interface.Rules.Operands;
using Lorvenia.SettingConverter.Interface.Rules.Units;

namespace Lorvenia.SettingConverter.Rules.Operations
{
    /// <summary>
    ///     Represents a numerical operation from multary operands with numerical value as result.
    /// </summary>
    internal abstract class MultaryScalarNumericalAbstractOperation : MultaryScalarAbstractOperation
    {
        #region Constructors

        /// <summary>
        ///     Constructor of class.
        /// </summary>
        /// <param name="type">Operand type.</param>
        /// <param name="operands">Operands.</param>
        public MultaryScalarNumericalAbstractOperation(OperandType type, IEnumerable<IOperand> operands)
            : base(type, operands)
        {
        }

        #endregion Constructors

        #region Public methods

        /// <summary>
        ///     Return a value.
        /// </summary>
        /// <returns>Value.</returns>
        public override string GetValue()
        {
            // The numeric result is always computed as a double and formatted with the internal
            // format provider, so an integer sum such as 2 + 3 is rendered from 5.0 as the double
            // text.
            return GetDoubleValue().ToString(Globals.InternalFormatProvider);
        }

        /// <summary>
        ///     Return a value with unit.
        /// </summary>
        /// <param name="unit">Unit wanted.</param>
        /// <returns>Value.</returns>
        public override string GetValue(IUnit unit)
        {
            // The unit-aware form converts into the requested unit before formatting; the text
            // never carries the unit itself.
            return GetDoubleValue(unit).ToString(Globals.InternalFormatProvider);
        }

        #endregion Public methods
    };
}
