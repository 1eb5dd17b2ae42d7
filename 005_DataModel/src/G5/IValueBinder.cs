/*
 * Declares what a view binds to for one value of a parameter. It covers the text, boolean and
 * numeric forms of that value, range limits and options, validity and edit state. Change
 * notification comes from INotifyPropertyChanged.
 */
using System.Collections.Generic;
using System.ComponentModel;
using System.Windows.Input;
using VelraBex.Infrastructure.Enums;
using ICommand = VelraBex.Infrastructure.Interface.Gui.ICommand;

namespace DataModel.G5
{
    public interface IValueBinder : INotifyPropertyChanged
    {
        bool ValueDiffers { get; }

        string StringValue { get; set; }
        string DisplayStringValue { get; set; }
        string TranslatedStringValue { get; set; }
        bool IsConcatenatedStringValue { get; set; }
        bool IsBoolean { get; }
        bool BoolValue { get; set; }
        
        double FloatValue { get; set; }

        /// <summary>
        /// True when the current input was accepted even though it did not fit the range.
        /// </summary>
        bool InvalidValue { get; }
        bool ActiveValue { get; set; }

        bool ValueWriteable { get; }
        
        bool AllowInvalidValues { get; set; }

        string Tooltip { get; set; }

        void ClearValue();
        void ResetChanges();
        RangeType Range { get; }
        string[] RangeOptions { get; }
        List<ExtendedOptionItem> RangeOptionsExt { get; }
        ExtendedOptionItem OptionExt { get; }
        string TranslatedRangeValue { get; set; }
        void ChangeRange(string min, string max);
        string ConvertToString(double value);

        bool IsEnabled { get; }

        bool IsReadOnly { get; set; }

        double ToRangeValue(string value);
        bool CheckRangeValue(string value);
        /// <summary>
        /// In ValueBinder the out values are always filled, but the result is false when no decimal
        /// count is known.
        /// </summary>
        bool GetRangeLimits(out double minimum, out double maximum, out int decimalCount);

        /// <summary>
        /// Returns the enum nested in ValueBinder, so this interface depends on that concrete
        /// class.
        /// </summary>
        ValueBinder.ElementViewType GetViewType();
    }
}
