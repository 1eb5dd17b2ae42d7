/*
 * Overall result of a matrix rule set; OK is 0 and therefore the default value.
 */
#region ========================================================================= USING =====================================
#endregion

namespace Lorvenia.SettingConverter.Rules
{
    public enum MatrixRuleSetStatus
    {
        OK,
        Failed,
        MatrixNotFound
    }
}
