/*
 * Holds one report summary entry: a text value and a numeric flag, both set once in the
 * constructor and read-only afterwards.
 */
namespace Lorvenia.SettingConverter.Reports.ReportContent
{
    public class ReportSummaryItem
    {
        #region Properties

        public string Value { get; }

        public bool IsNumeric { get; }

        #endregion

        #region Constructor

        public ReportSummaryItem(string value, bool isNumeric)
        {
            Value = value;
            IsNumeric = isNumeric;
        }

        /// <summary>
        /// Text-only entries chain to the main constructor with IsNumeric set to false.
        /// </summary>
        public ReportSummaryItem(string value)
            : this(value, false)
        {
        }

        #endregion
    }
}
