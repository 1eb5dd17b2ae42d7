/*
 * Supplies the VisibilityConverter base with ActionType.Info as its only expected value and keeps
 * the base NotVisisbleProperty.
 */
using System.Collections.Generic;
using Lorvenia.MVVM.Interface.Enums;
using Lorvenia.UI.Converters.Base;

namespace Lorvenia.UI.Converters
{
    public class InfoActionTypeConverter : VisibilityConverter<ActionType>
    {
        protected override IList<ActionType> Expected => new[] { ActionType.Info };
    }
}
