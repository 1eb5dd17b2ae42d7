using System;

using Lorvenia.SettingConverter.Consts;

namespace Lorvenia.SettingConverter.Rules.Consts
{
  /// <summary>
  /// Defines rule constants.
  /// </summary>
  public static class RuleConsts
  {
    #region Values.
    /// <summary>
    /// The value of a Boolean value.
    /// </summary>
    public const string BoolValue = "boolValue";

    /// <summary>
    /// The value of a value that is not Boolean, an integer, a string, ...
    /// </summary>
    public const string Value = "val";

    /// <summary>
    /// The value of a Value element.
    /// </summary>
    public const string ValueValue = "value";

    /// <summary>
    /// The unit of a Value element.
    /// </summary>
    public const string ValueUnit = "unit";

    /// <summary>
    /// The string representation of a BaseUnit element.
    /// </summary>
    public const string BaseUnit = "baseUnit";

    /// <summary>
    /// The prefix of a BaseUnit element.
    /// </summary>
    public const string BaseUnitPrefix = "prefix";

    /// <summary>
    /// The symbol of a BaseUnit element.
    /// </summary>
    public const string BaseUnitSymbol = "symbol";

    /// <summary>
    /// The power of a BaseUnit element.
    /// </summary>
    public const string BaseUnitPower = "power";
    #endregion

    #region XML representation.
    /// <summary>
    /// Variable element name.
    /// </summary>
    public const string Variable = "var";

    /// <summary>
    /// Unit element name.
    /// </summary>
    public const string Unit = "unit";

    /// <summary>
    /// Condition element name.
    /// </summary>
    public const string Condition = "condition";

    /// <summary>
    /// Result element name.
    /// </summary>
    public const string Result = "result";

    /// <summary>
    /// Subcondition element name.
    /// </summary>
    public const string Subcondition = "subcondition";

    /// <summary>
    /// Not element name.
    /// </summary>
    public const string Not = "not";

    /// <summary>
    /// Exists element name.
    /// </summary>
    public const string Exists = "exists";

    /// <summary>
    /// And element name.
    /// </summary>
    public const string And = "and";

    /// <summary>
    /// Or element name.
    /// </summary>
    public const string Or = "or";

    /// <summary>
    /// Equal element name.
    /// </summary>
    public const string Equal = "equal";

    /// <summary>
    /// NotEqual element name.
    /// </summary>
    public const string NotEqual = "notEqual";

    /// <summary>
    /// LessThan element name.
    /// </summary>
    public const string LessThan = "less";

    /// <summary>
    /// LessThanOrEqual element name.
    /// </summary>
    public const string LessThanOrEqual = "lessOrEqual";

    /// <summary>
    /// GreaterThan element name.
    /// </summary>
    public const string GreaterThan = "greater";

    /// <summary>
    /// GreaterThanOrEqual element name.
    /// </summary>
    public const string GreaterThanOrEqual = "greaterOrEqual";

    /// <summary>
    /// IsInt element name.
    /// </summary>
    public const string IsInt = "isInt";

    /// <summary>
    /// IsUInt element name.
    /// </summary>
    public const string IsUInt = "isUInt";

    /// <summary>
    /// IsDouble element name.
    /// </summary>
    public const string IsDouble = "isDouble";

    /// <summary>
    /// Matches element name.
    /// </summary>
    public const string Matches = "matches";

    /// <summary>
    /// MatchesRegex element name.
    /// </summary>
    public const string MatchesRegex = "matchesRegex";

    /// <summary>
    /// StartsWith element name.
    /// </summary>
    public const string StartsWith = "startsWith";

    /// <summary>
    /// EndsWith element name.
    /// </summary>
    public const string EndsWith = "endsWith";

    /// <summary>
    /// Contains element name.
    /// </summary>
    public const string Contains = "contains";

    /// <summary>
    /// Abs element name.
    /// </summary>
    public const string Abs = "abs";

    /// <summary>
    /// Negate element name.
    /// </summary>
    public const string Negate = "negate";

    /// <summary>
    /// Sqrt element name.
    /// </summary>
    public const string Sqrt = "sqrt";

    /// <summary>
    /// Ceiling element name.
    /// </summary>
    public const string Ceiling = "ceiling";

    /// <summary>
    /// Floor element name.
    /// </summary>
    public const string Floor = "floor";

    /// <summary>
    /// Truncate element name.
    /// </summary>
    public const string Truncate = "truncate";

    /// <summary>
    /// BoolToInt element name.
    /// </summary>
    public const string BoolToInt = "boolToInt";

    /// <summary>
    /// BoolToUInt element name.
    /// </summary>
    public const string BoolToUInt = "boolToUInt";

    /// <summary>
    /// BinToInt element name.
    /// </summary>
    public const string BinToInt = "binToInt";

    /// <summary>
    /// BinToUInt element name.
    /// </summary>
    public const string BinToUInt = "binToUInt";

    /// <summary>
    /// HexToInt element name.
    /// </summary>
    public const string HexToInt = "hexToInt";

    /// <summary>
    /// HexToUInt element name.
    /// </summary>
    public const string HexToUInt = "hexToUInt";

    /// <summary>
    /// CharAt element name.
    /// </summary>
    public const string CharAt = "charAt";

    /// <summary>
    /// ToUnit element name.
    /// </summary>
    public const string ToUnit = "toUnit";

    /// <summary>
    /// Pow element name.
    /// </summary>
    public const string Pow = "pow";

    /// <summary>
    /// Add element name.
    /// </summary>
    public const string Add = "add";

    /// <summary>
    /// Subtract element name.
    /// </summary>
    public const string Subtract = "subtract";

    /// <summary>
    /// Multiply element name.
    /// </summary>
    public const string Multiply = "multiply";

    /// <summary>
    /// Divide element name.
    /// </summary>
    public const string Divide = "divide";

    /// <summary>
    /// Min element name.
    /// </summary>
    public const string Min = "min";

    /// <summary>
    /// Max element name.
    /// </summary>
    public const string Max = "max";

    /// <summary>
    /// Append element name.
    /// </summary>
    public const string Append = "append";

    /// <summary>
    /// Concat element name.
    /// </summary>
    public const string Concat = "concat";

    /// <summary>
    /// Join element name.
    /// </summary>
    public const string Join = "join";

    /// <summary>
    /// Split element name.
    /// </summary>
    public const string Split = "split";

    /// <summary>
    /// Sort element name.
    /// </summary>
    public const string Sort = "sort";

    /// <summary>
    /// ClearBit element name.
    /// </summary>
    public const string ClearBit = "clearBit";

    /// <summary>
    /// SetBit element name.
    /// </summary>
    public const string SetBit = "setBit";

    /// <summary>
    /// TestBit element name.
    /// </summary>
    public const string TestBit = "testBit";

    /// <summary>
    /// AtKey element name.
    /// </summary>
    public const string AtKey = "atKey";

    /// <summary>
    /// AtIndex element name.
    /// </summary>
    public const string AtIndex = "atIndex";

    /// <summary>
    /// Boolean value true string.
    /// </summary>
    public const string BoolTrue = "true";

    /// <summary>
    /// Boolean value true integer.
    /// </summary>
    public const string BoolTrueInt = "1";

    /// <summary>
    /// Separator of collections items.
    /// </summary>
    public const string CollectionSeparator = ", ";

    /// <summary>
    /// Format of a vector.
    /// </summary>
    public const string Vector = "(VECTOR ({0}))";

    /// <summary>
    /// Format of a map.
    /// </summary>
    public const string Map = "(MAP ({0}))";

    /// <summary>
    /// Separator of operation operands.
    /// </summary>
    public const string OperationOperandSeparator = ",";
    #endregion

    #region Operators.
    /// <summary>
    /// And operator.
    /// </summary>
    public const string OperatorAnd = "and";

    /// <summary>
    /// Or operator.
    /// </summary>
    public const string OperatorOr = "or";

    /// <summary>
    /// Equal operator.
    /// </summary>
    public const string OperatorEqual = "==";

    /// <summary>
    /// NotEqual operator.
    /// </summary>
    public const string OperatorNotEqual = "!=";

    /// <summary>
    /// LessThan operator.
    /// </summary>
    public const string OperatorLessThan = "<";

    /// <summary>
    /// LessThanOrEqual operator.
    /// </summary>
    public const string OperatorLessThanOrEqual = "<=";

    /// <summary>
    /// GreaterThan operator.
    /// </summary>
    public const string OperatorGreaterThan = ">";

    /// <summary>
    /// GreaterThanOrEqual operator.
    /// </summary>
    public const string OperatorGreaterThanOrEqual = ">=";

    /// <summary>
    /// Add operator.
    /// </summary>
    public const string OperatorAdd = "+";

    /// <summary>
    /// Substract operator.
    /// </summary>
    public const string OperatorSubtract = "-";

    /// <summary>
    /// Multiply operator.
    /// </summary>
    public const string OperatorMultiply = "*";

    /// <summary>
    /// Divide operator.
    /// </summary>
    public const string OperatorDivide = "/";
    #endregion

    #region Strings and characters.
    /// <summary>
    /// Opening parenthesis.
    /// </summary>
    public const string OpeningParenthesis = "(";

    /// <summary>
    /// Closing parenthesis.
    /// </summary>
    public const string ClosingParenthesis = ")";

    /// <summary>
    /// Opening square bracket.
    /// </summary>
    public const string OpeningSquareBracket = "[";

    /// <summary>
    /// Closing square bracket.
    /// </summary>
    public const string ClosingSquareBracket = "]";

    /// <summary>
    /// Placeholder format.
    /// </summary>
    public const string PlaceholderFormat = "({0})";

    /// <summary>
    /// Boolean scalar placeholder.
    /// </summary>
    public const string BoolScalarPlaceholder = "empty";

    /// <summary>
    /// Scalar placeholder.
    /// </summary>
    public const string ScalarPlaceholder = "empty";

    /// <summary>
    /// Vector placeholder.
    /// </summary>
    public const string VectorPlaceholder = "VECTOR";

    /// <summary>
    /// Map placeholder.
    /// </summary>
    public const string MapPlaceholder = "MAP";

    /// <summary>
    /// Unit placeholder.
    /// </summary>
    public const string UnitPlaceholder = "empty";

    /// <summary>
    /// Format of matrix connection string. Mandatory arguments: 1 = motor name, 2 = option name, 3 = +/-.
    /// </summary>
    public const string MatrixConnectionFormat = "'{0}' - '{1}' - {2}";

    /// <summary>
    /// Format of value string.
    /// </summary>
    public static readonly string ValueStringFormat = "\"{0}\"";

    /// <summary>
    /// Format of value string with unit.
    /// </summary>
    public static readonly string ValueWithUnitFormat = "{0} [{1}]";

    /// <summary>
    /// Format of an operator with spaces. Mandatory arguments: 0 = operator.
    /// </summary>
    public static readonly string OperatorWithSpacesFormat = " {0} ";

    /// <summary>
    /// Unary operation format. Mandatory arguments: 0 = name of the operation.
    /// </summary>
    public static readonly string UnaryOperationFormat = "{0}({{0}})";

    /// <summary>
    /// Unary operation with a value format. Mandatory arguments: 0 = name of the operation.
    /// </summary>
    public static readonly string UnaryOperationWithValueFormat = "{0}({{0}} => {{1}})";

    /// <summary>
    /// Binary operation format. Mandatory arguments: 0 = name of the operation.
    /// </summary>
    public static readonly string BinaryOperationFormat = "{0}({{0}}, {{1}})";

    /// <summary>
    /// Binary relational operation format. Mandatory arguments: 0 = operator.
    /// </summary>
    public static readonly string BinaryRelationalOperationFormat = "({{0}} {0} {{1}})";

    /// <summary>
    /// Ternary operation format. Mandatory arguments: 0 = name of the operation.
    /// </summary>
    public static readonly string TernaryOperationFormat = "{0}({{0}}, {{1}}, {{2}})";

    /// <summary>
    /// Multary operation format. Mandatory arguments: 0 = name of the operation.
    /// </summary>
    public static readonly string MultaryOperationFormat = "{0}({{0}})";

    /// <summary>
    /// Multary operation without name format. Mandatory arguments: 0 = operands.
    /// </summary>
    public static readonly string MultaryOperationWithoutNameFormat = "({0})";

    /// <summary>
    /// Format of scalar op1 with unit op2. Mandatory arguments: 0 = op1, 1 = op2.
    /// </summary>
    public static readonly string ScalarWithUnitFormat = "{0} [{1}]";

    /// <summary>
    /// The format of a variable operand.
    /// </summary>
    public static readonly string VariableFormat = string.Format(Globals.InternalFormatProvider, UnaryOperationFormat, Variable);

    /// <summary>
    /// The format of a subcondition operand.
    /// </summary>
    public static readonly string SubconditionFormat = string.Format(Globals.InternalFormatProvider, UnaryOperationFormat, Subcondition);

    /// <summary>
    /// The format of a not operand.
    /// </summary>
    public static readonly string NotFormat = string.Format(Globals.InternalFormatProvider, UnaryOperationFormat, Not);

    /// <summary>
    /// The format of an exists operand.
    /// </summary>
    public static readonly string ExistsFormat = string.Format(Globals.InternalFormatProvider, UnaryOperationFormat, Exists);

    /// <summary>
    /// The format of an equal operand.
    /// </summary>
    public static readonly string EqualFormat = string.Format(Globals.InternalFormatProvider, BinaryRelationalOperationFormat, OperatorEqual);

    /// <summary>
    /// The format of a not equal operand.
    /// </summary>
    public static readonly string NotEqualFormat = string.Format(Globals.InternalFormatProvider, BinaryRelationalOperationFormat, OperatorNotEqual);

    /// <summary>
    /// The format of a less than operand.
    /// </summary>
    public static readonly string LessThanFormat = string.Format(Globals.InternalFormatProvider, BinaryRelationalOperationFormat, OperatorLessThan);

    /// <summary>
    /// The format of a less than or equal operand.
    /// </summary>
    public static readonly string LessThanOrEqualFormat = string.Format(Globals.InternalFormatProvider, BinaryRelationalOperationFormat, OperatorLessThanOrEqual);

    /// <summary>
    /// The format of a greater than operand.
    /// </summary>
    public static readonly string GreaterThanFormat = string.Format(Globals.InternalFormatProvider, BinaryRelationalOperationFormat, OperatorGreaterThan);

    /// <summary>
    /// The format of a greater than or equal operand.
    /// </summary>
    public static readonly string GreaterThanOrEqualFormat = string.Format(Globals.InternalFormatProvider, BinaryRelationalOperationFormat, OperatorGreaterThanOrEqual);

    /// <summary>
    /// The format of an IsInt operand.
    /// </summary>
    public static readonly string IsIntFormat = string.Format(Globals.InternalFormatProvider, UnaryOperationFormat, IsInt);

    /// <summary>
    /// The format of an IsUInt operand.
    /// </summary>
    public static readonly string IsUIntFormat = string.Format(Globals.InternalFormatProvider, UnaryOperationFormat, IsUInt);

    /// <summary>
    /// The format of an IsDouble operand.
    /// </summary>
    public static readonly string IsDoubleFormat = string.Format(Globals.InternalFormatProvider, UnaryOperationFormat, IsDouble);

    /// <summary>
    /// The format of a Matches operand.
    /// </summary>
    public static readonly string MatchesFormat = string.Format(Globals.InternalFormatProvider, BinaryOperationFormat, Matches);

    /// <summary>
    /// The format of a MatchesRegex operand.
    /// </summary>
    public static readonly string MatchesRegexFormat = string.Format(Globals.InternalFormatProvider, BinaryOperationFormat, MatchesRegex);

    /// <summary>
    /// The format of a StartsWith operand.
    /// </summary>
    public static readonly string StartsWithFormat = string.Format(Globals.InternalFormatProvider, BinaryOperationFormat, StartsWith);

    /// <summary>
    /// The format of an EndsWith operand.
    /// </summary>
    public static readonly string EndsWithFormat = string.Format(Globals.InternalFormatProvider, BinaryOperationFormat, EndsWith);

    /// <summary>
    /// The format of a Contains operand.
    /// </summary>
    public static readonly string ContainsFormat = string.Format(Globals.InternalFormatProvider, BinaryOperationFormat, Contains);

    /// <summary>
    /// The format of an Abs operand.
    /// </summary>
    public static readonly string AbsFormat = string.Format(Globals.InternalFormatProvider, UnaryOperationFormat, Abs);

    /// <summary>
    /// The format of a Negate operand.
    /// </summary>
    public static readonly string NegateFormat = "(-{0})";

    /// <summary>
    /// The format of a Sqrt operand.
    /// </summary>
    public static readonly string SqrtFormat = string.Format(Globals.InternalFormatProvider, UnaryOperationFormat, Sqrt);

    /// <summary>
    /// The format of a Ceiling operand.
    /// </summary>
    public static readonly string CeilingFormat = string.Format(Globals.InternalFormatProvider, UnaryOperationFormat, Ceiling);

    /// <summary>
    /// The format of a Floor operand.
    /// </summary>
    public static readonly string FloorFormat = string.Format(Globals.InternalFormatProvider, UnaryOperationFormat, Floor);

    /// <summary>
    /// The format of a Truncate operand.
    /// </summary>
    public static readonly string TruncateFormat = string.Format(Globals.InternalFormatProvider, UnaryOperationFormat, Truncate);

    /// <summary>
    /// The format of a BoolToInt operand.
    /// </summary>
    public static readonly string BoolToIntFormat = string.Format(Globals.InternalFormatProvider, UnaryOperationFormat, BoolToInt);

    /// <summary>
    /// The format of a BoolToUInt operand.
    /// </summary>
    public static readonly string BoolToUIntFormat = string.Format(Globals.InternalFormatProvider, UnaryOperationFormat, BoolToUInt);

    /// <summary>
    /// The format of a BinToInt operand.
    /// </summary>
    public static readonly string BinToIntFormat = string.Format(Globals.InternalFormatProvider, UnaryOperationFormat, BinToInt);

    /// <summary>
    /// The format of a BinToUInt operand.
    /// </summary>
    public static readonly string BinToUIntFormat = string.Format(Globals.InternalFormatProvider, UnaryOperationFormat, BinToUInt);

    /// <summary>
    /// The format of a HexToInt operand.
    /// </summary>
    public static readonly string HexToIntFormat = string.Format(Globals.InternalFormatProvider, UnaryOperationFormat, HexToInt);

    /// <summary>
    /// The format of a HexToUInt operand.
    /// </summary>
    public static readonly string HexToUIntFormat = string.Format(Globals.InternalFormatProvider, UnaryOperationFormat, HexToUInt);

    /// <summary>
    /// The format of a CharAt operand.
    /// </summary>
    public static readonly string CharAtFormat = string.Format(Globals.InternalFormatProvider, BinaryOperationFormat, CharAt);

    /// <summary>
    /// The format of a Pow operand.
    /// </summary>
    public static readonly string PowFormat = string.Format(Globals.InternalFormatProvider, BinaryOperationFormat, Pow);

    /// <summary>
    /// The format of a Min operand.
    /// </summary>
    public static readonly string MinFormat = string.Format(Globals.InternalFormatProvider, MultaryOperationFormat, Min);

    /// <summary>
    /// The format of a Max operand.
    /// </summary>
    public static readonly string MaxFormat = string.Format(Globals.InternalFormatProvider, MultaryOperationFormat, Max);

    /// <summary>
    /// The format of an Append operand.
    /// </summary>
    public static readonly string AppendFormat = string.Format(Globals.InternalFormatProvider, TernaryOperationFormat, Append);

    /// <summary>
    /// The format of a Concat operand.
    /// </summary>
    public static readonly string ConcatFormat = string.Format(Globals.InternalFormatProvider, MultaryOperationFormat, Concat);

    /// <summary>
    /// The format of a Join operand.
    /// </summary>
    public static readonly string JoinFormat = string.Format(Globals.InternalFormatProvider, BinaryOperationFormat, Join);

    /// <summary>
    /// The format of a Split operand.
    /// </summary>
    public static readonly string SplitFormat = string.Format(Globals.InternalFormatProvider, BinaryOperationFormat, Split);

    /// <summary>
    /// The format of a Sort operand.
    /// </summary>
    public static readonly string SortFormat = string.Format(Globals.InternalFormatProvider, BinaryOperationFormat, Sort);

    /// <summary>
    /// The format of a ClearBit operand.
    /// </summary>
    public static readonly string ClearBitFormat = string.Format(Globals.InternalFormatProvider, BinaryOperationFormat, ClearBit);

    /// <summary>
    /// The format of a SetBit operand.
    /// </summary>
    public static readonly string SetBitFormat = string.Format(Globals.InternalFormatProvider, BinaryOperationFormat, SetBit);

    /// <summary>
    /// The format of a TestBit operand.
    /// </summary>
    public static readonly string TestBitFormat = string.Format(Globals.InternalFormatProvider, BinaryOperationFormat, TestBit);

    /// <summary>
    /// The format of an AtKey operand.
    /// </summary>
    public static readonly string AtKeyFormat = string.Format(Globals.InternalFormatProvider, BinaryOperationFormat, AtKey);

    /// <summary>
    /// The format of an AtIndex operand.
    /// </summary>
    public static readonly string AtIndexFormat = string.Format(Globals.InternalFormatProvider, BinaryOperationFormat, AtIndex);

    /// <summary>
    /// The format of an and passed as a subcondition.
    /// </summary>
    public static readonly string AndSubconditionFormat = string.Format(Globals.InternalFormatProvider, " {0} {1}", And, Subcondition);

    /// <summary>
    /// The format of an and passed as a subcondition, starting on a new line.
    /// </summary>
    public static readonly string NewLineAndSubconditionFormat = string.Format(Globals.InternalFormatProvider, "{0}{1} {2}", System.Environment.NewLine, And, Subcondition);

    /// <summary>
    /// The format of an or passed as a subcondition.
    /// </summary>
    public static readonly string OrSubconditionFormat = string.Format(Globals.InternalFormatProvider, " {0} {1}", Or, Subcondition);

    /// <summary>
    /// The format of an or passed as a subcondition, starting on a new line.
    /// </summary>
    public static readonly string NewLineOrSubconditionFormat = string.Format(Globals.InternalFormatProvider, "{0}{1} {2}", System.Environment.NewLine, Or, Subcondition);

    /// <summary>
    /// Null value.
    /// </summary>
    public static readonly string NullValue = string.Empty;
    #endregion
  }
}
