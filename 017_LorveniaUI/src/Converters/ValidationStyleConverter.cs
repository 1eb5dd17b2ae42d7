/*
 * Maps the ValidationStatus in the first multi-binding value to one of the three Styles bound
 * after it.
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
    public class ValidationStyleConverter : IMultiValueConverter
    {
        public object Convert(object[] values, Type targetType, object parameter, CultureInfo culture)
        {
            object defalult = null;
            // Slots 1 to 3 are indexed without a check, so four values are required once the first
            // is a ValidationStatus. An empty array returns null.
            if (values.Any() && values[0] is ValidationStatus)
            {
                 ValidationStatus signStatus = (ValidationStatus)values[0];
                 Style standardStyle = values[1] as Style; ;
                 Style inProgressStyle = values[2] as Style;
                 Style toApproveStyle = values[3] as Style;

                // Default, Working and Success map to slots 1, 2 and 3. Any other status value
                // returns null.
                if (signStatus == ValidationStatus.Default)
                {
                    return standardStyle;
                }
                
                if (signStatus == ValidationStatus.Working)
                {
                    return inProgressStyle;
                }

                if (signStatus == ValidationStatus.Success)
                {
                    return toApproveStyle;
                }
            }

            return defalult;
        }
        /// <summary>
        /// Returns null, so no value is written back through the binding.
        /// </summary>
        public object[] ConvertBack(object value, Type[] targetTypes, object parameter, CultureInfo culture)
        {
            return null;
        }
    }
}
