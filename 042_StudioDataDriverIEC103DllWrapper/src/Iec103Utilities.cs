/*
 * Holds process-wide static settings and checks for IEC 103 date and time format strings. Each
 * check returns the caller's format when it contains the required lowercase parts, and otherwise
 * falls back to a default. The part strings and defaults are public mutable fields, so changing
 * one changes what the checks accept and return for every caller.
 */
using Studio.Data.Driver.IEC103DllWrapper.File;
using System;

namespace Studio.Data.Driver.IEC103DllWrapper
{
    public class Iec103Utilities
    {
        private static string mDateFormatPostfix;
        private static string mTimeFormatPostfix;
        private static ValueType mMinDateTime;

        public static ValueType MinDateTime
        {
            get { return mMinDateTime; }

            // A null value is stored as DateTime.MinValue, so the getter never returns null.
            set
            {
                if (null != value)
                {
                    mMinDateTime = value;
                }
                else
                {
                    mMinDateTime = DateTime.MinValue;
                }
            }
        }

        public static string DateFormatPostfix
        {
            get { return mDateFormatPostfix; }
        }

        public static string TimeFormatPostfix
        {
            get { return mTimeFormatPostfix; }
        }

        public static string formatDate = "dd.mm.yy";
        public static string formatDay = "dd";
        public static string formatMonth = "mm";
        public static string formatYear = "yy";
        public static string formatDayCompatible = "dd";
        public static string formatMonthCompatible = "MM";
        public static string formatYearCompatible = "yy";
        public static string formatTime = "HH.mm.ss";
        public static string formatHour = "hh";
        public static string formatMinute = "mm";
        public static string formatSecond = "ss";
        public static string formatHourCompatible = "HH";

        /// <summary>
        /// Runs after the field initializers; assigning null through the setter makes MinDateTime
        /// start as DateTime.MinValue.
        /// </summary>
        static Iec103Utilities()
        {
            mDateFormatPostfix = string.Empty;
            mTimeFormatPostfix = string.Empty;
            MinDateTime = null;
        }

        public static string Iec103GetDateFormat(string format)
        {
            // Only an 8-character format qualifies, so "dd.mm.yyyy", at 10 characters, falls back
            // to "dd.mm.yy".
            if (string.IsNullOrEmpty(format) || format.Length != 8)
            {
                return formatDate;
            }

            // Contains is ordinal and case-sensitive, so "yy-mm-dd" is returned as given, but
            // "dd.MM.yy" lacks "mm" and yields the default.
            if (!(format.Contains(formatDay) && format.Contains(formatMonth) && format.Contains(formatYear)))
            {
                return formatDate;
            }

            return format;
        }

        public static string Iec103GetTimeFormat(string format)
        {
            if (string.IsNullOrEmpty(format))
            {
                return formatTime;
            }

            // Seconds are not required and there is no length check, so "hh:mm" passes, while
            // "HH:mm" lacks lowercase "hh" and returns "HH.mm.ss".
            if (!(format.Contains(formatHour) && format.Contains(formatMinute)))
            {
                return formatTime;
            }

            return format;
        }
    }
}
