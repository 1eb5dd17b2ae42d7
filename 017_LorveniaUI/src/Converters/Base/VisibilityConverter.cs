using System;
using System.Collections.Generic;
using System.Globalization;
using System.Windows;
using System.Windows.Data;

namespace Lorvenia.UI.Converters.Base
{
    /// <summary>
    /// Visible when the bound value is one of the expected values; otherwise the converter's
    /// not-visible state (hidden or collapsed).
    /// </summary>
    public abstract class VisibilityConverter<T> : IValueConverter
    {
        protected virtual Visibility NotVisisbleProperty => Visibility.Hidden;

        protected abstract IList<T> Expected { get; }

        public object Convert(object value, Type targetType, object parameter, CultureInfo culture)
        {
            return value is T typed && Expected.Contains(typed) ? Visibility.Visible : NotVisisbleProperty;
        }

        public object ConvertBack(object value, Type targetType, object parameter, CultureInfo culture)
        {
            throw new NotSupportedException();
        }
    }
}
