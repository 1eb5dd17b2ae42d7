/*
 * Holds one immutable row of a setting conversion report: the constructor assigns every get-only
 * property once, with no checks, so nulls and empty strings pass through unchanged. ReportSummary
 * counts these rows together with matrix rows when their Type includes the Standard flag.
 */
namespace Lorvenia.SettingConverter.Reports.ReportContent
{
    public class SettingReportEntry
    {

        /// <summary>
        /// ReportSummary checks this with HasFlag, so combined flag values are possible, and having
        /// the Standard bit is enough for the row to be counted.
        /// </summary>
        public ReportEntryType Type { get; }
        public string Product { get; }

        public string SettingFullName { get; }
        public string SettingId { get; }
        public SettingReportEntryResultType ResultType { get; }
        public string Result { get; }

        /// <summary>
        /// ValueIndex, ValueBefore and Value are held only as text, and Unit is kept apart from
        /// Value.
        /// </summary>
        public string ValueIndex { get; }
        public string ValueBefore { get; }
        public string Value { get; }
        public string Unit { get; }

        public string Comment { get; }

        public string RuleIndex { get; }
        public string RuleType { get; }
        public string RuleStatus { get; }
        public string ConditionExpressionWithFullNames { get; }
        public string ConditionExpressionWithIdentifiers { get; }
        public string ConditionExpressionValue { get; }

        /// <summary>
        /// The result expression is kept in the same three forms as the condition (full names,
        /// identifiers, evaluated value), with ResultIndex stored alongside it.
        /// </summary>
        public string ResultExpressionWithFullNames { get; }
        public string ResultExpressionWithIdentifiers { get; }
        public string ResultExpressionValue { get; }
        public string ResultIndex { get; }

        public string Errors { get; }

        /// <summary>
        /// Parameters follow the order of the properties; since nearly all of them are strings,
        /// swapping two positional arguments still compiles and silently mislabels the values.
        /// </summary>
        public SettingReportEntry(ReportEntryType type, string product, string settingFullName, string settingId, SettingReportEntryResultType resultType, string result,
            string valueIndex, string valueBefore, string value, string unit,
            string comment,
            string ruleIndex, string ruleType, string ruleStatus, string conditionExpressionWithFullNames, string conditionExpressionWithIdentifiers, string conditionExpressionValue,
            string resultExpressionWithFullNames, string resultExpressionWithIdentifiers, string resultExpressionValue,
            string errors)
        {
            Type = type;
            Product = product;

            SettingFullName = settingFullName;
            SettingId = settingId;
            ResultType = resultType;
            Result = result;

            ValueIndex = valueIndex;
            ValueBefore = valueBefore;
            Value = value;
            Unit = unit;

            Comment = comment;

            RuleIndex = ruleIndex;
            RuleType = ruleType;
            RuleStatus = ruleStatus;
            ConditionExpressionWithFullNames = conditionExpressionWithFullNames;
            ConditionExpressionWithIdentifiers = conditionExpressionWithIdentifiers;
            ConditionExpressionValue = conditionExpressionValue;

            ResultExpressionWithFullNames = resultExpressionWithFullNames;
            ResultExpressionWithIdentifiers = resultExpressionWithIdentifiers;
            ResultExpressionValue = resultExpressionValue;

            Errors = errors;
        }

    }
}
