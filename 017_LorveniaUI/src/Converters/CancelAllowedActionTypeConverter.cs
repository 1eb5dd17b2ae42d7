/*
 * Supplies the VisibilityConverter base with Yes and Ok as its expected ActionOption values and
 * Collapsed as NotVisisbleProperty. A new array is built on each read.
 */
using System.Collections.Generic;
using System.Windows;
using Lorvenia.MVVM.Interface.Enums;
using Lorvenia.UI.Converters.Base;

namespace Lorvenia.UI.Converters
{
    public class CancelAllowedActionTypeConverter : VisibilityConverter<ActionOption>
    {
        protected override Visibility NotVisisbleProperty => Visibility.Collapsed;

        protected override IList<ActionOption> Expected => new[] { ActionOption.Yes, ActionOption.Ok };
    }
}
