/*
 * Abstract base that adds a stored report to operation-progress tracking; subclasses receive it
 * through the constructor.
 */
using Lorvenia.SettingConverter.Progress;
using Lorvenia.SettingConverter.Reports.ReportContent;

namespace Lorvenia.SettingConverter.Reports
{
    internal abstract class ReportFile : OperationProgress
    {
        protected Report report;

        public ReportFile(Report report)
        {
            this.report = report;
        }
    }
}
