/*
 * Two WPF converters that join a value with a unit string for display and split or strip it again
 * on the way back.
 */
using System;
using System.Globalization;
using System.Linq;
using System.Windows.Data;

namespace DataModel.G5
{
    public class UnitMultiValueConverterAdapter : IMultiValueConverter
    {
        public object Convert(object[] values, Type targetType, object parameter, CultureInfo culture)
        {
            // Only string entries count; unless exactly two values are given and both are strings,
            // the strings found are joined with spaces, e.g. {"12", 5} gives "12".
            string[] stringValues = values.Where(v => v is string).Cast<string>().ToArray();
            if (values.Length != stringValues.Length || values.Length != 2)
            {
                return String.Join(" ", stringValues);
            }

            // An empty unit yields the bare value with no trailing space.
            if (String.IsNullOrEmpty(stringValues[1]))
            {
                return stringValues[0];
            }

            return string.Format("{0:s} {1:s}", stringValues[0], stringValues[1]);
        }

        public object[] ConvertBack(object value, Type[] targetTypes, object parameter, CultureInfo culture)
        {
            if (value is string stringValue)
            {
                // Splits on every space, so a value that itself holds spaces comes back as more
                // than two parts.
                var splits = stringValue.Split(' ');

                return splits;
            }

            return new object[0];
        }
    }

    public class CellUnitsConverter : IValueConverter
    {
        protected string m_unitStr;

        public CellUnitsConverter(string unitStr)
        {
            m_unitStr = unitStr;
        }
        public object Convert(object value, Type targetType, object parameter, CultureInfo culture)
        {
            
            if (string.IsNullOrEmpty(m_unitStr))
                return value;
            

            return string.Format("{0:s} {1:s}", (string)value, m_unitStr);
        }
        public object ConvertBack(object value, Type targetType, object parameter, CultureInfo culture)
        {
            if (string.IsNullOrEmpty(m_unitStr))
                return value;
            var unitStr = string.Format(" {0:s}", m_unitStr);
            string strVal = value as string;
            // Strips the unit only when it appears as a space-separated suffix; other strings are
            // returned unchanged and non-strings become null.
            if (strVal != null && strVal.EndsWith(unitStr))
                strVal = strVal.Substring(0, strVal.Length - unitStr.Length);
            return strVal;
        }


    }
}
