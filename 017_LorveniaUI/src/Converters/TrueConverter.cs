/*
 * Supplies the VisibilityConverter base with true as its single expected value and Collapsed as
 * NotVisisbleProperty. The list is built once per instance.
 */
using System.Collections.Generic;
using System.Windows;
using Lorvenia.UI.Converters.Base;

namespace Lorvenia.UI.Converters
{
    public class TrueConverter : VisibilityConverter<bool>
    {
        protected override Visibility NotVisisbleProperty => Visibility.Collapsed;

        protected override IList<bool> Expected { get; } = new List<bool> { true };
    }
}
