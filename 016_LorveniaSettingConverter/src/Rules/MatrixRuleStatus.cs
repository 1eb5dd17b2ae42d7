/*
 * Result of evaluating one matrix rule, grouped by the part of the rule it concerns: condition,
 * input, output, then connection, followed by Succeeded and MatrixNotFound. NotEvaluated is 0, so
 * a status that was never assigned reads as not evaluated.
 */
#region ========================================================================= USING =====================================
#endregion

#region ========================================================================= INFORMATION ===============================
#endregion

namespace Lorvenia.SettingConverter.Rules
{
    public enum MatrixRuleStatus
    {
        NotEvaluated,
        ConditionItemNotFoundOrHidden,
        ConditionNotSatisfied,
        ConditionFailed,
        InputItemNotFoundOrHidden,
        InputFailed,
        InputNotFound,
        OutputItemNotFoundOrHidden,
        OutputFailed,
        OutputNotFound,
        ConnectionFailed,
        UnsupportedConnectionType,
        Succeeded,
        MatrixNotFound
    }
}
