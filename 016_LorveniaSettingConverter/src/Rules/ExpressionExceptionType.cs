/*
 * Categories of failure for rule expressions. Several members are named after .NET exception
 * types, and the rest cover operands, return type, item ids, units and schema validation. Unknown
 * is 0, so an unset field reads as Unknown.
 */
#region ========================================================================= USING =====================================
using System;
#endregion

namespace Lorvenia.SettingConverter.Rules
{
    public enum ExpressionExceptionType
    {
        Unknown,
        FormatException,
        InvalidOperationException,
        IndexOutOfRangeException,
        ArgumentException,
        NullOperandException,
        InvalidOperandTypeException,
        InvalidOperandNumberException,
        InvalidExpressionReturnTypeException,
        InvalidExpression,
        InvalidItemId,
        ItemNotFoundOrHidden,
        InconsistentUnitsException,
        XmlSchemaValidationException
    }
}
