using System.Collections.Generic;
using Lorvenia.SettingConverter.Consts;
using Lorvenia.SettingConverter.Interface.Rules.Operands;
using Lorvenia.SettingConverter.Properties;
using Lorvenia.SettingConverter.Rules.Consts;
using Lorvenia.SettingConverter.Rules.Units;

namespace Lorvenia.SettingConverter.Rules.Operands
{
    /// <summary>
    ///     Map value operand.
    /// </summary>
    public class MapValueOperand : Operand, IMapOperand
    {
        #region Properties

        /// <summary>
        ///     Value.
        /// </summary>
        public Dictionary<string, string> Values { get; protected set; }

        #endregion Properties

        #region Constructors

        /// <summary>
        ///     Constructor of class.
        /// </summary>
        public MapValueOperand()
            : base(OperandArity.Nullary, OperandResultType.Map, OperandType.Value)
        {
            // Starts empty; entries can only be added by writing to Values directly, since
            // SetValue updates existing keys only.
            Values = new Dictionary<string, string>();
            // A map value has a default unit, so unit-aware callers always find one.
            unit = new Unit();
        }

        #endregion Constructors

        #region Public methods

        /// <summary>
        ///     Return a value.
        /// </summary>
        /// <param name="key">Value specific key..</param>
        /// <returns>Value.</returns>
        public string GetValue(string key)
        {
            // A missing key returns null instead of throwing, unlike the typed getters below.
            return Values.ContainsKey(key) ? Values[key] : null;
        }

        /// <summary>
        ///     Set the value.
        /// </summary>
        /// <param name="key">Value specific key..</param>
        /// <param name="value">Value.</param>
        /// <returns>True if operation succeeded.</returns>
        public bool SetValue(string key, string value)
        {
            // Existing keys are overwritten; a new key is never added and false is returned,
            // leaving the map unchanged.
            bool valueFound = Values.ContainsKey(key);
            if (valueFound)
            {
                Values[key] = value;
            }

            return valueFound;
        }

        /// <summary>
        ///     Return an integer value.
        /// </summary>
        /// <param name="key">Value specific key.</param>
        /// <returns>Integer value.</returns>
        public int GetIntValue(string key)
        {
            // A missing key raises an index-out-of-range expression error instead of returning a
            // default.
            if (!Values.ContainsKey(key))
            {
                throw new ExpressionException(ExpressionExceptionType.IndexOutOfRangeException, string.Format(Globals.ErrorMessageFormatProvider, Resources.InvalidOperation, "MapValueOperand", "GetIntValue"));
            }

            return ExpressionFactory.ConvertToInt(Values[key]);
        }

        /// <summary>
        ///     Return an unsigned integer value.
        /// </summary>
        /// <param name="key">Value specific key.</param>
        /// <returns>Unsigned integer value.</returns>
        public uint GetUIntValue(string key)
        {
            // A missing key raises an index-out-of-range expression error, as in the integer
            // getter.
            if (!Values.ContainsKey(key))
            {
                throw new ExpressionException(ExpressionExceptionType.IndexOutOfRangeException, string.Format(Globals.ErrorMessageFormatProvider, Resources.InvalidOperation, "MapValueOperand", "GetUIntValue"));
            }

            return ExpressionFactory.ConvertToUInt(Values[key]);
        }

        /// <summary>
        ///     Return a double value.
        /// </summary>
        /// <param name="key">Value specific key.</param>
        /// <returns>Double value.</returns>
        public double GetDoubleValue(string key)
        {
            // Unlike the integer getters, the error message names the missing key.
            if (!Values.ContainsKey(key))
            {
                throw new ExpressionException(ExpressionExceptionType.IndexOutOfRangeException, string.Format(Globals.ErrorMessageFormatProvider, Resources.IndexOutOfRangeKeyNotFound, key));
            }

            return ExpressionFactory.ConvertToDouble(Values[key]);
        }

        /// <summary>
        ///     To string.
        /// </summary>
        /// <returns>String.</returns>
        public string GetValueString()
        {
            // Entries render with the KeyValuePair text form, for example two entries give (MAP
            // ([a, 1], [b, 2])).
            return string.Format(Globals.InternalFormatProvider, "(MAP ({0}))", string.Join(", ", Values));
        }

        /// <summary>
        ///     To string.
        /// </summary>
        /// <param name="format">Operand format.</param>
        /// <returns>String value.</returns>
        public override string ToFormattedString(OperandFormat format)
        {
            var valueString = GetValueString();
            // The map text is wrapped in the value string format for display.
            return string.Format(Globals.InternalFormatProvider, RuleConsts.ValueStringFormat, valueString);
        }

        #endregion Public methods
    }
}
