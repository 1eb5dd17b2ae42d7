/*
 * Produces date and time strings in the formats devices use. A date style is chosen either by its
 * index into SupportedDateTime.DateStyleMapping or by which separator a sample string uses: two
 * '/', two '.' or two '-' characters. That separator is then the key into the same mapping.
 * RecognizeDateTimeFormat works the same way on full timestamps with milliseconds. The public
 * methods throw UnsupportedDateTimeException when no style fits.
 */
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using VelraBex.Common.Common.Extensions;
using VelraBex.Infrastructure.Consts;
using VelraBex.Infrastructure.Enums;
using VelraBex.Infrastructure.Exceptions;

namespace VelraBex.Common.Utils
{
    public class DateTimeHelper
    {
        public const string DateStyleParameterName = "DateStyle";

        /// <summary>
        /// The input's value is never parsed, only its separator counts. A string with two '/' maps
        /// to "m/d/y", whose separator '/' then picks the mapping entry used to format the current
        /// date from DateTimeExtension.Now.
        /// </summary>
        public static string ConvertDateToActualDate(string formattedDate)
        {
            string dateFormat = GetDateStyle(formattedDate);
            return GetCurrentDate(dateFormat);
        }

        public static KeyValuePair<string, string> GetCurrentDateTime(int dateStyleIndex)
        {
            // Captured once so the date and time halves come from the same instant.
            var date = DateTime.Now;
            return new KeyValuePair<string, string>(GetCurrentDate(dateStyleIndex, date), GetCurrentTime(date));
        }

        public static string GetCurrentTime() => GetCurrentTime(DateTime.Now);

        private static string GetCurrentTime(DateTime dateTime)
        {
            return dateTime.ToString("HH:mm:ss");
        }

        private static string GetCurrentDate(int dateStyleIndex, DateTime dateTime)
        {
            // The index follows the mapping's enumeration order; any value outside 0 to Count-1
            // throws.
            if (dateStyleIndex >= 0 && dateStyleIndex < SupportedDateTime.DateStyleMapping.Count)
            {
                return dateTime.Date.ToString(
                    SupportedDateTime.DateStyleMapping.ElementAt(dateStyleIndex).Value,
                    CultureInfo.InvariantCulture);
            }
            throw new UnsupportedDateTimeException($"Unsupported date style format index: {dateStyleIndex} detected");
        }

        private static string GetCurrentDate(string dateStyle)
        {
            var separator = GetDateSeparator(dateStyle);
            if (SupportedDateTime.DateStyleMapping.ContainsKey(separator))
            {
                return DateTimeExtension.Now.Date.ToString(SupportedDateTime.DateStyleMapping[separator],
                    CultureInfo.InvariantCulture);
            }
            throw new UnsupportedDateTimeException($"Unsupported date style format: {dateStyle} detected");
        }

        /// <summary>
        /// Checks '/', then '.', then '-'. A style with none of these exactly twice is logged as an
        /// error and is still treated as '-'.
        /// </summary>
        private static char GetDateSeparator(string dateStyle)
        {
            if (dateStyle.Count(x => x == '/') == 2)
            {
                return '/';
            }
            if (dateStyle.Count(x => x == '.') == 2)
            {
                return '.';
            }
            if (dateStyle.Count(x => x == '-') != 2)
            {
                EPLogger.Current.Error(LogPrefix.ArchiveLog, $"DateTimeHelper.GetDateSeparator  Unsupported date style format: {dateStyle} detected");
            }
            return '-';
        }

        /// <summary>
        /// Unlike GetCurrentDate, a separator missing from the mapping yields null here instead of
        /// an exception; an unrecognized style still goes through the '-' fallback first.
        /// </summary>
        public static string GetDateFormat(string deviceDeviceStyle)
        {
            if (string.IsNullOrEmpty(deviceDeviceStyle))
            {
                return null;
            }
            var separator = GetDateSeparator(deviceDeviceStyle);
            if (SupportedDateTime.DateStyleMapping.ContainsKey(separator))
            {
                return SupportedDateTime.DateStyleMapping[separator];
            }
            return null;
        }

        private static string GetDateStyle(string dateString)
        {
            if (dateString.Count(x => x == '/') == 2)
            {
                return "m/d/y";
            }
            if (dateString.Count(x => x == '.') == 2)
            {
                return "d.m.y";
            }
            if (dateString.Count(x => x == '-') == 2)
            {
                return "y-m-d";
            }
            throw new UnsupportedDateTimeException("Unsupported date format: " + dateString + " detected");
        }

        public static string RecognizeDateTimeFormat(string dateTimeString)
        {
            var dateTimeFormat = GetDateTimeFormat(dateTimeString);
            if (string.IsNullOrEmpty(dateTimeFormat))
            {
                throw new UnsupportedDateTimeException("Date format is not supported");
            }

            // The guessed format must also parse the whole string exactly, using the current
            // culture, or the call throws.
            return DateTime.TryParseExact(dateTimeString, dateTimeFormat, null, DateTimeStyles.None, out _) ? dateTimeFormat : throw new UnsupportedDateTimeException("Invalid datetime format");
        }

        private static string GetDateTimeFormat(string dateTimeString)
        {
            string dateTimeFormat = string.Empty;
            // Three dots are expected because the ".fff" millisecond part adds one to the two date
            // dots, as in dd.MM.yyyy HH:mm:ss.fff; the slash and dash checks are not affected by
            // that extra dot.
            if (dateTimeString.Count(x => x == '/') == 2)
            {
                dateTimeFormat = "MM/dd/yyyy HH:mm:ss.fff";
            }
            else if (dateTimeString.Count(x => x == '.') == 3)
            {
                dateTimeFormat = "dd.MM.yyyy HH:mm:ss.fff";
            }
            else if (dateTimeString.Count(x => x == '-') == 2)
            {
                dateTimeFormat = "yyyy-MM-dd HH:mm:ss.fff";
            }
            return dateTimeFormat;
        }

        public static string GetDateTimeMillisecondsFormatted(string dateFormat, DateTime? dateTimestampNow = null)
        {
            string dateTimeFormat = dateFormat;
            var dateTimestamp = dateTimestampNow ?? DateTime.Now;

            // With no format, the date part follows the current culture's short date pattern.
            // Otherwise the given pattern is applied with the invariant culture. The time is
            // always appended as HH:mm:ss.fff after one space.
            if (string.IsNullOrEmpty(dateTimeFormat))
            {
                return $"{dateTimestamp.ToShortDateString()} {dateTimestamp:HH:mm:ss.fff}";
            }

            var datestring = dateTimestamp.Date.ToString(dateTimeFormat, CultureInfo.InvariantCulture);
            return $"{datestring} {dateTimestamp:HH:mm:ss.fff}";
        }
    }
}
