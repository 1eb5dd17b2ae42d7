/*
 * Constants for the conversion report: a product placeholder, the sheet layout and cell-reference
 * rules of the spreadsheet, and the JSON key names of the statistics view. The sheet indices 0 to
 * 3 stay below SpreadsheetSheetCount. The column and row limits match the largest sheet size, XFD
 * by 1048576.
 */
#region ========================================================================= USING =====================================
#endregion

namespace Lorvenia.SettingConverter.Reports.Consts
{
    internal static class ReportConsts
    {
        #region REPORT PLACEHOLDERS
        public const string ProductPlaceholder = "P3/P5";
        #endregion

        #region REPORT SPREADSHEET CONSTS
        /// <summary>
        /// Four sheets, indexed 0 to 3 by the constants below, so adding a sheet means raising this
        /// count as well.
        /// </summary>
        public const int SpreadsheetSheetCount = 4;
        public const int SpreadsheetSummarySheet = 0;
        public const int SpreadsheetParametersSheet = 1;
        public const int SpreadsheetMatricesSheet = 2;
        public const int SpreadsheetGlossarySheet = 3;

        public const string SpreadsheetIdPattern = @"^spreadsheet/(?:.+/)+@(.+)$";

        /// <summary>
        /// These give bijective base-26 column letters: 1 is A, 26 is Z and 27 is AA. The maximum
        /// 16384 is X(24)*676 + F(6)*26 + D(4), which is XFD.
        /// </summary>
        public const uint SpreadsheetFirstLetterCode = 65;            // 'A'
        public const uint SpreadsheetNumberOfLetters = 26;            // 'A', 'B', ..., 'Z'

        public const uint SpreadsheetMinColumnIndex = 1;              // 'A'
        public const uint SpreadsheetMaxColumnIndex = 16384;          // 'XFD'

        public const uint SpreadsheetMinRowIndex = 1;
        /// <summary>
        /// 1048576 is 2 to the power 20.
        /// </summary>
        public const uint SpreadsheetMaxRowIndex = 1048576;

        /// <summary>
        /// Groups 1 and 2 are the start column letters and row digits, and groups 3 and 4 are the
        /// optional range end. "B3:D10" yields B, 3, D and 10, while "B3" leaves groups 3 and 4
        /// empty. The pattern has no anchors, so it also matches inside longer text.
        /// </summary>
        public const string SpreadsheetReferencePattern = @"([A-Z]+)([0-9]+)(?:\:([A-Z]+)([0-9]+))?";
        /// <summary>
        /// Joins two cell references into a range, so "A1" and "C5" give "A1:C5".
        /// </summary>
        public const string SpreadsheetReferenceFormat = "{0}:{1}";
        #endregion

        #region STAT VIEW (JSON FILE)
        public const string ConverterSettingsInputFilePath = "inputFilePath";
        public const string ConverterSettingsDefaultFilePath = "defaultFilePath";
        public const string ConverterSettingsOutputFilePath = "outputFilePath";
        public const string ConverterSettingsTemplateFilePath = "templateFilePath";
        public const string ConverterSettingsTemplateFileVersion = "templateFileVersion";
        public const string ConverterSettingsTemplateDate = "templateDate";
        public const string ConverterSettingsApplicationProductVersion = "applicationProductVersion";
        public const string ConverterSettingsApplicationFileVersion = "applicationFileVersion";
        public const string ConverterSettingsLanguage = "language";

        /// <summary>
        /// There is one count key and one percentage key for each outcome: strict, recommended,
        /// manual, unavailable, failed and total.
        /// </summary>
        public const string ConverterSummaryStrictCount = "strictCount";
        public const string ConverterSummaryStrictPercentage = "strictPercentage";

        public const string ConverterSummaryRecommendedCount = "recommendedCount";
        public const string ConverterSummaryRecommendedPercentage = "recommendedPercentage";

        public const string ConverterSummaryManualCount = "manualCount";
        public const string ConverterSummaryManualPercentage = "manualPercentage";

        public const string ConverterSummaryUnavailableCount = "unavailableCount";
        public const string ConverterSummaryUnavailablePercentage = "unavailablePercentage";

        public const string ConverterSummaryFailedCount = "failedCount";
        public const string ConverterSummaryFailedPercentage = "failedPercentage";

        public const string ConverterSummaryRatioPercentage = "ratioPercentage";

        public const string ConverterSummaryTotalCount = "totalCount";
        public const string ConverterSummaryTotalPercentage = "totalPercentage";
        #endregion

    }
}
