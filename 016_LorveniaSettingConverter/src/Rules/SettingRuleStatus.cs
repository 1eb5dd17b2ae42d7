/*
 * Result of one setting rule, grouped as condition cases, then value cases, then Succeeded and
 * SettingNotFound. NotEvaluated is 0, so an unassigned status reads as not evaluated.
 */
#region ========================================================================= USING =====================================
#endregion

#region ========================================================================= INFORMATION ===============================
#endregion

namespace Lorvenia.SettingConverter.Rules
{
    public enum SettingRuleStatus
    {
        NotEvaluated,
        ConditionItemNotFoundOrHidden,
        ConditionNotSatisfied,
        ConditionFailed,
        ValueItemNotFoundOrHidden,
        ValueFailed,
        Succeeded,
        SettingNotFound
    }
}
