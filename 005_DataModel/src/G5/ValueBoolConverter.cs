using VelraBex.Common;
using VelraBex.Infrastructure.Enums;
using System;
using System.Globalization;
using System.Windows.Data;

namespace DataModel.G5
{
    /// <summary>
    /// Maps a two-state text value to a checkbox and back; the inverted flag swaps the checked
    /// state in both directions.
    /// </summary>
    public class ValueBoolConverter : IValueConverter
    {
        protected bool m_Inverted;
        protected string m_FalseStr;
        protected string m_TrueStr;

        public ValueBoolConverter(string falseStr, string trueStr, bool inverted)
        {
            m_FalseStr = falseStr;
            m_TrueStr = trueStr;
            m_Inverted = inverted;
        }

        public object Convert(object value, Type targetType, object parameter, CultureInfo culture)
        {
            // Any value other than the exact true string, including the false string, shows as
            // the false state (checked when inverted); a null value throws.
            return (value.ToString() == m_TrueStr) != m_Inverted;
        }

        public object ConvertBack(object value, Type targetType, object parameter, CultureInfo culture)
        {
            if (value is bool)
            {
                if ((bool)value != m_Inverted) return m_TrueStr;
                else                        return m_FalseStr;
            }
            // A non-bool from the view is logged and written back as an empty string rather than
            // either state.
            EPLogger.Current.Warn(LogPrefix.UI, "ValueBoolConverter.ConvertBack  E 78  !(value is bool)", (Exception)null, new object[] { value, targetType, parameter, culture });
            return "";
        }
    }
}
