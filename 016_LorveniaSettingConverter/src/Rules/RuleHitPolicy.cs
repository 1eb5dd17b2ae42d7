/*
 * Two hit policies for rules, Single and Multi; Single is 0 and therefore the default value.
 */
#region ========================================================================= USING =====================================
#endregion

#region ========================================================================= INFORMATION ===============================
#endregion

namespace Lorvenia.SettingConverter.Rules
{
    public enum RuleHitPolicy
    {
        Single,
        Multi
    }
}
