/*
 * Outcome of a setting report entry. Values 0 to 4 match RuleType in order, and it ends with
 * SettingNotFoundOrHidden where the matrix variant has MatrixNotFound.
 */
#region ========================================================================= USING =====================================
#endregion

namespace Lorvenia.SettingConverter.Reports.ReportContent
{
    public enum SettingReportEntryResultType
    {
        Unknown,
        Strict,
        Recommended,
        Manual,
        Unavailable,
        NotEvaluated,
        ConditionNotSatisfied,
        Failed,
        SettingNotFoundOrHidden
    }
}
