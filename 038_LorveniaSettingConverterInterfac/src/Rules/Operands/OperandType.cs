/*
 * Names each kind of rule node in three blank-line groups: values, variables, units and rule
 * parts; logical and comparison tests; arithmetic, conversion, text, bit and collection functions.
 */
namespace Lorvenia.SettingConverter.Interface.Rules.Operands
{
    public enum OperandType
    {
        /// <summary>
        /// No explicit values are given, so members are numbered by position starting with None at
        /// 0. Inserting or reordering members changes the numbers of every member after that point.
        /// </summary>
        None,

        BoolValue,
        Value,
        BooleanScalarValue,
        IntegerScalarValue,
        UIntegerScalarValue,
        StringScalarValue,
        BoolScalarVariable,
        ScalarVariable,
        VectorVariable,
        MapVariable,
        Unit,
        Condition,
        Result,
        Subcondition,

        Not,
        Exists,
        And,
        Or,
        Equal,
        NotEqual,
        LessThan,
        LessThanOrEqual,
        GreaterThan,
        GreaterThanOrEqual,
        IsInt,
        IsUInt,
        IsDouble,
        Matches,
        MatchesRegex,
        StartsWith,
        EndsWith,
        Contains,

        Abs,
        Negate,
        Sqrt,
        Ceiling,
        Floor,
        Truncate,
        BoolToInt,
        BoolToUInt,
        BinToInt,
        BinToUInt,
        HexToInt,
        HexToUInt,
        CharAt,
        ToUnit,
        Pow,
        Add,
        Subtract,
        Multiply,
        Divide,
        Min,
        Max,
        Append,
        Concat,
        Join,
        Split,
        Sort,
        ClearBit,
        SetBit,
        TestBit,
        AtKey,
        AtIndex
    }
}
