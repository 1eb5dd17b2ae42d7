/*
 * Kind of rule, with Unknown as the 0 default. The same five names, in the same order, open both
 * report result enums, so values 0 to 4 line up.
 */
#region ========================================================================= USING =====================================
#endregion

#region ========================================================================= INFORMATION ===============================
#endregion

namespace Lorvenia.SettingConverter.Rules
{
    public enum RuleType
    {
        Unknown,
        Strict,
        Recommended,
        Manual,
        Unavailable,
    }
}
