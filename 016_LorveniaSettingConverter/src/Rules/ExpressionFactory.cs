using System;
using System.Collections.Generic;
using System.Linq;
using System.Xml.Linq;
using Lorvenia.SettingConverter.Consts;
using Lorvenia.SettingConverter.Errors;
using Lorvenia.SettingConverter.Interface.Errors;
using Lorvenia.SettingConverter.Interface.Rules.Operands;
using Lorvenia.SettingConverter.Interface.Rules.Operations;
using Lorvenia.SettingConverter.Interface.Rules.Units;
using Lorvenia.SettingConverter.Interface.SettingFiles;
using Lorvenia.SettingConverter.Properties;
using Lorvenia.SettingConverter.Rules.Operands;
using Lorvenia.SettingConverter.Rules.Operations;
using Lorvenia.SettingConverter.Rules.Units;
using Lorvenia.SettingConverter.SettingFiles;
using Lorvenia.SettingConverter.Tools;

namespace Lorvenia.SettingConverter.Rules
{
	/// <summary>
	/// Expression factory.
	/// </summary>
	public static class ExpressionFactory
	{
		/// <summary>
		/// Decide if the given string can contain a boolean value.
		/// </summary>
		/// <param name="text">Text with possibly bool value.</param>
		/// <returns>True if the given text can be converted to a bool, false otherwise.</returns>
		public static bool IsBool(string text)
		{
			if (string.IsNullOrEmpty(text))
				return false;

			return bool.TryParse(text, out bool ignored);
		}

		/// <summary>
		/// Decide if the given string can contain an integer value.
		/// </summary>
		/// <param name="text">Text with possibly integer value.</param>
		/// <returns>True if the given text can be converted to an int, false otherwise.</returns>
		public static bool IsInt(string text)
		{
			if (string.IsNullOrEmpty(text))
				return false;

			return int.TryParse(text, Globals.IntegerNumberStyles, Globals.InternalFormatProvider, out int ignored);
		}

		/// <summary>
		/// Decide if the given string can contain an unsigned integer value.
		/// </summary>
		/// <param name="text">Text with possibly unsigned integer value.</param>
		/// <returns>True if the given text can be converted to a uint, false otherwise.</returns>
		public static bool IsUInt(string text)
		{
			if (string.IsNullOrEmpty(text))
				return false;

			return uint.TryParse(text, Globals.IntegerNumberStyles, Globals.InternalFormatProvider, out uint ignored);
		}

		/// <summary>
		/// Decide if the given string can contain a floating point value.
		/// </summary>
		/// <param name="text">Text with possibly floating point value.</param>
		/// <returns>True if the given text can be converted to a float, false otherwise.</returns>
		public static bool IsDouble(string text)
		{
			if (string.IsNullOrEmpty(text))
				return false;

			// The text is accepted if either a dot or a comma decimal separator parses. For
			// example, "1,5" fails with the dot provider but passes with the comma provider.
			bool resultWithDot = double.TryParse(text, Globals.FloatNumberStyles, Globals.NumberWithDotFormatProvider, out double ignored);
			bool resultWithComma = double.TryParse(text, Globals.FloatNumberStyles, Globals.NumberWithCommaFormatProvider, out ignored);

			return resultWithDot || resultWithComma;
		}

		/// <summary>
		/// Convert given text to a bool defined in such way that would be used in XML.
		/// </summary>
		/// <param name="text">Text.</param>
		/// <returns>Bool value defined by given text.</returns>
		public static bool ConvertXmlBooleanToBool(string text)
		{
			// Only "true" or "1", in any letter case, give true. Anything else, including null,
			// empty and "yes", gives false without throwing.
			return !string.IsNullOrEmpty(text) &&
				(string.Compare(text, "true", StringComparison.OrdinalIgnoreCase) == 0 ||
					string.Compare(text, "1", StringComparison.OrdinalIgnoreCase) == 0);
		}

		/// <summary>
		/// Convert given text to a bool.
		/// </summary>
		/// <param name="text">Text.</param>
		/// <returns>Bool value defined by given text.</returns>
		public static bool ConvertToBool(string text)
		{
			// Null or empty text is reported as an argument error, while unparsable text is a
			// format error. Callers can tell the two apart by ExpressionExceptionType.
			if (string.IsNullOrEmpty(text))
				throw new ExpressionException(ExpressionExceptionType.ArgumentException, string.Format(Globals.ErrorMessageFormatProvider, Resources.CannotConvertToBool, text));

			if (!bool.TryParse(text, out bool result))
				throw new ExpressionException(ExpressionExceptionType.FormatException, string.Format(Globals.ErrorMessageFormatProvider, Resources.CannotConvertToBool, text));

			return result;
		}

		/// <summary>
		/// Convert given text to an int.
		/// </summary>
		/// <param name="text">Text.</param>
		/// <returns>Int value defined by given text.</returns>
		public static int ConvertToInt(string text)
		{
			if (string.IsNullOrEmpty(text))
				throw new ExpressionException(ExpressionExceptionType.ArgumentException, string.Format(Globals.ErrorMessageFormatProvider, Resources.CannotConvertToInt, text));

			if (!int.TryParse(text, Globals.IntegerNumberStyles, Globals.InternalFormatProvider, out int result))
				throw new ExpressionException(ExpressionExceptionType.FormatException, string.Format(Globals.ErrorMessageFormatProvider, Resources.CannotConvertToInt, text));

			return result;
		}

		/// <summary>
		/// Convert given text to an int in a specific base.
		/// </summary>
		/// <param name="text">Text.</param>
		/// <param name="fromBase">Number base.</param>
		/// <returns>Int value defined by given text.</returns>
		public static int ConvertToInt(string text, int fromBase)
		{
			if (string.IsNullOrEmpty(text))
				throw new ExpressionException(ExpressionExceptionType.ArgumentException, string.Format(Globals.ErrorMessageFormatProvider, Resources.CannotConvertToInt, text));

			try
			{
				// Convert.ToInt32 accepts only bases 2, 8, 10 and 16. Any other base, bad digits
				// or overflow all surface as the same FormatException-typed ExpressionException,
				// with the original exception discarded.
				return Convert.ToInt32(text, fromBase);
			}
			catch
			{
				throw new ExpressionException(ExpressionExceptionType.FormatException, string.Format(Globals.ErrorMessageFormatProvider, Resources.CannotConvertToIntFromBase, text, fromBase));
			}
		}

		/// <summary>
		/// Convert given text to an unsigned int.
		/// </summary>
		/// <param name="text">Text.</param>
		/// <returns>Unsigned int value defined by given text.</returns>
		public static uint ConvertToUInt(string text)
		{
			if (string.IsNullOrEmpty(text))
				throw new ExpressionException(ExpressionExceptionType.ArgumentException, string.Format(Globals.ErrorMessageFormatProvider, Resources.CannotConvertToUInt, text));

			if (!uint.TryParse(text, Globals.IntegerNumberStyles, Globals.InternalFormatProvider, out uint result))
				throw new ExpressionException(ExpressionExceptionType.FormatException, string.Format(Globals.ErrorMessageFormatProvider, Resources.CannotConvertToUInt, text));

			return result;
		}

		/// <summary>
		/// Convert given text to an unsigned int in a specific base.
		/// </summary>
		/// <param name="text">Text.</param>
		/// <param name="fromBase">Number base.</param>
		/// <returns>Unsigned int value defined by given text.</returns>
		public static uint ConvertToUInt(string text, int fromBase)
		{
			if (string.IsNullOrEmpty(text))
				throw new ExpressionException(ExpressionExceptionType.ArgumentException, string.Format(Globals.ErrorMessageFormatProvider, Resources.CannotConvertToUInt, text));

			try
			{
				// In base 16, for example, "FF" gives 255. Text that overflows the range, or a
				// base other than 2, 8, 10 or 16, is turned into an ExpressionException.
				return Convert.ToUInt32(text, fromBase);
			}
			catch
			{
				throw new ExpressionException(ExpressionExceptionType.FormatException, string.Format(Globals.ErrorMessageFormatProvider, Resources.CannotConvertToUIntFromBase, text, fromBase));
			}
		}

		/// <summary>
		/// Convert given text to a floating point value.
		/// </summary>
		/// <param name="text">Text.</param>
		/// <returns>Floating point value defined by given text.</returns>
		public static double ConvertToDouble(string text)
		{
			if (string.IsNullOrEmpty(text))
				throw new ExpressionException(ExpressionExceptionType.ArgumentException, string.Format(Globals.ErrorMessageFormatProvider, Resources.CannotConvertToDouble, text));

			// The dot provider is tried first, so text valid under both providers takes its
			// dot-parsed value. Depending on FloatNumberStyles, "1,500" may read as 1500 rather
			// than 1.5.
			if (double.TryParse(text, Globals.FloatNumberStyles, Globals.NumberWithDotFormatProvider, out double result))
				return result;

			if (double.TryParse(text, Globals.FloatNumberStyles, Globals.NumberWithCommaFormatProvider, out result))
				return result;

			throw new ExpressionException(ExpressionExceptionType.FormatException, string.Format(Globals.ErrorMessageFormatProvider, Resources.CannotConvertToDouble, text));
		}

		/// <summary>
		/// Set a bit of an integer value.
		/// </summary>
		/// <param name="value">Integer value.</param>
		/// <param name="bit">Bit in the integer value.</param>
		/// <returns>Result of setting the given bit of the given integer value.</returns>
		public static int SetBit(int value, int bit)
		{
			// C# masks the shift count to its low five bits, so bit 32 acts as bit 0 and bit 31
			// yields a negative int. For example, SetBit(0, 3) is 8.
			return value | (1 << bit);
		}

		/// <summary>
		/// Set a bit of an unsigned integer value.
		/// </summary>
		/// <param name="value">Unsigned integer value.</param>
		/// <param name="bit">Bit in the unsigned integer value.</param>
		/// <returns>Result of setting the given bit of the given unsigned integer value.</returns>
		public static uint SetBit(uint value, int bit)
		{
			return value | (1U << bit);
		}

		/// <summary>
		/// Set bit of an unsigned integer value defined by text.
		/// </summary>
		/// <param name="value">Unsigned integer value in text.</param>
		/// <param name="bit">Bit in the unsigned integer value.</param>
		/// <returns>Result of setting the bit in the given text.</returns>
		public static string SetBit(string value, int bit)
		{
			// Parses the text as decimal, sets the bit and formats the result back. For example,
			// "5" with bit 1 gives "7". Non-numeric text throws an ExpressionException.
			return SetBit(ConvertToUInt(value), bit).ToString(Globals.InternalFormatProvider);
		}

		/// <summary>
		/// Clear a bit of an integer value.
		/// </summary>
		/// <param name="value">Integer value.</param>
		/// <param name="bit">Bit in the integer value.</param>
		/// <returns>Result of clearing the given bit of the given integer value.</returns>
		public static int ClearBit(int value, int bit)
		{
			return value & ~(1 << bit);
		}

		/// <summary>
		/// Clear a bit of an unsigned integer value.
		/// </summary>
		/// <param name="value">Unsigned integer value.</param>
		/// <param name="bit">Bit in the unsigned integer value.</param>
		/// <returns>Result of clearing the given bit of the given unsigned integer value.</returns>
		public static uint ClearBit(uint value, int bit)
		{
			return value & ~(1U << bit);
		}

		/// <summary>
		/// Clear bit of an unsigned integer value.
		/// </summary>
		/// <param name="value">Unsigned integer value.</param>
		/// <param name="bit">Bit in the unsigned integer value.</param>
		/// <returns>Result of clearing the bit in the given text.</returns>
		public static string ClearBit(string value, int bit)
		{
			// For example, "7" with bit 0 gives "6". Clearing a bit that is already clear leaves
			// the value unchanged.
			return ClearBit(ConvertToUInt(value), bit).ToString(Globals.InternalFormatProvider);
		}

		/// <summary>
		/// Test a bit of an integer value.
		/// </summary>
		/// <param name="value">Integer value.</param>
		/// <param name="bit">Bit in the integer value.</param>
		/// <returns>True if the given bit is set in the given integer value, false otherwise.</returns>
		public static bool TestBit(int value, int bit)
		{
			return (value & (1 << bit)) != 0;
		}

		/// <summary>
		/// Test a bit of an unsigned integer value.
		/// </summary>
		/// <param name="value">Unsigned integer value.</param>
		/// <param name="bit">Bit in the unsigned integer value.</param>
		/// <returns>True if the given bit is set in the given unsigned integer value, false otherwise.</returns>
		public static bool TestBit(uint value, int bit)
		{
			return 0 != (value & (1U << bit));
		}

		/// <summary>
		/// Test bit of an unsigned integer value defined by text.
		/// </summary>
		/// <param name="value">Unsigned integer value in text.</param>
		/// <param name="bit">Bit in the unsigned integer value.</param>
		/// <param name="valueBase">Number base.</param>
		/// <returns>True if the given bit is set in the given text, false otherwise.</returns>
		public static bool TestBit(string value, int bit, int valueBase)
		{
			return TestBit(ConvertToUInt(value, valueBase), bit);
		}

		/// <summary>
		/// Test bit of an unsigned integer value defined by text.
		/// </summary>
		/// <param name="value">Unsigned integer value in text.</param>
		/// <param name="bit">Bit in the unsigned integer value.</param>
		/// <returns>True if the given bit is set in the given text, false otherwise.</returns>
		public static bool TestBit(string value, int bit)
		{
			// Uses the base-specific parser with base 10. Unlike SetBit and ClearBit, this path
			// ignores IntegerNumberStyles.
			return TestBit(ConvertToUInt(value, 10), bit);
		}

		/// <summary>
		/// Create a bool value operand.
		/// </summary>
		/// <param name="value">Value.</param>
		/// <returns>New bool value operand.</returns>
		public static IOperand CreateBoolValue(string value)
		{
			return new BoolScalarValueOperand(value);
		}

		/// <summary>
		/// Create a value operand.
		/// </summary>
		/// <param name="value">Value.</param>
		/// <param name="unit">Unit of the value.</param>
		/// <returns>New value operand.</returns>
		public static IOperand CreateValue(string value, IUnit unit)
		{
			return new ScalarValueOperand(value, unit);
		}

		/// <summary>
		/// Create a value operand with the default unit.
		/// </summary>
		/// <param name="value">Value.</param>
		/// <returns>New value operand.</returns>
		public static IOperand CreateValue(string value)
		{
			return CreateValue(value, new Unit());
		}

		/// <summary>
		/// Create a unit operand.
		/// </summary>
		/// <param name="unit">Unit.</param>
		/// <returns>New unit operand.</returns>
		public static IOperand CreateUnit(IUnit unit)
		{
			return new UnitOperand(unit);
		}

		/// <summary>
		/// Mapping of operation names to operand types.
		/// </summary>
		public static readonly Dictionary<string, OperandType> OperationNamesToOperandTypes = new Dictionary<string, OperandType>
		{
			{"condition".ToLowerInvariant(), OperandType.Condition },
			{"result".ToLowerInvariant(), OperandType.Result },
			{"subcondition".ToLowerInvariant(), OperandType.Subcondition },
			{"not".ToLowerInvariant(), OperandType.Not },
			{"exists".ToLowerInvariant(), OperandType.Exists },
			{"and".ToLowerInvariant(), OperandType.And },
			{"or".ToLowerInvariant(), OperandType.Or },
			{"equal".ToLowerInvariant(), OperandType.Equal },
			{"notEqual".ToLowerInvariant(), OperandType.NotEqual },
			{"less".ToLowerInvariant(), OperandType.LessThan },
			{"lessOrEqual".ToLowerInvariant(), OperandType.LessThanOrEqual },
			{"greater".ToLowerInvariant(), OperandType.GreaterThan },
			{"greaterOrEqual".ToLowerInvariant(), OperandType.GreaterThanOrEqual },
			{"isInt".ToLowerInvariant(), OperandType.IsInt },
			{"isUInt".ToLowerInvariant(), OperandType.IsUInt },
			{"isDouble".ToLowerInvariant(), OperandType.IsDouble },
			{"matches".ToLowerInvariant(), OperandType.Matches },
			{"matchesRegex".ToLowerInvariant(), OperandType.MatchesRegex },
			{"startsWith".ToLowerInvariant(), OperandType.StartsWith },
			{"endsWith".ToLowerInvariant(), OperandType.EndsWith },
			{"contains".ToLowerInvariant(), OperandType.Contains },
			{"abs".ToLowerInvariant(), OperandType.Abs },
			{"negate".ToLowerInvariant(), OperandType.Negate },
			{"sqrt".ToLowerInvariant(), OperandType.Sqrt },
			{"ceiling".ToLowerInvariant(), OperandType.Ceiling },
			{"floor".ToLowerInvariant(), OperandType.Floor },
			{"truncate".ToLowerInvariant(), OperandType.Truncate },
			{"boolToInt".ToLowerInvariant(), OperandType.BoolToInt },
			{"boolToUInt".ToLowerInvariant(), OperandType.BoolToUInt },
			{"binToInt".ToLowerInvariant(), OperandType.BinToInt },
			{"binToUInt".ToLowerInvariant(), OperandType.BinToUInt },
			{"hexToInt".ToLowerInvariant(), OperandType.HexToInt },
			{"hexToUInt".ToLowerInvariant(), OperandType.HexToUInt },
			{"charAt".ToLowerInvariant(), OperandType.CharAt },
			{"toUnit".ToLowerInvariant(), OperandType.ToUnit },
			{"pow".ToLowerInvariant(), OperandType.Pow },
			{"add".ToLowerInvariant(), OperandType.Add },
			{"subtract".ToLowerInvariant(), OperandType.Subtract },
			{"multiply".ToLowerInvariant(), OperandType.Multiply },
			{"divide".ToLowerInvariant(), OperandType.Divide },
			{"min".ToLowerInvariant(), OperandType.Min },
			{"max".ToLowerInvariant(), OperandType.Max },
			{"append".ToLowerInvariant(), OperandType.Append },
			{"concat".ToLowerInvariant(), OperandType.Concat },
			{"join".ToLowerInvariant(), OperandType.Join },
			{"split".ToLowerInvariant(), OperandType.Split },
			{"sort".ToLowerInvariant(), OperandType.Sort },
			{"clearBit".ToLowerInvariant(), OperandType.ClearBit },
			{"setBit".ToLowerInvariant(), OperandType.SetBit },
			{"testBit".ToLowerInvariant(), OperandType.TestBit },
			{"atKey".ToLowerInvariant(), OperandType.AtKey },
			{"atIndex".ToLowerInvariant(), OperandType.AtIndex }
		};

		/// <summary>
		/// Create an operation.
		/// </summary>
		/// <param name="type">Operation name.</param>
		/// <param name="operands">Operation operands.</param>
		/// <returns>New operation with the given name and operands.</returns>
		public static IOperand CreateOperation(string type, IReadOnlyList<IOperand> operands)
		{
			// Names are compared case-insensitively by lowering them invariantly. This matches the
			// invariantly lowered keys of OperationNamesToOperandTypes. A null type throws
			// NullReferenceException before the lookup.
			string typeLower = type.ToLowerInvariant();
			if (!OperationNamesToOperandTypes.ContainsKey(typeLower))
				throw new ExpressionException(ExpressionExceptionType.InvalidOperandTypeException, Resources.InvalidOperand);

			return CreateOperation(OperationNamesToOperandTypes[typeLower], operands);
		}

		/// <summary>
		/// Mapping of operand types to operand names.
		/// </summary>
		public static readonly Dictionary<OperandType, string> OperandTypesToOperandNames = new Dictionary<OperandType, string>
		{
			{ OperandType.BoolValue, "boolValue" },
			{ OperandType.Value, "val" },
			{ OperandType.BoolScalarVariable, "var" },
			{ OperandType.ScalarVariable, "var" },
			{ OperandType.MapVariable, "var" },
			{ OperandType.VectorVariable, "var" },
			{ OperandType.Unit, "unit" },
			{ OperandType.Condition, "condition" },
			{ OperandType.Result, "result" },
			{ OperandType.Subcondition, "subcondition" },
			{ OperandType.Not, "not" },
			{ OperandType.Exists, "exists" },
			{ OperandType.And, "and" },
			{ OperandType.Or, "or" },
			{ OperandType.Equal, "equal" },
			{ OperandType.NotEqual, "notEqual" },
			{ OperandType.LessThan, "less" },
			{ OperandType.LessThanOrEqual, "lessOrEqual" },
			{ OperandType.GreaterThan, "greater" },
			{ OperandType.GreaterThanOrEqual, "greaterOrEqual" },
			{ OperandType.IsInt, "isInt" },
			{ OperandType.IsUInt, "isUInt" },
			{ OperandType.IsDouble, "isDouble" },
			{ OperandType.Matches, "matches" },
			{ OperandType.MatchesRegex, "matchesRegex" },
			{ OperandType.StartsWith, "startsWith" },
			{ OperandType.EndsWith, "endsWith" },
			{ OperandType.Contains, "contains" },
			{ OperandType.Abs, "abs" },
			{ OperandType.Negate, "negate" },
			{ OperandType.Sqrt, "sqrt" },
			{ OperandType.Ceiling, "ceiling" },
			{ OperandType.Floor, "floor" },
			{ OperandType.Truncate, "truncate" },
			{ OperandType.BoolToInt, "boolToInt" },
			{ OperandType.BoolToUInt, "boolToUInt" },
			{ OperandType.BinToInt, "binToInt" },
			{ OperandType.BinToUInt, "binToUInt" },
			{ OperandType.HexToInt, "hexToInt" },
			{ OperandType.HexToUInt, "hexToUInt" },
			{ OperandType.CharAt, "charAt" },
			{ OperandType.ToUnit, "toUnit" },
			{ OperandType.Pow, "pow" },
			{ OperandType.Add, "add" },
			{ OperandType.Subtract, "subtract" },
			{ OperandType.Multiply, "multiply" },
			{ OperandType.Divide, "divide" },
			{ OperandType.Min, "min" },
			{ OperandType.Max, "max" },
			{ OperandType.Append, "append" },
			{ OperandType.Concat, "concat" },
			{ OperandType.Join, "join" },
			{ OperandType.Split, "split" },
			{ OperandType.Sort, "sort" },
			{ OperandType.ClearBit, "clearBit" },
			{ OperandType.SetBit, "setBit" },
			{ OperandType.TestBit, "testBit" },
			{ OperandType.AtKey, "atKey" },
			{ OperandType.AtIndex, "atIndex" }
		};

		/// <summary>
		/// Mapping of operand types to operand result types.
		/// </summary>
		public static readonly Dictionary<OperandType, OperandResultType> OperandTypesToOperandResultTypes = new Dictionary<OperandType, OperandResultType>
		{
			{ OperandType.BoolValue, OperandResultType.BoolScalar },
			{ OperandType.Value, OperandResultType.Scalar },
			{ OperandType.BoolScalarVariable, OperandResultType.BoolScalar },
			{ OperandType.ScalarVariable, OperandResultType.Scalar },
			{ OperandType.MapVariable, OperandResultType.Map },
			{ OperandType.VectorVariable, OperandResultType.Vector },
			{ OperandType.Condition, OperandResultType.BoolScalar },
			{ OperandType.Result, OperandResultType.Scalar },
			{ OperandType.Subcondition, OperandResultType.BoolScalar },
			{ OperandType.Not, OperandResultType.BoolScalar },
			{ OperandType.Exists, OperandResultType.BoolScalar },
			{ OperandType.And, OperandResultType.BoolScalar },
			{ OperandType.Or, OperandResultType.BoolScalar },
			{ OperandType.Equal, OperandResultType.BoolScalar },
			{ OperandType.NotEqual, OperandResultType.BoolScalar },
			{ OperandType.LessThan, OperandResultType.BoolScalar },
			{ OperandType.LessThanOrEqual, OperandResultType.BoolScalar },
			{ OperandType.GreaterThan, OperandResultType.BoolScalar },
			{ OperandType.GreaterThanOrEqual, OperandResultType.BoolScalar },
			{ OperandType.IsInt, OperandResultType.BoolScalar },
			{ OperandType.IsUInt, OperandResultType.BoolScalar },
			{ OperandType.IsDouble, OperandResultType.BoolScalar },
			{ OperandType.Matches, OperandResultType.BoolScalar },
			{ OperandType.MatchesRegex, OperandResultType.BoolScalar },
			{ OperandType.StartsWith, OperandResultType.BoolScalar },
			{ OperandType.EndsWith, OperandResultType.BoolScalar },
			{ OperandType.Contains, OperandResultType.BoolScalar },
			{ OperandType.Abs, OperandResultType.Scalar },
			{ OperandType.Negate, OperandResultType.Scalar },
			{ OperandType.Sqrt, OperandResultType.Scalar },
			{ OperandType.Ceiling, OperandResultType.Scalar },
			{ OperandType.Floor, OperandResultType.Scalar },
			{ OperandType.Truncate, OperandResultType.Scalar },
			{ OperandType.BoolToInt, OperandResultType.Scalar },
			{ OperandType.BoolToUInt, OperandResultType.Scalar },
			{ OperandType.BinToInt, OperandResultType.Scalar },
			{ OperandType.BinToUInt, OperandResultType.Scalar },
			{ OperandType.HexToInt, OperandResultType.Scalar },
			{ OperandType.HexToUInt, OperandResultType.Scalar },
			{ OperandType.CharAt, OperandResultType.Scalar },
			{ OperandType.ToUnit, OperandResultType.Scalar },
			{ OperandType.Pow, OperandResultType.Scalar },
			{ OperandType.Add, OperandResultType.Scalar },
			{ OperandType.Subtract, OperandResultType.Scalar },
			{ OperandType.Multiply, OperandResultType.Scalar },
			{ OperandType.Divide, OperandResultType.Scalar },
			{ OperandType.Min, OperandResultType.Scalar },
			{ OperandType.Max, OperandResultType.Scalar },
			{ OperandType.Append, OperandResultType.Scalar },
			{ OperandType.Concat, OperandResultType.Scalar },
			{ OperandType.Join, OperandResultType.Scalar },
			{ OperandType.Split, OperandResultType.Vector },
			{ OperandType.Sort, OperandResultType.Vector },
			{ OperandType.ClearBit, OperandResultType.Scalar },
			{ OperandType.SetBit, OperandResultType.Scalar },
			{ OperandType.TestBit, OperandResultType.BoolScalar },
			{ OperandType.AtKey, OperandResultType.Scalar },
			{ OperandType.AtIndex, OperandResultType.Scalar }
		};

		/// <summary>
		/// List of prohibited operand types.
		/// </summary>
		public static readonly List<OperandType> ExcludedTypes = new List<OperandType>
		{
			OperandType.None, OperandType.Condition, OperandType.Result
		};

		/// <summary>
		/// Get compatible operand types for specific result type.
		/// </summary>
		/// <param name="resultType">Result type.</param>
		/// <returns>List of operand types compatible with specific result type.</returns>
		public static IEnumerable<OperandType> GetCompatibleOperandTypes(OperandResultType resultType)
		{
			// Condition and Result are removed because they may only appear as the root of a rule.
			// None has no entry in the map, so excluding it has no effect on the query. The query
			// is lazy and is evaluated each time it is enumerated.
			return OperandTypesToOperandResultTypes
				.Where(x => x.Value == resultType)
				.Select(x => x.Key)
				.Except(ExcludedTypes);
		}

		/// <summary>
		/// Create operation from operands.
		/// </summary>
		/// <param name="type">Operation type.</param>
		/// <param name="operands">Operation operands.</param>
		/// <returns>New operation of given type.</returns>
		public static IOperand CreateOperation(OperandType type, IReadOnlyList<IOperand> operands)
		{
			// Arity is bucketed from the count, so four or more operands all map to Multiary. Each
			// case rejects counts it does not accept before indexing operands, which keeps
			// operands[0..2] in range.
			OperandArity operandCount = GetOperationArity(operands);
			switch (type)
			{
				case OperandType.Condition:
					if (operandCount != OperandArity.Unary)
						throw NewInvalidOperandNumberException(type, operands);

					return new RuleConditionExpression(operands[0]);

				case OperandType.Result:
					if (operandCount != OperandArity.Unary)
						throw NewInvalidOperandNumberException(type, operands);

					return new RuleResultExpression(operands[0]);

				case OperandType.Subcondition:
					if (operandCount != OperandArity.Unary)
						throw NewInvalidOperandNumberException(type, operands);

					return new RuleSubconditionExpression(operands[0]);

				case OperandType.NotEqual:
					if (operandCount != OperandArity.Binary)
						throw NewInvalidOperandNumberException(type, operands);

					return new BinaryBoolScalarRelationalOperationNotEqual(operands[0], operands[1]);

				case OperandType.Equal:
					if (operandCount != OperandArity.Binary)
						throw NewInvalidOperandNumberException(type, operands);

					return new BinaryBoolScalarRelationalOperationEqual(operands[0], operands[1]);

				case OperandType.GreaterThan:
					if (operandCount != OperandArity.Binary)
						throw NewInvalidOperandNumberException(type, operands);

					return new BinaryBoolScalarRelationalOperationGreater(operands[0], operands[1]);

				case OperandType.GreaterThanOrEqual:
					if (operandCount != OperandArity.Binary)
						throw NewInvalidOperandNumberException(type, operands);

					return new BinaryBoolScalarRelationalOperationGreaterOrEqual(operands[0], operands[1]);

				case OperandType.LessThan:
					if (operandCount != OperandArity.Binary)
						throw NewInvalidOperandNumberException(type, operands);

					return new BinaryBoolScalarRelationalOperationLess(operands[0], operands[1]);

				case OperandType.LessThanOrEqual:
					if (operandCount != OperandArity.Binary)
						throw NewInvalidOperandNumberException(type, operands);

					return new BinaryBoolScalarRelationalOperationLessOrEqual(operands[0], operands[1]);

				case OperandType.Not:
					if (operandCount != OperandArity.Unary)
						throw NewInvalidOperandNumberException(type, operands);

					return new UnaryBoolScalarLogicalOperationNot(operands[0]);

				case OperandType.Exists:
					if (operandCount != OperandArity.Unary)
						throw NewInvalidOperandNumberException(type, operands);

					return new UnaryBoolScalarVariableOperationExists(operands[0]);

				case OperandType.And:
					// Variadic operations accept any count from one upward. Only Nullary, meaning
					// an empty list, is rejected.
					if (operandCount != OperandArity.Unary && operandCount != OperandArity.Binary && operandCount != OperandArity.Ternary && operandCount != OperandArity.Multary)
						throw NewInvalidOperandNumberException(type, operands);

					return new MultaryBoolScalarLogicalOperationAnd(operands);

				case OperandType.Or:
					if (operandCount != OperandArity.Unary && operandCount != OperandArity.Binary && operandCount != OperandArity.Ternary && operandCount != OperandArity.Multary)
						throw NewInvalidOperandNumberException(type, operands);

					return new MultaryBoolScalarLogicalOperationOr(operands);

				case OperandType.IsInt:
					if (operandCount != OperandArity.Unary)
						throw NewInvalidOperandNumberException(type, operands);

					return new UnaryScalarToBoolScalarOperationIsInt(operands[0]);

				case OperandType.IsUInt:
					if (operandCount != OperandArity.Unary)
						throw NewInvalidOperandNumberException(type, operands);

					return new UnaryScalarToBoolScalarOperationIsUInt(operands[0]);

				case OperandType.IsDouble:
					if (operandCount != OperandArity.Unary)
						throw NewInvalidOperandNumberException(type, operands);

					return new UnaryScalarToBoolScalarOperationIsDouble(operands[0]);

				case OperandType.Matches:
					if (operandCount != OperandArity.Binary)
						throw NewInvalidOperandNumberException(type, operands);

					return new BinaryBoolScalarTextOperationMatches(operands[0], operands[1]);

				case OperandType.MatchesRegex:
					if (operandCount != OperandArity.Binary)
						throw NewInvalidOperandNumberException(type, operands);

					return new BinaryBoolScalarTextOperationMatchesRegex(operands[0], operands[1]);

				case OperandType.StartsWith:
					if (operandCount != OperandArity.Binary)
						throw NewInvalidOperandNumberException(type, operands);

					return new BinaryBoolScalarTextOperationStartsWith(operands[0], operands[1]);

				case OperandType.EndsWith:
					if (operandCount != OperandArity.Binary)
						throw NewInvalidOperandNumberException(type, operands);

					return new BinaryBoolScalarTextOperationEndsWith(operands[0], operands[1]);

				case OperandType.Contains:
					if (operandCount != OperandArity.Binary)
						throw NewInvalidOperandNumberException(type, operands);

					return new BinaryVectorToBoolScalarOperationContains(operands[0], operands[1]);

				case OperandType.CharAt:
					if (operandCount != OperandArity.Binary)
						throw NewInvalidOperandNumberException(type, operands);

					return new BinaryScalarTextOperationCharAt(operands[0], operands[1]);

				case OperandType.ToUnit:
					if (operandCount != OperandArity.Binary)
						throw NewInvalidOperandNumberException(type, operands);

					return new BinaryScalarNumericalOperationToUnit(operands[0], operands[1]);

				case OperandType.Pow:
					if (operandCount != OperandArity.Binary)
						throw NewInvalidOperandNumberException(type, operands);

					return new BinaryScalarNumericalOperationPow(operands[0], operands[1]);

				case OperandType.Add:
					if (operandCount != OperandArity.Unary && operandCount != OperandArity.Binary && operandCount != OperandArity.Ternary && operandCount != OperandArity.Multary)
						throw NewInvalidOperandNumberException(type, operands);

					return new MultaryScalarNumericalOperationAdd(operands);

				case OperandType.Subtract:
					if (operandCount != OperandArity.Unary && operandCount != OperandArity.Binary && operandCount != OperandArity.Ternary && operandCount != OperandArity.Multary)
						throw NewInvalidOperandNumberException(type, operands);

					return new MultaryScalarNumericalOperationSubtract(operands);

				case OperandType.Multiply:
					if (operandCount != OperandArity.Unary && operandCount != OperandArity.Binary && operandCount != OperandArity.Ternary && operandCount != OperandArity.Multary)
						throw NewInvalidOperandNumberException(type, operands);

					return new MultaryScalarNumericalOperationMultiply(operands);

				case OperandType.Divide:
					if (operandCount != OperandArity.Unary && operandCount != OperandArity.Binary && operandCount != OperandArity.Ternary && operandCount != OperandArity.Multary)
						throw NewInvalidOperandNumberException(type, operands);

					return new MultaryScalarNumericalOperationDivide(operands);

				case OperandType.Min:
					if (operandCount != OperandArity.Unary && operandCount != OperandArity.Binary && operandCount != OperandArity.Ternary && operandCount != OperandArity.Multary)
						throw NewInvalidOperandNumberException(type, operands);

					return new MultaryScalarNumericalOperationMin(operands);

				case OperandType.Max:
					if (operandCount != OperandArity.Unary && operandCount != OperandArity.Binary && operandCount != OperandArity.Ternary && operandCount != OperandArity.Multary)
						throw NewInvalidOperandNumberException(type, operands);

					return new MultaryScalarNumericalOperationMax(operands);

				case OperandType.Abs:
					if (operandCount != OperandArity.Unary)
						throw NewInvalidOperandNumberException(type, operands);

					return new UnaryScalarNumericalOperationAbs(operands[0]);

				case OperandType.Negate:
					if (operandCount != OperandArity.Unary)
						throw NewInvalidOperandNumberException(type, operands);

					return new UnaryScalarNumericalOperationNegate(operands[0]);

				case OperandType.Sqrt:
					if (operandCount != OperandArity.Unary)
						throw NewInvalidOperandNumberException(type, operands);

					return new UnaryScalarNumericalOperationSqrt(operands[0]);

				case OperandType.Ceiling:
					if (operandCount != OperandArity.Unary)
						throw NewInvalidOperandNumberException(type, operands);

					return new UnaryScalarNumericalOperationCeiling(operands[0]);

				case OperandType.Floor:
					if (operandCount != OperandArity.Unary)
						throw NewInvalidOperandNumberException(type, operands);

					return new UnaryScalarNumericalOperationFloor(operands[0]);

				case OperandType.Truncate:
					if (operandCount != OperandArity.Unary)
						throw NewInvalidOperandNumberException(type, operands);

					return new UnaryScalarNumericalOperationTruncate(operands[0]);

				case OperandType.BoolToInt:
					if (operandCount != OperandArity.Unary)
						throw NewInvalidOperandNumberException(type, operands);

					return new UnaryBoolToScalarOperationBoolToInt(operands[0]);

				case OperandType.BoolToUInt:
					if (operandCount != OperandArity.Unary)
						throw NewInvalidOperandNumberException(type, operands);

					return new UnaryBoolToScalarOperationBoolToUInt(operands[0]);

				case OperandType.BinToInt:
					if (operandCount != OperandArity.Unary)
						throw NewInvalidOperandNumberException(type, operands);

					return new UnaryScalarToScalarOperationBinToInt(operands[0]);

				case OperandType.BinToUInt:
					if (operandCount != OperandArity.Unary)
						throw NewInvalidOperandNumberException(type, operands);

					return new UnaryScalarToScalarOperationBinToUInt(operands[0]);

				case OperandType.HexToInt:
					if (operandCount != OperandArity.Unary)
						throw NewInvalidOperandNumberException(type, operands);

					return new UnaryScalarToScalarOperationHexToInt(operands[0]);

				case OperandType.HexToUInt:
					if (operandCount != OperandArity.Unary)
						throw NewInvalidOperandNumberException(type, operands);

					return new UnaryScalarToScalarOperationHexToUInt(operands[0]);

				case OperandType.Append:
					// Append is the only operation that requires exactly three operands. Every
					// other fixed-arity case takes one or two.
					if (operandCount != OperandArity.Ternary)
						throw NewInvalidOperandNumberException(type, operands);

					return new TernaryScalarTextOperationAppend(operands[0], operands[1], operands[2]);

				case OperandType.Concat:
					if (operandCount != OperandArity.Unary && operandCount != OperandArity.Binary && operandCount != OperandArity.Ternary && operandCount != OperandArity.Multary)
						throw NewInvalidOperandNumberException(type, operands);

					return new MultaryScalarTextOperationConcat(operands);

				case OperandType.Join:
					if (operandCount != OperandArity.Binary)
						throw NewInvalidOperandNumberException(type, operands);

					return new BinaryScalarTextOperationJoin(operands[0], operands[1]);

				case OperandType.Split:
					if (operandCount != OperandArity.Binary)
						throw NewInvalidOperandNumberException(type, operands);

					return new BinaryVectorTextOperationSplit(operands[0], operands[1]);

				case OperandType.Sort:
					if (operandCount != OperandArity.Binary)
						throw NewInvalidOperandNumberException(type, operands);

					return new BinaryVectorTextOperationSort(operands[0], operands[1]);

				case OperandType.ClearBit:
					if (operandCount != OperandArity.Binary)
						throw NewInvalidOperandNumberException(type, operands);

					return new BinaryScalarBitOperationClearBit(operands[0], operands[1]);

				case OperandType.SetBit:
					if (operandCount != OperandArity.Binary)
						throw NewInvalidOperandNumberException(type, operands);

					return new BinaryScalarBitOperationSetBit(operands[0], operands[1]);

				case OperandType.TestBit:
					if (operandCount != OperandArity.Binary)
						throw NewInvalidOperandNumberException(type, operands);

					return new BinaryBoolScalarBitOperationTestBit(operands[0], operands[1]);

				case OperandType.AtKey:
					if (operandCount != OperandArity.Binary)
						throw NewInvalidOperandNumberException(type, operands);

					return new BinaryMapToScalarOperationAt(operands[0], operands[1]);

				case OperandType.AtIndex:
					if (operandCount != OperandArity.Binary)
						throw NewInvalidOperandNumberException(type, operands);

					return new BinaryVectorToScalarOperationAt(operands[0], operands[1]);
			}

			// Reached for types with no case here, such as values, variables, Unit and None. Those
			// cannot be built as operations.
			throw new ExpressionException(ExpressionExceptionType.ArgumentException, Resources.InvalidOperand);
		}

		/// <summary>
		/// Create operation from operand.
		/// </summary>
		/// <param name="type">Operation name.</param>
		/// <param name="operand">Operand.</param>
		/// <returns>New operation of given name.</returns>
		public static IOperand CreateUnaryOperation(OperandType type, IOperand operand)
		{
			var operands = new List<IOperand>
			{
				operand
			};
			return CreateOperation(type, operands);
		}

		/// <summary>
		/// Create operation from two operands.
		/// </summary>
		/// <param name="type">Operation name.</param>
		/// <param name="operand1">First operand.</param>
		/// <param name="operand2">Second operand.</param>
		/// <returns>New operation of given name.</returns>
		public static IOperand CreateBinaryOperation(OperandType type, IOperand operand1, IOperand operand2)
		{
			var operands = new List<IOperand>
			{
				operand1,
				operand2
			};
			return CreateOperation(type, operands);
		}

		/// <summary>
		/// Create operation from three operands.
		/// </summary>
		/// <param name="type">Operation name.</param>
		/// <param name="operand1">First operand.</param>
		/// <param name="operand2">Second operand.</param>
		/// <param name="operand3">Third operand.</param>
		/// <returns>New operation of given name.</returns>
		public static IOperand CreateTernaryOperation(OperandType type, IOperand operand1, IOperand operand2, IOperand operand3)
		{
			var operands = new List<IOperand>
			{
				operand1,
				operand2,
				operand3
			};
			return CreateOperation(type, operands);
		}

		/// <summary>
		/// Create operation from many operands.
		/// </summary>
		/// <param name="type">Operation name.</param>
		/// <param name="operands">Many operands.</param>
		/// <returns>New operation of given name.</returns>
		public static IOperand CreateMultaryOperation(OperandType type, IEnumerable<IOperand> operands)
		{
			return CreateOperation(type, operands.ToList());
		}

		/// <summary>
		/// Create operand.
		/// </summary>
		/// <param name="type">Operand type or operation name.</param>
		/// <returns>New operation operand of given type or name.</returns>
		public static IOperand CreateOperand(OperandType type)
		{
			// Builds a ready-to-edit node whose children are placeholders matching the operation's
			// arity. This keeps each case's child count in step with the arity checks in
			// CreateOperation. Sort, for example, needs two placeholders because it is binary.
			switch (type)
			{
				case OperandType.BoolValue:
					return new PlaceholderOperand(OperandResultType.BoolScalar, OperandType.BoolValue);

				case OperandType.Value:
					return new PlaceholderOperand(OperandResultType.Scalar, OperandType.Value);

				case OperandType.BoolScalarVariable:
					return new PlaceholderOperand(OperandResultType.BoolScalar, OperandType.BoolScalarVariable);

				case OperandType.ScalarVariable:
					return new PlaceholderOperand(OperandResultType.Scalar, OperandType.ScalarVariable);

				case OperandType.MapVariable:
					return new PlaceholderOperand(OperandResultType.Map, OperandType.MapVariable);

				case OperandType.VectorVariable:
					return new PlaceholderOperand(OperandResultType.Vector, OperandType.VectorVariable);

				case OperandType.Condition:
				case OperandType.Subcondition:
				case OperandType.Not:
				case OperandType.IsInt:
				case OperandType.IsUInt:
				case OperandType.IsDouble:
					return CreateUnaryOperation(type, new PlaceholderOperand(OperandResultType.BoolScalar, OperandType.BoolValue));

				case OperandType.Exists:
					return CreateUnaryOperation(type, new PlaceholderOperand(OperandResultType.Scalar, OperandType.ScalarVariable));

				case OperandType.Result:
				case OperandType.Abs:
				case OperandType.Negate:
				case OperandType.Sqrt:
				case OperandType.Ceiling:
				case OperandType.Floor:
				case OperandType.Truncate:
				case OperandType.BoolToInt:
				case OperandType.BoolToUInt:
				case OperandType.BinToInt:
				case OperandType.BinToUInt:
				case OperandType.HexToInt:
				case OperandType.HexToUInt:
					return CreateUnaryOperation(type, new PlaceholderOperand(OperandResultType.Scalar, OperandType.Value));

				case OperandType.Equal:
				case OperandType.GreaterThanOrEqual:
				case OperandType.GreaterThan:
				case OperandType.LessThanOrEqual:
				case OperandType.LessThan:
				case OperandType.NotEqual:
				case OperandType.MatchesRegex:
				case OperandType.Matches:
				case OperandType.EndsWith:
				case OperandType.StartsWith:
				case OperandType.Concat:
				case OperandType.TestBit:
				case OperandType.SetBit:
				case OperandType.ClearBit:
				case OperandType.Split:
					return CreateBinaryOperation(type, new PlaceholderOperand(OperandResultType.Scalar, OperandType.Value), new PlaceholderOperand(OperandResultType.Scalar, OperandType.Value));

				case OperandType.Or:
				case OperandType.And:
					return CreateBinaryOperation(type, new PlaceholderOperand(OperandResultType.BoolScalar, OperandType.BoolValue), new PlaceholderOperand(OperandResultType.BoolScalar, OperandType.BoolValue));

				case OperandType.Append:
					return CreateTernaryOperation(type, new PlaceholderOperand(OperandResultType.Scalar, OperandType.Value), new PlaceholderOperand(OperandResultType.Scalar, OperandType.Value), new PlaceholderOperand(OperandResultType.Scalar, OperandType.Value));

				case OperandType.Join:
					return CreateBinaryOperation(type, new PlaceholderOperand(OperandResultType.Scalar, OperandType.Value), new PlaceholderOperand(OperandResultType.Vector, OperandType.VectorVariable));

				case OperandType.Sort:
					return CreateBinaryOperation(type, new PlaceholderOperand(OperandResultType.Vector, OperandType.VectorVariable), new PlaceholderOperand(OperandResultType.Vector, OperandType.VectorVariable));

				case OperandType.CharAt:
				case OperandType.ToUnit:
				case OperandType.Pow:
					return CreateBinaryOperation(type, new PlaceholderOperand(OperandResultType.Scalar, OperandType.Value), new PlaceholderOperand(OperandResultType.Scalar, OperandType.Value));

				case OperandType.Contains:
					return CreateBinaryOperation(type, new PlaceholderOperand(OperandResultType.Vector, OperandType.VectorVariable), new PlaceholderOperand(OperandResultType.Scalar, OperandType.Value));

				case OperandType.Add:
				case OperandType.Subtract:
				case OperandType.Multiply:
				case OperandType.Divide:
				case OperandType.Min:
				case OperandType.Max:
					return CreateBinaryOperation(type, new PlaceholderOperand(OperandResultType.Scalar, OperandType.Value), new PlaceholderOperand(OperandResultType.Scalar, OperandType.Value));

				case OperandType.AtKey:
					return CreateBinaryOperation(type, new PlaceholderOperand(OperandResultType.Map, OperandType.MapVariable), new PlaceholderOperand(OperandResultType.Scalar, OperandType.Value));

				case OperandType.AtIndex:
					return CreateBinaryOperation(type, new PlaceholderOperand(OperandResultType.Vector, OperandType.VectorVariable), new PlaceholderOperand(OperandResultType.Scalar, OperandType.Value));

				default:
					throw new ExpressionException(ExpressionExceptionType.ArgumentException, Resources.InvalidOperand);
			}
		}

		/// <summary>
		/// Create operand for operation child.
		/// </summary>
		/// <param name="type">Type of the operation.</param>
		/// <returns>New operand for the given operation.</returns>
		public static IOperand CreateOperandChild(OperandType type)
		{
			// Supplies one extra child for operations that accept a variable number of operands.
			// Fixed-arity operations throw because they cannot take another child.
			switch (type)
			{
				case OperandType.And:
				case OperandType.Or:
					return new PlaceholderOperand(OperandResultType.BoolScalar, OperandType.BoolValue);

				case OperandType.Add:
				case OperandType.Subtract:
				case OperandType.Multiply:
				case OperandType.Divide:
				case OperandType.Min:
				case OperandType.Max:
				case OperandType.Concat:
					return new PlaceholderOperand(OperandResultType.Scalar, OperandType.Value);

				default:
					throw new ExpressionException(ExpressionExceptionType.ArgumentException, Resources.InvalidOperand);
			}
		}

		/// <summary>
		/// Create XML element from operand.
		/// </summary>
		/// <param name="ns">XML namespace.</param>
		/// <param name="parent">Operand.</param>
		public static XElement ToXml(XNamespace ns, IOperand parent)
		{
			// Types missing from OperandTypesToOperandNames, such as None, cannot be written and
			// throw.
			if (!OperandTypesToOperandNames.ContainsKey(parent.Type))
				throw new ExpressionException(ExpressionExceptionType.InvalidOperandTypeException, Resources.InvalidOperand);

			string name = OperandTypesToOperandNames[parent.Type];
			var element = new XElement(ns + name);

			// Operations serialise only their children in order, so any unit on an operation
			// itself is not written. Children go through the same mapping check, so one unmapped
			// type anywhere throws for the whole tree.
			if (parent is IOperation operation)
			{
				int children = operation.GetOperandCount();
				for (int i = 0; i < children; i++)
				{
					IOperand child = operation.GetOperand(i);
					XElement childElement = ToXml(ns, child);
					element.Add(childElement);
				}
			}
			else
			{
				switch (parent.Type)
				{
					case OperandType.BoolValue:
						if (parent is BoolScalarValueOperand boolScalarValue)
							element.SetValue(boolScalarValue.GetValue());

						break;

					case OperandType.Value:
						if (parent is ScalarValueOperand scalarValue)
						{
							var value = scalarValue.GetValue();
							// Null values produce no value element. Empty or whitespace-only
							// values get the space-preserve attribute so that a round trip keeps
							// them. For example, a value of one space is written with that
							// attribute, while "5" is written without it.
							if (value != null)
								element.Add(new XElement(ns + "value", string.IsNullOrWhiteSpace(value) ? XmlHelper.SpacePreserveAttribute : null, value));

							// A unit element is written only when the unit is not empty, so a
							// value without a unit serialises as just its value element.
							if (!scalarValue.Unit.IsEmpty())
							{
								XElement unitElement = ToXml(ns, scalarValue.Unit);
								element.Add(unitElement);
							}
						}

						break;

					case OperandType.BoolScalarVariable:
					case OperandType.ScalarVariable:
					case OperandType.MapVariable:
					case OperandType.VectorVariable:
						// All four variable kinds share the element name "var" in
						// OperandTypesToOperandNames. The element holds only the Id text, so the
						// specific kind is not recorded in the XML.
						if (parent is SettingProperty settingProperty)
						{
							element.SetValue(settingProperty.Id.ToString());
						}
						else if (parent is VariableOperand variableOperand)
						{
							element.SetValue(variableOperand.Id.ToString());
						}
						break;

					case OperandType.Unit:
						if (parent is UnitOperand unitOperand)
						{
							XElement unitElement = ToXml(ns, unitOperand.Unit);
							element.Add(unitElement);
						}
						break;
				}
			}

			return element;
		}

		/// <summary>
		/// Create XML element from unit.
		/// </summary>
		/// <param name="ns">XML namespace.</param>
		/// <param name="unit">Unit.</param>
		public static XElement ToXml(XNamespace ns, IUnit unit)
		{
			var element = new XElement(ns + "unit");

			// Base units whose symbol is BaseUnitSymbolOne are skipped, so a dimensionless unit
			// serialises as an empty unit element. Prefix 0 and power 1 are the defaults and are
			// omitted. For example, a base unit with prefix 0 and power 2 writes only symbol and
			// power.
			foreach (BaseUnit baseUnit in unit.BaseUnits.Where(x => x.SymbolHash != BaseUnit.BaseUnitSymbolOne))
			{
				var baseElement = new XElement(ns + "baseUnit");

				if (baseUnit.Prefix != 0)
					baseElement.Add(new XElement(ns + "prefix", baseUnit.Prefix));

				baseElement.Add(new XElement(ns + "symbol", baseUnit.SymbolHash));

				if (baseUnit.Power != 1)
					baseElement.Add(new XElement(ns + "power", baseUnit.Power));

				element.Add(baseElement);
			}

			return element;
		}

		/// <summary>
		/// Validate accessibility of all variables.
		/// </summary>
		/// <param name="operand">Expression.</param>
		public static IErrorCollection ValidateAccessibility(IOperand operand)
		{
			var errors = new ErrorCollection();
			CanBeEvaluated(operand, errors);
			return errors;
		}

		/// <summary>
		/// Test if the given operand can be evaluated.
		/// </summary>
		/// <param name="operand">Expression.</param>
		/// <param name="errors">Checker errors.</param>
		private static void CanBeEvaluated(IOperand operand, ErrorCollection errors)
		{
			if (operand is IVariableOperand variable)
			{
				if (!variable.Exists)
				{
					errors.AddError(string.Format(Globals.ErrorMessageFormatProvider, Resources.SettingErrorSettingWithIdNotFoundOrHidden, variable.Id.ToString()));
					// Variables are treated as leaves, so returning here adds one error per
					// missing occurrence. The same missing Id used twice is reported twice.
					return;
				}
			}
			else if (operand is IOperation operation)
			{
				// Exists is meant to test whether a variable is present, so its operands are
				// deliberately not descended into. A missing variable inside Exists therefore adds
				// no error.
				if (operand.Type != OperandType.Exists)
					CanBeEvaluated(operation, errors);
			}
		}

		/// <summary>
		/// Test if the given operation can be evaluated.
		/// </summary>
		/// <param name="operation">Operation.</param>
		/// <param name="errors">Checker errors.</param>
		private static void CanBeEvaluated(IOperation operation, ErrorCollection errors)
		{
			int operandsCount = operation.GetOperandCount();
			for (int i = 0; i < operandsCount; i++)
			{
				CanBeEvaluated(operation.GetOperand(i), errors);
			}
		}

		/// <summary>
		/// Collect all defined, but unrecognized, unit symbols.
		/// </summary>
		/// <param name="operand">Expression.</param>
		public static IEnumerable<string> GetUnrecognizedUnitSymbols(IOperand operand)
		{
			var symbols = new HashSet<string>();
			GetUnrecognizedUnitSymbols(operand, symbols);

			return symbols;
		}

		/// <summary>
		/// Collect all defined, but unrecognized, unit symbols.
		/// </summary>
		/// <param name="operand">Expression.</param>
		/// <param name="symbols">List of all unrecognized symbols.</param>
		private static void GetUnrecognizedUnitSymbols(IOperand operand, HashSet<string> symbols)
		{
			if (operand is IOperation operation)
			{
				GetUnrecognizedUnitSymbols(operation, symbols);
				return;
			}

			// Reached only for non-operations, which must expose a non-null Unit. Symbols of base
			// units not marked Predefined are collected. The HashSet removes duplicates across the
			// whole tree.
			IEnumerable<string> unitSymbols = operand.Unit.BaseUnits
				.Where(x => !x.Predefined)
				.Select(x => x.Symbol);

			symbols.UnionWith(unitSymbols);
		}

		/// <summary>
		/// Collect all defined, but unrecognized, unit symbols.
		/// </summary>
		/// <param name="operation">Operation.</param>
		/// <param name="symbols">List of all unrecognized symbols.</param>
		private static void GetUnrecognizedUnitSymbols(IOperation operation, HashSet<string> symbols)
		{
			int operandsCount = operation.GetOperandCount();
			for (int i = 0; i < operandsCount; i++)
			{
				GetUnrecognizedUnitSymbols(operation.GetOperand(i), symbols);
			}
		}

		/// <summary>
		/// Test if the given sub-condition expression is valid.
		/// </summary>
		/// <param name="operand">Sub-condition expression.</param>
		/// <returns>True if the sub-condition expression is always True, false if it is always False, null if it cannot be easily deduced.</returns>
		private static bool? IsConditionSubconditionValid(IOperand operand)
		{
			// The result has three states: true or false means the outcome is known, and null
			// means it cannot be deduced from the expression alone.
			var subconditionValid = default(bool?);

			// Returns null unless the operand is a Subcondition Operation with at least one child.
			// Otherwise the default answer is true, and only a literal boolean first child can
			// change it to that literal's value. Any other child, such as a comparison or a
			// variable, is taken as satisfiable, so the result never becomes null once the shape
			// matches.
			if (operand is { Type: OperandType.Subcondition } &&
				operand is Operation subconditionOperation &&
				subconditionOperation.GetOperandCount() > 0)
			{
				subconditionValid = true;

				IOperand subconditionCondition = subconditionOperation.GetOperand(0);
				if (subconditionCondition.Type == OperandType.BoolValue &&
					subconditionCondition is BoolScalarValueOperand boolScalarValue)
				{
					subconditionValid = boolScalarValue.GetBoolValue();
				}
			}

			return subconditionValid;
		}

		/// <summary>
		/// Test if the given AND condition expression is valid.
		/// </summary>
		/// <param name="operand">AND condition expression.</param>
		/// <returns>True if the AND condition expression is always True, false if it may be False, null if it cannot be easily deduced.</returns>
		private static bool? IsConditionAndValid(IOperand operand)
		{
			var conditionValid = default(bool?);

			// Starts at true and stops at the first child that is not a subcondition known to be
			// true. A null child therefore makes the whole result null, and a false child makes it
			// false. An AND with no children stays true. Only Subcondition children count, so an
			// AND whose children are bare comparisons yields null.
			if (operand is { Type: OperandType.And } &&
				operand is Operation subconditionOperation)
			{
				conditionValid = true;

				var operandsCount = subconditionOperation.GetOperandCount();
				for (var i = 0; i < operandsCount; i++)
				{
					var subValid = IsConditionSubconditionValid(subconditionOperation.GetOperand(i));
					if (!subValid.HasValue || !subValid.Value)
					{
						conditionValid = subValid;
						break;
					}
				}
			}

			return conditionValid;
		}

		/// <summary>
		/// Test if the given OR condition expression is valid.
		/// </summary>
		/// <param name="operand">OR condition expression.</param>
		/// <returns>True if the OR condition expression is always True, false if it is always False, null if it cannot be easily deduced.</returns>
		private static bool? IsConditionOrValid(IOperand operand)
		{
			var conditionValid = default(bool?);

			// Starts at false and becomes true only when some child is a subcondition known to be
			// true. Null children are skipped rather than propagated, so an OR of undecidable
			// subconditions reports false and not null. ValidateCondition turns that into the
			// always-false warning. An OR with no children also stays false.
			if (operand is { Type: OperandType.Or } &&
				operand is Operation subconditionOperation)
			{
				conditionValid = false;

				var operandsCount = subconditionOperation.GetOperandCount();
				for (var i = 0; i < operandsCount; i++)
				{
					var subValid = IsConditionSubconditionValid(subconditionOperation.GetOperand(i));
					if (subValid.HasValue && subValid.Value)
					{
						conditionValid = subValid;
						break;
					}
				}
			}

			return conditionValid;
		}

		/// <summary>
		/// Test if the given NOT condition expression is valid.
		/// </summary>
		/// <param name="operand">NOT condition expression.</param>
		/// <returns>True if the NOT condition expression is always True, false if it would be always False, null if it cannot be easily deduced.</returns>
		private static bool? IsConditionNotValid(IOperand operand)
		{
			var conditionValid = default(bool?);

			if (operand is { Type: OperandType.Not } &&
				operand is Operation subconditionOperation)
			{
				// A NOT whose operand count is not exactly one, or whose child is not AND or OR,
				// reports false rather than null. The result is the value of the inner AND or OR,
				// not its negation. For example, NOT(AND(subcondition(true))) yields true here.
				conditionValid = false;

				if (subconditionOperation.GetOperandCount() == 1)
				{
					IOperand subconditionCondition = subconditionOperation.GetOperand(0);

					switch (subconditionCondition.Type)
					{
						case OperandType.And:
							conditionValid = IsConditionAndValid(subconditionCondition);
							break;

						case OperandType.Or:
							conditionValid = IsConditionOrValid(subconditionCondition);
							break;
					}
				}
			}

			return conditionValid;
		}

		/// <summary>
		/// Validate condition.
		/// </summary>
		/// <param name="operand">Condition.</param>
		public static IErrorCollection ValidateCondition(IOperand operand)
		{
			var errors = new ErrorCollection();
			var conditionValid = default(bool?);

			if (operand != null)
			{
				// Only a Condition Operation with exactly one child is inspected. Any other shape
				// leaves conditionValid null and is reported as fatal below. Null means invalid,
				// false is only a warning, and true adds nothing.
				if (operand is { Type: OperandType.Condition } &&
					operand is Operation conditionOperation &&
					conditionOperation.GetOperandCount() == 1)
				{
					IOperand conditionCondition = conditionOperation.GetOperand(0);

					switch (conditionCondition.Type)
					{
						case OperandType.Subcondition:
							conditionValid = IsConditionSubconditionValid(conditionCondition);
							break;

						case OperandType.And:
							conditionValid = IsConditionAndValid(conditionCondition);
							break;

						case OperandType.Or:
							conditionValid = IsConditionOrValid(conditionCondition);
							break;

						case OperandType.Not:
							conditionValid = IsConditionNotValid(conditionCondition);
							break;
					}
				}

				if (!conditionValid.HasValue)
				{
					errors.AddFatal(Resources.RuleErrorConditionExpressionIsInvalid);
				}
				else if (!conditionValid.Value)
				{
					errors.AddWarning(Resources.RuleErrorConditionExpressionAlwaysEvaluatesToFalse);
				}
			}
			else
			{
				// A null operand is reported as undefined, which is a separate message from a
				// malformed one.
				errors.AddFatal(Resources.RuleErrorConditionExpressionIsUndefined);
			}

			return errors;
		}

		/// <summary>
		/// Compute in how many places is a given property present in an operand.
		/// </summary>
		/// <param name="operand">Operand.</param>
		/// <param name="itemId">Property.</param>
		public static int GetItemCount(IOperand operand, IItemId itemId)
		{
			var itemsCount = 0;

			// Counts matching SettingProperty leaves using IsCompatible rather than equality,
			// recursing through operations. Other variable operands are not counted.
			if (operand is IOperation operation)
			{
				int operandsCount = operation.GetOperandCount();
				for (int i = 0; i < operandsCount; ++i)
				{
					IOperand child = operation.GetOperand(i);
					itemsCount += GetItemCount(child, itemId);
				}
			}
			else if (operand is SettingProperty settingProperty &&
				settingProperty.Id.IsCompatible(itemId))
			{
				++itemsCount;
			}

			return itemsCount;
		}

		/// <summary>
		/// Get the arity of an operation with the given operands.
		/// </summary>
		/// <param name="operands">Operands.</param>
		private static OperandArity GetOperationArity(IReadOnlyList<IOperand> operands)
		{
			switch (operands.Count)
			{
				case 0:
					return OperandArity.Nullary;

				case 1:
					return OperandArity.Unary;

				case 2:
					return OperandArity.Binary;

				case 3:
					return OperandArity.Ternary;

				default:
					return OperandArity.Multary;
			}
		}

		/// <summary>
		/// Assumes the operation type has an entry in OperandTypesToOperandNames. The message
		/// includes the actual operand count.
		/// </summary>
		private static ExpressionException NewInvalidOperandNumberException(OperandType operandType, IReadOnlyList<IOperand> operands)
		{
			string operationName = OperandTypesToOperandNames[operandType];
			string message = string.Format(Globals.ErrorMessageFormatProvider, Resources.OperationHasIncorrectNumberOfArguments, operationName, operands.Count);
			return new ExpressionException(ExpressionExceptionType.InvalidOperandNumberException, message);
		}
	}
}
