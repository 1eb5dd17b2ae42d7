/*
 * Chooses among three Styles in a multi-binding according to the SignStatus in the first value.
 * Any other first value, or an empty array, yields null.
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
    public class SignStatusConverter : IMultiValueConverter
    {
        public object Convert(object[] values, Type targetType, object parameter, CultureInfo culture)
        {
            object defalult = null;
            // Values 1 to 3 are read without a length check, so four values must be bound. A
            // non-Style in those slots becomes null through the as cast.
            if (values.Any() && values[0] is SignStatus)
            {
                 SignStatus signStatus = (SignStatus)values[0];
                 Style approvedStyle = values[1] as Style;
                 Style refusedStyle = values[2] as Style;
                 Style reservedStyle = values[3] as Style;

                // Unknown shares the signed style. Any SignStatus outside these three tests falls
                // through to null.
                if (signStatus == SignStatus.Signed || signStatus == SignStatus.Unknown)
                {
                    return approvedStyle;
                }
                
                if (signStatus == SignStatus.Wrong)
                {
                    return refusedStyle;
                }

                if (signStatus == SignStatus.NotSigned)
                {
                    return reservedStyle;
                }
            }

            return defalult;
        }

        public object[] ConvertBack(object value, Type[] targetTypes, object parameter, CultureInfo culture)
        {
            return null;
        }
    }
}
