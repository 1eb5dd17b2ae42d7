/*
 * Builds the key-value summary of a conversion run from the converter's file paths, template info
 * and application settings, plus statistics over report entries. Generate empties and refills the
 * items dictionary, which Items exposes read-only, so its contents are valid only after Generate
 * has returned. Only entries whose Type includes the Standard flag are counted. Setting and matrix
 * entries are merged into five result-type counts, a total, each count's share of the total and a
 * combined strict-plus-recommended ratio, and every value is stored as a string.
 */
using System.Collections.Generic;
using System.Linq;

using Lorvenia.SettingConverter.Consts;
using Lorvenia.SettingConverter.Tools;

namespace Lorvenia.SettingConverter.Reports.ReportContent
{
    public class ReportSummary
    {

        /// <summary>
        /// Keyed by fixed names such as "strictCount"; Dictionary.Add throws on a duplicate key,
        /// which is why Generate empties it first.
        /// </summary>
        private readonly Dictionary<string, ReportSummaryItem> items = new Dictionary<string, ReportSummaryItem>();
        public IReadOnlyDictionary<string, ReportSummaryItem> Items => items;

        /// <summary>
        /// Returns true on every path here. The two sequences are enumerated lazily and many times,
        /// once per Count call, so they must yield the same entries on each pass.
        /// </summary>
        public bool Generate(Converter converter, IEnumerable<SettingReportEntry> settingEntries, IEnumerable<MatrixReportEntry> matrixEntries)
        {
            var result = true;

            // Without this, a second call would throw on the first Add, because the keys from the
            // previous run would still be present.
            items.Clear();

            var inputFilePath = PathHelper.TryGetFullPath(converter.FileManager.InputFile.FilePath);
            var defaultFilePath = PathHelper.TryGetFullPath(converter.FileManager.DefaultFile.FilePath);
            var outputFilePath = PathHelper.TryGetFullPath(converter.FileManager.OutputFile.FilePath);
            var templateFilePath = PathHelper.TryGetFullPath(converter.ConversionTemplate.FilePath);
            var templateVersion = converter.ConversionTemplate.Info.Version;
            var templateDate = converter.ConversionTemplate.Info.Date;
            var productVersion = converter.Settings.ApplicationProductVersion;
            var fileVersion = converter.Settings.ApplicationFileVersion;
            var language = converter.Settings.Language;

            items.Add("inputFilePath", new ReportSummaryItem(inputFilePath));
            items.Add("defaultFilePath", new ReportSummaryItem(defaultFilePath));
            items.Add("outputFilePath", new ReportSummaryItem(outputFilePath));
            items.Add("templateFilePath", new ReportSummaryItem(templateFilePath));
            items.Add("templateFileVersion", new ReportSummaryItem(templateVersion));
            items.Add("templateDate", new ReportSummaryItem(templateDate));
            items.Add("applicationProductVersion", new ReportSummaryItem(productVersion));
            items.Add("applicationFileVersion", new ReportSummaryItem(fileVersion));
            items.Add("language", new ReportSummaryItem(language));

            // HasFlag keeps any entry whose Type contains the Standard bit, so an entry flagged
            // with other bits as well is still counted. Where is deferred, so each Count below
            // walks the source sequence again.
            var standardSettingEntries = settingEntries.Where(x => x.Type.HasFlag(ReportEntryType.Standard));
            var standardMatrixEntries = matrixEntries.Where(x => x.Type.HasFlag(ReportEntryType.Standard));

            // Setting and matrix entries are counted separately and then added: for example, 2
            // strict settings plus 1 strict matrix give strictCount 3.
            var strictCount = standardSettingEntries.Where(x => x.ResultType == SettingReportEntryResultType.Strict).Count()
                            + standardMatrixEntries.Where(x => x.ResultType == MatrixReportEntryResultType.Strict).Count();
            var recommendedCount = standardSettingEntries.Where(x => x.ResultType == SettingReportEntryResultType.Recommended).Count()
                                 + standardMatrixEntries.Where(x => x.ResultType == MatrixReportEntryResultType.Recommended).Count();
            var manualCount = standardSettingEntries.Where(x => x.ResultType == SettingReportEntryResultType.Manual).Count()
                            + standardMatrixEntries.Where(x => x.ResultType == MatrixReportEntryResultType.Manual).Count();
            var unavailableCount = standardSettingEntries.Where(x => x.ResultType == SettingReportEntryResultType.Unavailable).Count()
                                 + standardMatrixEntries.Where(x => x.ResultType == MatrixReportEntryResultType.Unavailable).Count();
            var failedCount = standardSettingEntries.Where(x => x.ResultType == SettingReportEntryResultType.Failed).Count()
                            + standardMatrixEntries.Where(x => x.ResultType == MatrixReportEntryResultType.Failed).Count();
            // Only the five result types above contribute; an entry with any other ResultType
            // value is left out of both the counts and the total.
            var totalCount = strictCount + recommendedCount + manualCount + unavailableCount + failedCount;

            // Shares are fractions from 0 to 1, not multiplied by 100, and fall back to 0 when
            // there is no counted entry, which avoids dividing by zero. For example, 3 strict
            // entries out of 8 give 0.375.
            var strictPercentage = totalCount != 0 ? (double)strictCount / totalCount : 0d;
            var recommendedPercentage = totalCount != 0 ? (double)recommendedCount / totalCount : 0d;
            var manualPercentage = totalCount != 0 ? (double)manualCount / totalCount : 0d;
            var unavailablePercentage = totalCount != 0 ? (double)unavailableCount / totalCount : 0d;
            var failedPercentage = totalCount != 0 ? (double)failedCount / totalCount : 0d;
            // Strict and recommended taken together: with 3 strict, 1 recommended and 8 in total,
            // this is 4 / 8 = 0.5.
            var ratioPercentage = totalCount != 0 ? (double)(strictCount + recommendedCount) / totalCount : 0d;
            // Evaluates to 1 whenever at least one entry is counted, and to 0 otherwise.
            var totalPercentage = totalCount != 0 ? (double)totalCount / totalCount : 0d;

            // Every count and share is formatted with Globals.InternalFormatProvider instead of
            // the thread's current culture.
            var strictCountString = strictCount.ToString(Globals.InternalFormatProvider);
            var recommendedCountString = recommendedCount.ToString(Globals.InternalFormatProvider);
            var manualCountString = manualCount.ToString(Globals.InternalFormatProvider);
            var unavailableCountString = unavailableCount.ToString(Globals.InternalFormatProvider);
            var failedCountString = failedCount.ToString(Globals.InternalFormatProvider);
            var totalCountString = totalCount.ToString(Globals.InternalFormatProvider);
            // "F4" gives fixed-point notation with four decimals, so 0.375 becomes 0.3750 (using
            // the provider's decimal separator) and a run with no entries gives 0.0000.
            var strictPercentageString = strictPercentage.ToString("F4", Globals.InternalFormatProvider);
            var recommendedPercentageString = recommendedPercentage.ToString("F4", Globals.InternalFormatProvider);
            var manualPercentageString = manualPercentage.ToString("F4", Globals.InternalFormatProvider);
            var unavailablePercentageString = unavailablePercentage.ToString("F4", Globals.InternalFormatProvider);
            var failedPercentageString = failedPercentage.ToString("F4", Globals.InternalFormatProvider);
            var ratioPercentageString = ratioPercentage.ToString("F4", Globals.InternalFormatProvider);
            var totalPercentageString = totalPercentage.ToString("F4", Globals.InternalFormatProvider);

            // The statistic items pass true as the second ReportSummaryItem argument, which the
            // metadata items above leave out.
            items.Add("strictCount", new ReportSummaryItem(strictCountString, true));
            items.Add("strictPercentage", new ReportSummaryItem(strictPercentageString, true));
            items.Add("recommendedCount", new ReportSummaryItem(recommendedCountString, true));
            items.Add("recommendedPercentage", new ReportSummaryItem(recommendedPercentageString, true));
            items.Add("manualCount", new ReportSummaryItem(manualCountString, true));
            items.Add("manualPercentage", new ReportSummaryItem(manualPercentageString, true));
            items.Add("unavailableCount", new ReportSummaryItem(unavailableCountString, true));
            items.Add("unavailablePercentage", new ReportSummaryItem(unavailablePercentageString, true));
            items.Add("failedCount", new ReportSummaryItem(failedCountString, true));
            items.Add("failedPercentage", new ReportSummaryItem(failedPercentageString, true));
            items.Add("ratioPercentage", new ReportSummaryItem(ratioPercentageString, true));
            items.Add("totalCount", new ReportSummaryItem(totalCountString, true));
            items.Add("totalPercentage", new ReportSummaryItem(totalPercentageString, true));

            return result;
        }

    }
}
