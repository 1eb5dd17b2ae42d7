/*
 * Runs report generation as three chained stages: building one Report from the converter, then
 * writing a standard and a diagnostic xlsx file from that same Report. Before each stage the
 * manager sets its own SetRange band, subscribes to that stage for the duration of its call and
 * then merges its errors. A stage runs only if the previous one succeeded. Both output paths are
 * derived from FilePath, which GenerateReport sets from its argument.
 */
using System.Diagnostics;
using System.IO;

using Lorvenia.SettingConverter.Interface.Progress;
using Lorvenia.SettingConverter.Progress;
using Lorvenia.SettingConverter.Properties;
using Lorvenia.SettingConverter.Reports.ReportContent;

using ExecutionException = System.Exception;

namespace Lorvenia.SettingConverter.Reports
{
    internal class ReportManager : OperationProgress
    {

    #region Public properties

        public string FilePath { get; set; }

        /// <summary>
        /// Only the last extension changes, so "out/run.log" becomes "out/run.xlsx"; a null or
        /// empty FilePath yields null.
        /// </summary>
        public string StandardReportFilePath
            => string.IsNullOrEmpty(FilePath) ? null : Path.ChangeExtension(FilePath, ".xlsx");

        /// <summary>
        /// Path.ChangeExtension replaces just the last extension, so "out/run.log" becomes
        /// "out/run.diagnostics.xlsx".
        /// </summary>
        public string DiagnosticReportFilePath
            => string.IsNullOrEmpty(FilePath) ? null : Path.ChangeExtension(FilePath, ".diagnostics.xlsx");

    #endregion Public properties

        public bool GenerateReport(string reportFilePath, Converter converter)
        {
            Loggers.MethodStartedDebug(nameof(ReportManager), nameof(GenerateReport));
            Loggers.MethodArgumentDebug(nameof(ReportManager), nameof(GenerateReport), nameof(reportFilePath), reportFilePath);
            var stopWatch = new Stopwatch();
            stopWatch.Start();

            OnOperationStageStarted(new OperationStartedEventArgs(Resources.GeneratingReportsStarted));
            // Errors from an earlier call are dropped so that the error list reflects this run
            // only.
            ClearErrors();
            FilePath = reportFilePath;

            var result = true;
            try
            {
                var report = new Report();
                // Both files are built on the same report object before it is populated, and
                // report.Generate below fills it in.
                var standardReport = new XlsxReportFile(report, ReportEntryType.Standard);
                var diagnosticReport = new XlsxReportFile(report, ReportEntryType.Diagnostic);

                SetRange(0, 40);
                Subscribe(report);
                result = report.Generate(converter);
                UnSubscribe(report);
                AddErrors(report);

                // A failed stage stops the chain: no file is written if generation fails, and the
                // diagnostic file is skipped if the standard one fails.
                if (result)
                {
                    SetRange(40, 70);
                    Subscribe(standardReport);
                    result = standardReport.Write(StandardReportFilePath, converter.Settings.StandardReportTemplateFilePath);
                    UnSubscribe(standardReport);
                    AddErrors(standardReport);
                }
                if (result)
                {
                    SetRange(70, 100);
                    Subscribe(diagnosticReport);
                    result = diagnosticReport.Write(DiagnosticReportFilePath, converter.Settings.DiagnosticReportTemplateFilePath);
                    UnSubscribe(diagnosticReport);
                    AddErrors(diagnosticReport);
                }
            }
            catch (ExecutionException ex)
            {
                AddException(ex.Message);
                result = false;
            }

            // Raised on success and on failure alike, so listeners see the stage close either way.
            OnOperationStageCompleted(new OperationCompletedEventArgs(Resources.GeneratingReportsCompleted));
            stopWatch.Stop();

            Loggers.MethodErrorsDebug(nameof(ReportManager), nameof(GenerateReport), this);
            Loggers.MethodCompletedDebug(nameof(ReportManager), nameof(GenerateReport), result);
            Loggers.MethodExecutionTimeDebug(nameof(ReportManager), nameof(GenerateReport), stopWatch.Elapsed);
            return result;
        }

    }
}
