/*
 * Picks one of several bound Styles according to a conversion template's state. If the first value
 * is a bare ConversionTemplateState, the answer comes from the styles in slots 1 to 3. If it is a
 * ConversionTemplateGeneralState, the answer comes from a default style in slot 1 and two styles
 * in slots 2 and 3. A first value of any other kind yields null.
 */
using System;
using System.Globalization;
using System.Linq;
using System.Windows;
using System.Windows.Data;
using System.Windows.Markup;
using Lorvenia.Data.Enums;
using Lorvenia.MVVM.Generic;

namespace Lorvenia.UI.Converters
{
    public class ConversionTemplateStateConverter : IMultiValueConverter
    {
        /// <summary>
        /// Only a general state whose IsCustom equals this flag gets a state-specific style.
        /// </summary>
        public bool ToCustom { get; set; }

        public object Convert(object[] values, Type targetType, object parameter, CultureInfo culture)
        {
            object defalult = null;

            // Slots 1 to 3 are read without a length check, so this branch needs at least four
            // bound values.
            if (values.Any() && values[0] is ConversionTemplateState)
            {
                 ConversionTemplateState state = (ConversionTemplateState)values[0];
                 Style approvedStyle = values[1] as Style;
                 Style refusedStyle = values[2] as Style;
                 Style reservedStyle = values[3] as Style;

                // Verified and Undefined share slot 1. An unlisted enum value falls through to the
                // second block, where the as cast yields null.
                if (state == ConversionTemplateState.Verified || state == ConversionTemplateState.Undefined)
                {
                    return approvedStyle;
                }
                
                if (state == ConversionTemplateState.SignError)
                {
                    return refusedStyle;
                }

                if (state == ConversionTemplateState.Error)
                {
                    return reservedStyle;
                }
            }

            if (values.Any())
            {
                ConversionTemplateGeneralState state = values[0] as ConversionTemplateGeneralState;
                if (state != null)
                {
                    // The default is taken before the IsCustom test. A general state of the other
                    // kind, or one with an unlisted state, therefore returns slot 1.
                    defalult = values[1] as Style;
                    Style approvedStyle = values[2] as Style;
                    Style refusedStyle = values[3] as Style;

                    if (state.IsCustom == this.ToCustom)
                    {
                        if (state.ConversionTemplateState == ConversionTemplateState.Verified || state.ConversionTemplateState == ConversionTemplateState.Undefined)
                        {
                            return defalult;
                        }

                        if (state.ConversionTemplateState == ConversionTemplateState.SignError)
                        {
                            return approvedStyle;
                        }

                        if (state.ConversionTemplateState == ConversionTemplateState.Error)
                        {
                            return refusedStyle;
                        }
                    }
                    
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
