/*
 * Parses GridLength values through the WPF type converter, whose string parsing follows the
 * current thread culture. Inputs are written with '.' as the decimal separator, so that dot is
 * first swapped for the culture's separator, e.g. "1.5*" becomes "1,5*" under a comma culture.
 */
using System.ComponentModel;
using System.Threading;
using System.Windows;

namespace VelraBex.Common.Utils
{    
    public static class GridConverter
    {
        public static GridLength Zero => ConvertFromString("0");

        private static string _defaultDecimalSeparator = ".";
        public static GridLength ConvertFromString(string input)
        {
            var converter = TypeDescriptor.GetConverter(typeof(GridLength));
            if (_defaultDecimalSeparator != Thread.CurrentThread.CurrentCulture.NumberFormat.NumberDecimalSeparator)
            {
                input = input.Replace(_defaultDecimalSeparator, Thread.CurrentThread.CurrentCulture.NumberFormat.NumberDecimalSeparator);
            }
            return (GridLength) converter.ConvertFromString(input);
        }
        /// <summary>
        /// Returns only the numeric part, so "2*" and "2" both give 2.
        /// </summary>
        public static double ConvertFromStringDouble(string input)
        {
            return ConvertFromString(input).Value;
        }
        public static GridLength ConvertFromString(this GridLength gridLength, string input)
        {
            return ConvertFromString(input);
        }
    }
}
