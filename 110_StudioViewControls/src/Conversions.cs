using System;
using System.Globalization;

namespace Studio.View.Controls
{
    /// <summary>
    /// Number text with a dot as decimal separator, whatever the culture: the value controls show
    /// and read numbers in this form.
    /// </summary>
    public static class Conversions
    {
        private static string mDecimalSeparator = CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator;

        /// <summary>The culture's separator, also accepted in place of the dot when reading.</summary>
        public static string DecimalSeparator
        {
            get { return mDecimalSeparator; }
            set { mDecimalSeparator = value; }
        }

        public static string ToDotFormat(double value)
        {
            return value.ToString("R", CultureInfo.InvariantCulture);
        }

        /// <summary>The value with at most three decimals and no trailing zeros, e.g. 4.70001 gives "4.7".</summary>
        public static string ToDotFormatCut3(double value)
        {
            return Math.Round(value, 3).ToString("0.###", CultureInfo.InvariantCulture);
        }

        public static double ConvertToDouble(string text)
        {
            string value = text.Trim();
            if (!string.IsNullOrEmpty(mDecimalSeparator) && mDecimalSeparator != ".")
                value = value.Replace(mDecimalSeparator, ".");
            return double.Parse(value.Replace(',', '.'), NumberStyles.Float, CultureInfo.InvariantCulture);
        }

        /// <summary>The whole number in the text written in binary digits, e.g. "5" gives "101".</summary>
        public static string IntToBinary(string value)
        {
            return Convert.ToString(int.Parse(value.Trim(), CultureInfo.InvariantCulture), 2);
        }
    }
}
