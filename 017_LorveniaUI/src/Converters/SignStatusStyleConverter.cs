/*
 * Returns one of two Styles from a multi-binding: the second bound Style for a Signed status, and
 * the first for any other SignStatus.
 */
using System;
using System.Globalization;
using System.Linq;
using System.Windows;
using System.Windows.Data;
using System.Windows.Markup;
using Lorvenia.Data.Enums;


namespace Lorvenia.UI.Converters
{
    public class SignStatusStyleConverter : IMultiValueConverter
    {

        public object Convert(object[] values, Type targetType, object parameter, CultureInfo culture)
        {
            object result = null;
            // An empty array or a first value that is not a SignStatus yields null. Otherwise at
            // least three values must be bound.
            if (values.Any() && values[0] is SignStatus)
            {
                var status = (SignStatus)values[0];
                var defaultStyle = values[1] as Style;
                var freezedStyle = values[2] as Style;

                result = status == SignStatus.Signed ? freezedStyle : defaultStyle;
            }
            return result;
        }

        public object[] ConvertBack(object value, Type[] targetTypes, object parameter, CultureInfo culture)
        {
            return null;
        }
    }
}
