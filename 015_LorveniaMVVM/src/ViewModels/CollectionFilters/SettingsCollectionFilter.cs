using System;
using System.Linq;
using Lorvenia.Data.Models;
using Lorvenia.SettingConverter.Interface.Rules.Operands;
using Lorvenia.SettingConverter.Rules;

namespace Lorvenia.MVVM.ViewModels.CollectionFilters
{
    /// <summary>
    /// Which setting rule sets and rule subsets a filter lets through: each text of the filter
    /// must be found (ignoring case) in the matching field; an empty text lets everything through.
    /// </summary>
    public class SettingsCollectionFilter
    {
        private readonly SettingsFilterModel _filter;

        public SettingsCollectionFilter(SettingsFilterModel filter)
        {
            _filter = filter;
        }

        public bool RulesetsFilter(object item)
        {
            return item is SettingRuleSet ruleSet
                && Matches(ruleSet.FullName, _filter.AffectedSetting)
                && Matches(ruleSet.Id?.ItemSource.ToString(), _filter.FileType)
                && Matches(ruleSet.RuleHitPolicy.ToString(), _filter.HitRule)
                && Matches(ruleSet.Notes, _filter.Notes)
                && ruleSet.RuleSubsets.Any(RuleSubsetsFilterLocal);
        }

        public bool RuleSubsetsFilterLocal(object item)
        {
            return item is SettingRuleSubset subset
                && Matches(subset.Description, _filter.Description)
                && (string.IsNullOrEmpty(_filter.Condition) && string.IsNullOrEmpty(_filter.Result) && string.IsNullOrEmpty(_filter.ReportMessage)
                    || subset.Rules.Any(x => Matches(x.ConditionExpression?.ToFormattedString(OperandFormat.Generic), _filter.Condition)
                        && Matches(x.ResultExpression?.ToFormattedString(OperandFormat.Generic), _filter.Result)
                        && Matches(x.Comment, _filter.ReportMessage)));
        }

        internal static bool Matches(string value, string text)
        {
            return string.IsNullOrEmpty(text) || (value ?? string.Empty).IndexOf(text, StringComparison.OrdinalIgnoreCase) >= 0;
        }
    }
}
