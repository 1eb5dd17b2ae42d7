using System.Linq;
using Lorvenia.Data.Extensions;
using Lorvenia.Data.Models;
using Lorvenia.SettingConverter.Interface.Rules.Operands;
using Lorvenia.SettingConverter.Rules;

namespace Lorvenia.MVVM.ViewModels.CollectionFilters
{
    /// <summary>
    /// Which matrix rule sets and rule subsets a filter lets through: the matrix and connection
    /// type must be among those ticked (none ticked lets all through), and each text must be found
    /// in the matching field.
    /// </summary>
    public class MatrixCollectionFilter
    {
        private readonly MatricesFilterModel _filter;

        public MatrixCollectionFilter(MatricesFilterModel filter)
        {
            _filter = filter;
        }

        public bool MatrixRuleSetsFilter(object item)
        {
            return item is MatrixRuleSet ruleSet
                && (_filter.Matrices == null || _filter.Matrices.Count == 0 || _filter.Matrices.Contains(ruleSet.FullName))
                && ruleSet.RuleSubsets.Any(MatrixRuleSubsetFilter);
        }

        public bool MatrixRuleSubsetFilter(object item)
        {
            return item is MatrixRuleSubset subset
                && SettingsCollectionFilter.Matches(subset.Description, _filter.Description)
                && subset.Rules.Any(x => (_filter.ConnectionTypes == null || _filter.ConnectionTypes.Count == 0
                        || (x.Connection != null && _filter.ConnectionTypes.Contains(x.Connection.Type.GetDescription())))
                    && SettingsCollectionFilter.Matches(x.Connection?.Input, _filter.Input)
                    && SettingsCollectionFilter.Matches(x.Connection?.Output, _filter.Output)
                    && SettingsCollectionFilter.Matches(x.ConditionExpression?.ToFormattedString(OperandFormat.Generic), _filter.Condition)
                    && SettingsCollectionFilter.Matches(x.Comment, _filter.ReportMessage));
        }
    }
}
