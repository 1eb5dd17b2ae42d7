using Lorvenia.SettingConverter.Consts;
using Lorvenia.SettingConverter.Interface.Rules.Operands;
using Lorvenia.SettingConverter.Interface.Rules.Units;
using Lorvenia.SettingConverter.Properties;

namespace Lorvenia.SettingConverter.Rules.Operands
{
    /// <summary>
    ///     Unit operand.
    /// </summary>
    public class UnitOperand : Operand, IUnitOperand
    {
        #region Constructors

        /// <summary>
        ///     Constructor of class.
        /// </summary>
        /// <param name="unit">Operand unit.</param>
        public UnitOperand(IUnit unit)
            : base(OperandArity.Nullary, OperandResultType.Unit, OperandType.Unit)
        {
            // The unit is cloned so later changes to the caller's unit do not alter this operand.
            this.unit = unit.Clone();
        }

        #endregion Constructors

        #region Public methods

        /// <summary>
        ///     Return a value.
        /// </summary>
        /// <returns>Value.</returns>
        public string GetValue()
        {
            // A unit operand's value is the text of its unit.
            return Unit.ToString();
        }

        /// <summary>
        ///     Set the value.
        /// </summary>
        /// <param name="value">Value.</param>
        /// <returns>True if operation succeeded.</returns>
        public bool SetValue(string value)
        {
            // A unit operand is read-only; any write raises an invalid-operation error.
            throw new ExpressionException(ExpressionExceptionType.InvalidOperationException, string.Format(Globals.ErrorMessageFormatProvider, Resources.InvalidOperation, "UnitOperand", "SetValue"));
        }

        /// <summary>
        ///     To string.
        /// </summary>
        /// <param name="format">Operand format.</param>
        /// <returns>String value.</returns>
        public override string ToFormattedString(OperandFormat format)
        {
            // Every format renders the unit text the same way, with no wrapper format.
            return Unit.ToString();
        }

        #endregion Public methods
    }
}
