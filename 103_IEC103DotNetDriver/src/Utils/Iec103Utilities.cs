using System;

namespace IEC103DotNetDriver.Utils
{
    /// <summary>
    /// Converts device date and time text into DateTime values and remembers the format postfix the
    /// device sent.
    /// </summary>
    internal class Iec103Utilities
    {
        private static string mDateFormatPostfix;
        private static string mTimeFormatPostfix;

        /// <summary>
        /// Date format (without day-of-week) returned by seGetLocalDate() as a post-fix to "dd.mm.yy"
        /// Must be computed after first invocation of seGetLocalDate(). The first time this postfix is needed <> "" : if received from IEC => else string.empty
        /// </summary>
        internal static string DateFormatPostfix => mDateFormatPostfix;

        /// <summary>
        /// Time format (without day-of-week) returned by seGetLocalTime() as a post-fix to "HH.MM.ss"
        /// Must be computed after first invocation of seGetLocalTime()
        /// </summary>
        internal static string TimeFormatPostfix => mTimeFormatPostfix;

        /// <summary>
        /// Base for parsed times; a default DateTime, so a parsed time carries the date 1 January
        /// 0001.
        /// </summary>
        internal static DateTime MinDateTime { get; set; }

        // Functions and variables with compatible (i.e. independent on the computer regional settings) date/time formats
        internal static string formatDate;
        internal static string formatDay;
        internal static string formatMonth;
        internal static string formatYear;

        internal static string formatDayCompatible;
        internal static string formatMonthCompatible;
        internal static string formatYearCompatible;

        internal static string formatTime;
        internal static string formatHour;
        internal static string formatMinute;
        internal static string formatSecond;
        internal static string formatHourCompatible;

        static Iec103Utilities()
        {
            // Lowercase "mm" in formatDate and formatMonth stands for the month, because these are
            // compared with the format text the device sends and are not .NET patterns.
            formatDate = "dd.mm.yy";
            formatDay = "dd";
            formatMonth = "mm";
            formatYear = "yy";

            formatDayCompatible = "dd";
            formatMonthCompatible = "MM";
            formatYearCompatible = "yy";

            formatTime = "HH.mm.ss";
            formatHour = "hh";
            formatMinute = "mm";
            formatSecond = "ss";
            formatHourCompatible = "HH";

            mDateFormatPostfix = string.Empty;
            mTimeFormatPostfix = string.Empty;

            MinDateTime = new DateTime();
        }

        /// <summary>
        /// Get the .NET Date from an IEC103 date
        /// </summary>
        /// <param name="value">IEC103 date to convert</param>
        /// <returns>The converted .NET Date</returns>
        internal static DateTime Iec103StringDateToDotNETDataTime(string value)
        {
            var ineWert = value;
            // Expects the date in the first 8 characters and its format from index 9; text shorter
            // than 9 characters throws. The postfix is stored before validation, so it changes
            // even when parsing is abandoned.
            mDateFormatPostfix = ineWert.Substring(9); // HACK : Save the date format locale for MPs in DotNetDriver

            var szDateFmt = mDateFormatPostfix.Trim();
            var szDateDat = ineWert.Substring(0, 8).Trim();

            // Initialization
            var nIndex = 0;
            var nIndexOffset = 0;
            var nDay = 0;
            var nMonth = 0;
            var nYear = 0;

            var dateTime = DateTime.Now;

            // If the format is not exactly 8 characters or the date length differs, the current
            // date is returned rather than a parsed one.
            if ((szDateFmt.Length != 8) || (szDateFmt.Length != szDateDat.Length))
                return dateTime;

            szDateFmt = Iec103GetDateFormat(szDateFmt);

            // Reads three 2-character fields at 0, 3 and 6, skipping one separator each; for
            // "31.12.05" with "dd.mm.yy" that gives day 31, month 12, year 5.
            for (var i = 0; i < 3; i++)
            {
                nIndex = (2 * i) + nIndexOffset;

                var szFmt = szDateFmt.Substring(nIndex, 2);

                if (szFmt.CompareTo(formatDay) == 0)
                    nDay = Convert.ToInt32(szDateDat.Substring(nIndex, 2));
                else if (szFmt.CompareTo(formatMonth) == 0)
                    nMonth = Convert.ToInt32(szDateDat.Substring(nIndex, 2));
                else if (szFmt.CompareTo(formatYear) == 0)
                    nYear = Convert.ToInt32(szDateDat.Substring(nIndex, 2));

                nIndexOffset++;
            }

            // Two-digit years from 97 map to 1997–1999 and the rest to 2000–2096, so year 5
            // becomes 2005.
            nYear += (nYear >= 97) ? 1900 : 2000;

            // Check if date is valid
            if (nMonth < 1)
                nMonth = 1;
            else if (nMonth > 12)
                nMonth = 12;

            if (nDay < 1)
                nDay = 1;
            else if (nDay > DateTime.DaysInMonth(nYear, nMonth))
                nDay = DateTime.DaysInMonth(nYear, nMonth);

            return new DateTime(nYear, nMonth, nDay);
        }

        /// <summary>
        /// Accepts a device format only if it is 8 characters and contains day, month and year
        /// tokens; otherwise "dd.mm.yy" is used.
        /// </summary>
        private static string Iec103GetDateFormat(string format)
        {
            if (string.IsNullOrEmpty(format) || format.Length != 8)
            {
                return formatDate; // Default format set in the current device
            }
            else if (format.Contains(formatDay) && format.Contains(formatMonth) && format.Contains(formatYear))
            {
                return format;
            }

            return formatDate; // Format doesn't contain day, month and year
        }

        /// <summary>
        /// Get the .NET Time from an IEC103 time
        /// </summary>
        /// <param name="value">IEC103 time to convert</param>
        /// <returns>The converted .NET Time</returns>
        internal static DateTime Iec103StringTimeToDotNETDataTime(string value)
        {
            var ineWert = value;
            // Time text needs at least 7 characters; hours and minutes are taken from the first 5
            // and the format from index 7.
            mTimeFormatPostfix = ineWert.Substring(7); // HACK : Save the time format locale for MPs in DotNetDriver

            var szTimeFmt = mTimeFormatPostfix.Trim();
            var szTimeDat = ineWert.Substring(0, 5).Trim();

            // Initialization
            var nIndex = 0;
            var nIndexOffset = 0;
            var nHour = 0;
            var nMinute = 0;
            var nSecond = 0;

            // Only two fields are read, at offsets 0 and 3, so seconds are never filled from the
            // text and stay 0.
            for (var i = 0; i < 2; i++)
            {
                nIndex = (2 * i) + nIndexOffset;

                var szFmt = szTimeFmt.Substring(nIndex, 2);

                // Hour matches only lowercase "hh", so a format written "HH" sets no hour.
                if (szFmt.CompareTo(formatHour) == 0)
                    nHour = Convert.ToInt32(szTimeDat.Substring(nIndex, 2));
                else if (szFmt.CompareTo(formatMinute) == 0)
                    nMinute = Convert.ToInt32(szTimeDat.Substring(nIndex, 2));
                else if (szFmt.CompareTo(formatSecond) == 0)
                    nSecond = Convert.ToInt32(szTimeDat.Substring(nIndex, 2));

                nIndexOffset++;
            }

            var dt = MinDateTime;
            dt = dt.AddHours(nHour);
            dt = dt.AddMinutes(nMinute);
            dt = dt.AddSeconds(nSecond);

            return dt;
        }
    }
}
