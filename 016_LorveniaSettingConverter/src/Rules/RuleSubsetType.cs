/*
 * Kind of rule-set entry, either a single Rule or a RuleTable; Rule is 0 and therefore the default
 * value.
 */
#region ========================================================================= USING =====================================
#endregion

#region ========================================================================= INFORMATION ===============================
#endregion

namespace Lorvenia.SettingConverter.Rules
{
    public enum RuleSubsetType
    {
        Rule,
        RuleTable
    }
}
