using System;
using System.Collections.Generic;
using System.Globalization;
using System.Windows.Data;
using Lorvenia.SettingConverter.Interface.Rules.Operands;
using Lorvenia.SettingConverter.Rules.Parser;

namespace Lorvenia.UI.Converters
{
    /// <summary>
    /// Shows one condition of a rule row: the expression at the index given as parameter in the
    /// row's list of condition expressions, in the form the formula editor reads back.
    /// </summary>
    public class ConditionExpressionConverter : IValueConverter
    {
        public ExpressionParser Parser { get; set; }

        public object Convert(object value, Type targetType, object parameter, CultureInfo culture)
        {
            return value is IList<IOperand> conditions && parameter is int index && index >= 0 && index < conditions.Count
                ? conditions[index]?.ToFormattedString(OperandFormat.Generic)
                : string.Empty;
        }

        public object ConvertBack(object value, Type targetType, object parameter, CultureInfo culture)
        {
            throw new NotSupportedException();
        }
    }
}
