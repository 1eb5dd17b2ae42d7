/*
 * Outcome of a matrix report entry. Its first five members match RuleType in order, so values 0 to
 * 4 coincide, and the remaining members give reasons without a rule kind.
 */
#region ========================================================================= USING =====================================
#endregion

namespace Lorvenia.SettingConverter.Reports.ReportContent
{
    public enum MatrixReportEntryResultType
    {
        Unknown,
        Strict,
        Recommended,
        Manual,
        Unavailable,
        NotEvaluated,
        ConditionNotSatisfied,
        Failed,
        MatrixNotFound
    }
}
