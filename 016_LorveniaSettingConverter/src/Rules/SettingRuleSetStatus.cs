/*
 * Overall result of a setting rule set: OK is 0 and the default, followed by Failed and
 * SettingNotFoundOrHidden.
 */
#region ========================================================================= USING =====================================
#endregion

#region ========================================================================= INFORMATION ===============================
#endregion

namespace Lorvenia.SettingConverter.Rules
{
    public enum SettingRuleSetStatus
    {
        OK,
        Failed,
        SettingNotFoundOrHidden
    }
}
