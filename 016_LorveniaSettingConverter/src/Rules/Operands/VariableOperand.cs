using System.Collections.Generic;
using Lorvenia.SettingConverter.Consts;
using Lorvenia.SettingConverter.Interface.Rules.Operands;
using Lorvenia.SettingConverter.Interface.Rules.Units;
using Lorvenia.SettingConverter.Interface.SettingFiles;
using Lorvenia.SettingConverter.Properties;
using Lorvenia.SettingConverter.Rules.Consts;
using Lorvenia.SettingConverter.Rules.Units;

namespace Lorvenia.SettingConverter.Rules.Operands
{
    /// <summary>
    ///     Variable operand.
    /// </summary>
    public class VariableOperand : Operand, IVariableOperand
    {
        #region Accessors

        /// <summary>
        ///     Id.
        /// </summary>
        public IItemId Id { get; }

        /// <summary>
        ///     Is variable exists.
        /// </summary>
        public bool Exists => false;

        #endregion Accessors

        #region Constructors

        /// <summary>
        ///     Constructor of class.
        /// </summary>
        /// <param name="id">Variable id.</param>
        public VariableOperand(IItemId id)
            : base(OperandArity.Nullary, OperandResultType.Scalar, OperandType.ScalarVariable)
        {
            // The id is kept only to name the setting in error messages and in the rendered text.
            Id = id;
            // A default unit is set so unit-aware callers always find one, even though no value
            // can be read.
            unit = new Unit();
        }

        #endregion Constructors

        #region Public methods

        /// <summary>
        ///     Return a value.
        /// </summary>
        /// <returns>Value.</returns>
        public string GetValue()
        {
            // No value can be read: every getter and setter raises the not-found-or-hidden setting
            // error, and Exists is always false.
            throw NewItemNotFoundException();
        }

        /// <summary>
        ///     Set the value.
        /// </summary>
        /// <param name="value">Value.</param>
        /// <returns>True if operation succeeded.</returns>
        public bool SetValue(string value)
        {
            // Writes fail the same way as reads, so a rule can never assign to this setting.
            throw NewItemNotFoundException();
        }

        /// <summary>
        ///     Return a bool value.
        /// </summary>
        /// <returns>bool value.</returns>
        public bool GetBoolValue()
        {
            // Inside an "and" operation this error is raised only if earlier operands were all
            // true.
            throw NewItemNotFoundException();
        }

        /// <summary>
        ///     Return a value with unit.
        /// </summary>
        /// <param name="unit">Wanted unit.</param>
        /// <returns>Value.</returns>
        public string GetValue(IUnit unit)
        {
            // The requested unit is ignored because the value read always fails first.
            return GetValue();
        }

        /// <summary>
        ///     Return an integer value.
        /// </summary>
        /// <returns>Value.</returns>
        public int GetIntValue()
        {
            throw NewItemNotFoundException();
        }

        /// <summary>
        ///     Return an integer value with unit.
        /// </summary>
        /// <param name="unit">Wanted unit.</param>
        /// <returns>Value.</returns>
        public int GetIntValue(IUnit unit)
        {
            // The unit overloads delegate to the plain getters, so they raise the same error.
            return GetIntValue();
        }

        /// <summary>
        ///     Return an unsigned integer value.
        /// </summary>
        /// <returns>Value.</returns>
        public uint GetUIntValue()
        {
            throw NewItemNotFoundException();
        }

        /// <summary>
        ///     Return an unsigned integer value with unit.
        /// </summary>
        /// <param name="unit">Wanted unit.</param>
        /// <returns>Value.</returns>
        public uint GetUIntValue(IUnit unit)
        {
            return GetUIntValue();
        }

        /// <summary>
        ///     Return a double value.
        /// </summary>
        /// <returns>Value.</returns>
        public double GetDoubleValue()
        {
            throw NewItemNotFoundException();
        }

        /// <summary>
        ///     Return a double value with unit.
        /// </summary>
        /// <param name="unit">Wanted unit.</param>
        /// <returns>Value.</returns>
        public double GetDoubleValue(IUnit unit)
        {
            return GetDoubleValue();
        }

        /// <summary>
        ///     Return all values.
        /// </summary>
        /// <returns>Value.</returns>
        public IReadOnlyCollection<string> GetValues()
        {
            // Vector and map style accessors also fail, so the operand behaves the same whatever
            // kind of value the rule expects.
            throw NewItemNotFoundException();
        }

        /// <summary>
        ///     Return the value of an indexed index.
        /// </summary>
        /// <param name="index">Index.</param>
        /// <returns>Value.</returns>
        public string GetValue(int index)
        {
            throw NewItemNotFoundException();
        }

        /// <summary>
        ///     Set value at a specific index.
        /// </summary>
        /// <param name="index">Item index.</param>
        /// <param name="value">Value.</param>
        /// <returns>True if operation succeeded.</returns>
        public bool SetValue(int index, string value)
        {
            throw NewItemNotFoundException();
        }

        /// <summary>
        ///     Return the integer value of an indexed index.
        /// </summary>
        /// <param name="index">Index.</param>
        /// <returns>Integer value.</returns>
        public int GetIntValue(int index)
        {
            throw NewItemNotFoundException();
        }

        /// <summary>
        ///     Return the unsigned integer value of an indexed index.
        /// </summary>
        /// <param name="index">Index.</param>
        /// <returns>Unsigned integer value.</returns>
        public uint GetUIntValue(int index)
        {
            throw NewItemNotFoundException();
        }

        /// <summary>
        ///     Return the double value of an indexed index.
        /// </summary>
        /// <param name="index">Index.</param>
        /// <returns>Double value.</returns>
        public double GetDoubleValue(int index)
        {
            throw NewItemNotFoundException();
        }

        /// <summary>
        ///     Return a bool indicating the vector contains the wanted value.
        /// </summary>
        /// <param name="value">Value to be checked.</param>
        /// <returns>True of the vector contain the value.</returns>
        public bool Contains(string value)
        {
            throw NewItemNotFoundException();
        }

        /// <summary>
        ///     Return a Map value.
        /// </summary>
        /// <param name="key">Value specific key.</param>
        /// <returns>Value.</returns>
        public string GetValue(string key)
        {
            throw NewItemNotFoundException();
        }

        /// <summary>
        ///     Set the Map value.
        /// </summary>
        /// <param name="key">Value specific key.</param>
        /// <param name="value">Value.</param>
        /// <returns>True if operation succeeded.</returns>
        public bool SetValue(string key, string value)
        {
            throw NewItemNotFoundException();
        }

        /// <summary>
        ///     Return a Map integer value.
        /// </summary>
        /// <param name="key">Value specific key.</param>
        /// <returns>Integer value.</returns>
        public int GetIntValue(string key)
        {
            throw NewItemNotFoundException();
        }

        /// <summary>
        ///     Return a Map unsigned integer value.
        /// </summary>
        /// <param name="key">Value specific key.</param>
        /// <returns>Unsigned integer value.</returns>
        public uint GetUIntValue(string key)
        {
            throw NewItemNotFoundException();
        }

        /// <summary>
        ///     Return a Map double value.
        /// </summary>
        /// <param name="key">Value specific key.</param>
        /// <returns>Double value.</returns>
        public double GetDoubleValue(string key)
        {
            throw NewItemNotFoundException();
        }

        /// <summary>
        ///     Return the variable not found exception.
        /// </summary>
        /// <returns>Exception.</returns>
        protected ExpressionException NewItemNotFoundException()
        {
            // The error names the setting id so a user can tell which missing or hidden setting
            // stopped the rule.
            return new ExpressionException(ExpressionExceptionType.ItemNotFoundOrHidden, string.Format(Globals.ErrorMessageFormatProvider, Resources.SettingErrorSettingWithIdNotFoundOrHidden, Id.ToString()));
        }

        /// <summary>
        ///     To string.
        /// </summary>
        /// <param name="format">Operand format.</param>
        /// <returns>String value.</returns>
        public override string ToFormattedString(OperandFormat format)
        {
            // Only the non-formatted case returns the bare id; the display, conversion and any
            // other format wrap it in the variable format.
            switch (format)
            {
                case OperandFormat.ReportIdentifiers:
                    return Id.ToString();

                case OperandFormat.Preview:
                case OperandFormat.Generic:
                    return string.Format(Globals.InternalFormatProvider, RuleConsts.VariableFormat, Id.ToString());
            }

            // Formats not listed in the switch fall back to the variable format, matching the
            // display case.
            return string.Format(Globals.InternalFormatProvider, RuleConsts.VariableFormat, Id.ToString());
        }

        #endregion Public methods
    };
}
