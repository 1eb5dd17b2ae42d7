using System;

namespace Lorvenia.SettingConverter.Interface.Rules.Operands
{
    /// <summary>
    /// Represents the arity of an operation,
    /// or the number of its arguments.
    /// </summary>
    public enum OperandArity
    {
        Nullary = 0,
        Unary = 1,
        Binary = 2,
        Ternary = 3,
        /// <summary>
        /// Int32.MaxValue is the marker for an unbounded number of arguments.
        /// </summary>
        Multary = Int32.MaxValue
    }
}
