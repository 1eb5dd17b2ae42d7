/*
 * Converts log file settings between enum values and the strings they are stored as, and parses a
 * row count and a folder flag from text. Each to-string and from-string pair is inverse for known
 * values. The parsers fall back to a default instead of throwing on unknown, null or malformed
 * input. All members are static and share no state.
 */
#region namespaces
#endregion

namespace Studio.View.Module.Document
{
    public class LogFileDetailsHelper
    {
        /// <summary>
        /// Private, so the class cannot be instantiated and only groups static conversions.
        /// </summary>
        private LogFileDetailsHelper()
        {
        }

        #region public static methods
        /// <summary>
        /// Maps each of the four time formats to a date-time format pattern; any other enum value
        /// also yields "HH:mm:ss", the same as TimeFormat1.
        /// </summary>
        public static string TimeFormats2String(TimeFormats format)
        {
            var strRet = string.Empty;
            switch (format)
            {
                case TimeFormats.TimeFormat1:
                    strRet = "HH:mm:ss";
                    break;
                case TimeFormats.TimeFormat2:
                    strRet = "HH:mm:ss,fff";
                    break;
                case TimeFormats.TimeFormat3:
                    strRet = "HH:mm:ss.fff";
                    break;
                case TimeFormats.TimeFormat4:
                    strRet = "HH:mm:ssfff";
                    break;
                default:
                    strRet = "HH:mm:ss";
                    break;
            }
            return strRet;
        }

        /// <summary>
        /// Matches the pattern exactly and case-sensitively; null, empty or unknown text such as
        /// "hh:mm:ss" gives TimeFormat1.
        /// </summary>
        public static TimeFormats String2TimeFormats(string format)
        {
            if (string.IsNullOrEmpty(format))
                return TimeFormats.TimeFormat1;

            switch (format)
            {
                case "HH:mm:ss":
                    return TimeFormats.TimeFormat1;
                case "HH:mm:ss,fff":
                    return TimeFormats.TimeFormat2;
                case "HH:mm:ss.fff":
                    return TimeFormats.TimeFormat3;
                case "HH:mm:ssfff":
                    return TimeFormats.TimeFormat4;
                default:
                    return TimeFormats.TimeFormat1;
            }
        }

        /// <summary>
        /// WithItsUnit is stored as "0" and every other value as "1", which String2OutputValue
        /// reads back to the same enum.
        /// </summary>
        public static string OutputValue2String(OutputValue value)
        {
            if (value != OutputValue.WithItsUnit)
                return "1";
            else
                return "0";
        }

        /// <summary>
        /// Null and "0" both mean WithItsUnit; any other text, including "", means WithOutItsUnit.
        /// </summary>
        public static OutputValue String2OutputValue(string value)
        {
            if (value == null)
                return OutputValue.WithItsUnit;
            if (value.Equals("0"))
                return OutputValue.WithItsUnit;
            return OutputValue.WithOutItsUnit;
        }

        /// <summary>
        /// Lanscape is stored as "0" and any other value as "1"; String2OutputFormat maps null or
        /// "0" back to Lanscape and anything else to Portrait.
        /// </summary>
        public static string OutputFormat2String(OutputFormat value)
        {
            if (value == OutputFormat.Lanscape)
                return "0";
            else
                return "1";
        }

        public static OutputFormat String2OutputFormat(string value)
        {
            if (value == null)
                return OutputFormat.Lanscape;
            if (value.Equals("0"))
                return OutputFormat.Lanscape;
            return OutputFormat.Portrait;
        }

        /// <summary>
        /// Returns 10 whenever parsing throws, which covers null, non-numeric and out-of-range
        /// text; for example "25" gives 25 and "abc" gives 10.
        /// </summary>
        public static int String2Rows(string value)
        {
            try
            {
                return int.Parse(value);
            }
            catch (System.Exception)
            {
            }
            return 10;
        }

        /// <summary>
        /// bool.Parse accepts "true" or "false" in any letter case with surrounding whitespace;
        /// anything else, including null, yields false.
        /// </summary>
        public static bool String2LogToMeasFolder(string value)
        {
            try
            {
                return bool.Parse(value);
            }
            catch (System.Exception)
            {
            }
            return false;
        }
        #endregion
    }
}
