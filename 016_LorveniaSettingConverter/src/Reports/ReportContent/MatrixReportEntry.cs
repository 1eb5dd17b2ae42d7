/*
 * Holds one immutable row of a matrix conversion report: the constructor assigns every value once
 * to a get-only property, with no validation or defaults. ReportSummary filters these rows by the
 * Standard flag of Type and counts them by ResultType together with setting rows.
 */
namespace Lorvenia.SettingConverter.Reports.ReportContent
{
    public class MatrixReportEntry
    {

        /// <summary>
        /// Treated as flags: ReportSummary tests it with HasFlag(ReportEntryType.Standard), so a
        /// row that carries that bit among others is still counted in the summary.
        /// </summary>
        public ReportEntryType Type { get; }
        public string Product { get; }

        public string MatrixName { get; }
        public string MatrixId { get; }
        /// <summary>
        /// The summary counts only Strict, Recommended, Manual, Unavailable and Failed here; Result
        /// is a separate free-text string.
        /// </summary>
        public MatrixReportEntryResultType ResultType { get; }
        public string Result { get; }

        public string Input { get; }
        public string Output { get; }
        public string Connection { get; }
        public string Comment { get; }

        /// <summary>
        /// Rule index, type and status are stored as strings, so no numeric or enum check happens
        /// on them here.
        /// </summary>
        public string RuleIndex { get; }
        public string RuleType { get; }
        public string RuleStatus { get; }
        /// <summary>
        /// Each expression (condition, input, output) is kept in three parallel forms: with full
        /// names, with identifiers, and as its evaluated value.
        /// </summary>
        public string ConditionExpressionWithFullNames { get; }
        public string ConditionExpressionWithIdentifiers { get; }
        public string ConditionExpressionValue { get; }

        public string InputExpressionWithFullNames { get; }
        public string InputExpressionWithIdentifiers { get; }
        public string InputExpressionValue { get; }

        public string OutputExpressionWithFullNames { get; }
        public string OutputExpressionWithIdentifiers { get; }
        public string OutputExpressionValue { get; }

        public string Errors { get; }

        /// <summary>
        /// Arguments map one to one, in declaration order, onto the properties, and nulls are
        /// stored as they come; most are strings, so swapping two positional arguments still
        /// compiles.
        /// </summary>
        public MatrixReportEntry(ReportEntryType type, string product, string matrixName, string matrixId, MatrixReportEntryResultType resultType, string result,
            string input, string output, string connection, string comment,
            string ruleIndex, string ruleType, string ruleStatus, string conditionExpressionWithFullNames, string conditionExpressionWithIdentifiers, string conditionExpressionValue,
            string inputExpressionWithFullNames, string inputExpressionWithIdentifiers, string inputExpressionValue,
            string outputExpressionWithFullNames, string outputExpressionWithIdentifiers, string outputExpressionValue,
            string errors)
        {
            Type = type;
            Product = product;

            MatrixName = matrixName;
            MatrixId = matrixId;
            ResultType = resultType;
            Result = result;

            Input = input;
            Output = output;
            Connection = connection;
            Comment = comment;

            RuleIndex = ruleIndex;
            RuleType = ruleType;
            RuleStatus = ruleStatus;
            ConditionExpressionWithFullNames = conditionExpressionWithFullNames;
            ConditionExpressionWithIdentifiers = conditionExpressionWithIdentifiers;
            ConditionExpressionValue = conditionExpressionValue;

            InputExpressionWithFullNames = inputExpressionWithFullNames;
            InputExpressionWithIdentifiers = inputExpressionWithIdentifiers;
            InputExpressionValue = inputExpressionValue;

            OutputExpressionWithFullNames = outputExpressionWithFullNames;
            OutputExpressionWithIdentifiers = outputExpressionWithIdentifiers;
            OutputExpressionValue = outputExpressionValue;

            Errors = errors;
        }

    }
}
