/*
 * Adapts one indexed value slot of a Parameter for data binding. Assigning Parameter subscribes to
 * the parameter's device-value, user-value and range events, so outside changes reach the view as
 * PropertyChanged notifications. StringValue is the main read/write path. BoolValue converts
 * through it, and FloatValue checks, clamps and snaps numbers against range limits read from the
 * parameter before writing formatted text back through it. A cached double is reset to NaN
 * whenever the underlying value changes, and GetViewType picks an editor kind from the parameter's
 * flags and range type.
 */
using VelraBex.Common;
using VelraBex.Common.Common.Utils;
using VelraBex.Infrastructure;
using VelraBex.Infrastructure.Domain;
using VelraBex.Infrastructure.Enums;
using Newtonsoft.Json;
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Globalization;
using System.Linq;
using System.Runtime.CompilerServices;
using System.Text;
using System.Windows.Input;
using ICommand = VelraBex.Infrastructure.Interface.Gui.ICommand;

namespace DataModel.G5
{
    public partial class ValueBinder : INotifyPropertyChanged, IValueBinder, IRemoveEventHandlers
    {
        /// <summary>
        /// Parameter whose slot m_ValueIndex this binder reads and writes. Most members expect it
        /// to be set before they are called.
        /// </summary>
        protected Parameter m_Parameter;
        protected int m_ValueIndex;

        protected bool m_IsBoolean;
        protected bool m_IsFloat;
        /// <summary>
        /// Cached numeric value. NaN means nothing is cached, so the next FloatValue read parses
        /// StringValue again.
        /// </summary>
        protected double m_FloatValue = double.NaN;
        protected double m_RangeMinimum;
        protected double m_RangeMaximum;
        /// <summary>
        /// A value of -1 means no decimal count was parsed from the range, and GetRangeLimits then
        /// returns false.
        /// </summary>
        protected int m_RangeDecimalCount = -1;
        /// <summary>
        /// When true, unparsable or out-of-range input is kept and flagged through m_InvalidValue
        /// instead of being clamped or reverted.
        /// </summary>
        protected bool m_AllowInvalidValues;
        protected bool m_InvalidValue;
        protected bool m_ActiveValue;

        protected bool m_IsVisible = true;

        private string tooltip;
        private bool isReadOnly;
        /// <summary>
        /// Step between allowed values, taken from a third range option. Zero turns off snapping in
        /// GetRoundedValue.
        /// </summary>
        protected double _rangeStep;
        /// <summary>
        /// Delimiter DisplayStringValue uses to split concatenated values before translating each
        /// part and joining them again.
        /// </summary>
        public string Separator { get; set; } = ",";

        public ValueBinder()
        {
        }

        public ValueBinder(Parameter parameter, int valueIndex = 0)
        {
            // The index is stored before Parameter is assigned, because SetParameter parses range
            // limits for ValueIndex.
            this.m_ValueIndex = valueIndex;
            this.Parameter = parameter;
            UpdateTooltip();
        }

        [JsonIgnore]
        public Parameter Parameter
        {
            get => m_Parameter;
            set
            {
                // The same instance returns early, so handlers are not subscribed twice. A
                // different instance first detaches from the old parameter so it stops raising
                // events into this binder.
                if (m_Parameter == value)
                    return;

                if (m_Parameter != null)
                {
                    m_Parameter.OnDeviceValueChanged -= OnParameterValueChanged;
                    m_Parameter.OnUserValueChanged -= OnParameterValueChanged;
                    m_Parameter.OnRangeChanged -= OnParameterRangeChanged;
                }

                SetParameter(value);
            }
        }

        public int ValueIndex { get => m_ValueIndex; set => m_ValueIndex = value; }

        /// <summary>
        /// Resets all range state before reading the new parameter, so limits from a previous
        /// parameter do not survive. Only a range-type numeric parameter whose limits parse becomes
        /// float-capable. Otherwise m_IsFloat stays false and FloatValue returns NaN.
        /// </summary>
        protected void SetParameter(Parameter parameter)
        {
            parameter.ValueBinder = this;
            m_IsBoolean = parameter.IsBoolean;
            m_IsFloat = false;
            m_RangeMinimum = 0;
            m_RangeMaximum = 0;
            m_RangeDecimalCount = -1;
            _rangeStep = 0;

            m_Parameter = parameter;
            m_Parameter.OnDeviceValueChanged += OnParameterValueChanged;
            m_Parameter.OnUserValueChanged += OnParameterValueChanged;
            m_Parameter.OnRangeChanged += OnParameterRangeChanged;

            if (m_Parameter.IsRangeType)
            {
                if (m_Parameter.IsNumber && m_Parameter.ParseRangeLimits(out double min, out double max, out int decimalCount, ValueIndex))
                {
                    m_IsFloat = true;
                    m_RangeMinimum = min;
                    m_RangeMaximum = max;
                    m_RangeDecimalCount = decimalCount;
                    SetRangeStep();
                }

                // Runs for every range type, numeric or not. CheckRangeAndUpdateValue does its own
                // parsing and only acts when both limits parse.
                CheckRangeAndUpdateValue(m_Parameter);
            }
        }

        private void SetRangeStep()
        {
            // Reads the parameter's RangeOptions, not the per-index GetRangeOptions, and expects
            // exactly three elements. A failed parse leaves _rangeStep at 0, which turns snapping
            // off.
            if (m_Parameter.RangeOptions.Length == 3)
                double.TryParse(m_Parameter.RangeOptions[2], NumberStyles.Any, CultureInfo.InvariantCulture, out _rangeStep);
        }

        public bool AllowInvalidValues
        {
            get => this.m_AllowInvalidValues;
            set => this.m_AllowInvalidValues = value;
        }

        #region INotifyPropertyChanged Members

        public event PropertyChangedEventHandler PropertyChanged;


        protected void NotifyPropertyChanged(string name)
        {
            if (PropertyChanged != null)
            {
                PropertyChanged(this, new PropertyChangedEventArgs(name));
            }
        }

        protected void OnParameterValueChanged(Parameter sender, int index, string value)
        {
            // A negative index means the change concerns all slots, so every binder reacts;
            // otherwise only the binder for that slot reacts. For example, index 2 is ignored by a
            // binder with m_ValueIndex 0, but index -1 is not.
            if (index >= 0 && index != this.m_ValueIndex)
                return;

            // Cleared before notifying, so handlers that read FloatValue get a fresh parse of the
            // new text.
            ClearValueCache();

            NotifyPropertyChanged("ValueDiffers");
            NotifyPropertyChanged("StringValue");
            NotifyPropertyChanged("DisplayStringValue");

            if (m_IsBoolean)
                NotifyPropertyChanged("BoolValue");

            if (m_IsFloat)
                NotifyPropertyChanged("FloatValue");
        }

        private void OnParameterRangeChanged(Parameter parameter)
        {
            // Re-checks the value against the new limits, then rebuilds the tooltip for them.
            CheckRangeAndUpdateValue(parameter);
            UpdateTooltip();
        }

        private void CheckRangeAndUpdateValue(Parameter parameter)
        {
            if (parameter.IsRangeType)
            {
                double min = 0;
                double max = 0;

                // For hex parameters the limits are first read as decimal text; if that fails they
                // are read as hex digits. For example, "10" gives 10 and "FF" gives 255. For
                // non-hex parameters, only the second call applies.
                if (TryParseRangeHex(parameter, ref min, ref max) ||
                    TryParseRange(parameter, ref min, ref max))
                {
                    m_RangeMinimum = min;
                    m_RangeMaximum = max;

                    double value;
                    // Float binders parse the raw user value rather than FloatValue, so a stale
                    // cache cannot hide the stored text. Non-float binders get NaN, and because
                    // NaN compares false both ways nothing is clamped.
                    if (m_IsFloat)
                    {
                        string purevalue = m_Parameter.GetUserValue(this.m_ValueIndex);
                        value = ToRangeValue(purevalue);
                    }
                    else
                        value = FloatValue;

                    // Only out-of-range values are rewritten. For example, with limits 0..100 a
                    // value of 150 sets FloatValue to 100, which is formatted and stored through
                    // StringValue. Unparsable values are left alone.
                    if (value < m_RangeMinimum)
                        FloatValue = min;
                    else if (value > m_RangeMaximum)
                        FloatValue = max;
                }

            }
        }

        private bool TryParseRange(Parameter parameter, ref double min, ref double max)
        {
            // Expects at least a minimum and a maximum option for this index. Parsing follows
            // TryParse, so hex parameters read them as hex and others accept a comma as the
            // decimal point.
            String[] optionSplit = parameter.GetRangeOptions(ValueIndex);
            return TryParse(optionSplit[0], out min) &&
                   TryParse(optionSplit[1], out max);
        }

        private bool TryParseRangeHex(Parameter parameter, ref double min, ref double max)
        {
            // Fails at once for non-hex parameters. For hex ones it parses both limits as plain
            // decimal numbers with the invariant culture.
            String[] optionSplit = parameter.GetRangeOptions(ValueIndex);
            return parameter.IsHex &&
                   double.TryParse(optionSplit[0], NumberStyles.Number, CultureInfo.InvariantCulture, out min) &&
                   double.TryParse(optionSplit[1], NumberStyles.Number, CultureInfo.InvariantCulture, out max);
        }

        #endregion

        #region IValueBinder Members

        public bool ValueDiffers
        {
            get
            {
                if (m_Parameter == null)
                    return false;

                return m_Parameter.ValueDiffers(this.m_ValueIndex);
            }
        }

        public bool InvalidValue
        {
            get
            {
                return this.m_InvalidValue;
            }
        }

        public bool ActiveValue
        {
            get
            {
                return m_ActiveValue;
            }
            set
            {
                m_ActiveValue = value;
                NotifyPropertyChanged("ActiveValue");
            }
        }

        public bool ValueWriteable
        {
            get
            {
                if (this.m_Parameter == null)
                    return false;

                return this.m_Parameter.CanBeWritten;
            }
        }

        public bool IsVisible
        {
            get
            {
                return m_IsVisible;
            }
            set
            {
                if (m_IsVisible == value)
                    return;
                m_IsVisible = value;
                NotifyPropertyChanged("IsVisible");
            }
        }

        protected void ClearValueCache()
        {
            m_FloatValue = double.NaN;
        }

        public bool IsEnabled
        {
            get
            {
                if (m_Parameter == null)
                    return false;

                return this.m_Parameter.CanBeWritten && !IsReadOnly;
            }
        }

        public string DeviceStringValue
        {
            get
            {
                if (m_Parameter == null)
                    return string.Empty;

                // Logs a warning and returns empty, instead of indexing, when the device value
                // array is too short for this slot.
                if (m_Parameter.GetDeviceValueLength() <= this.m_ValueIndex)
                {
                    EPLogger.Current.Warn(LogPrefix.COMMON, "ValueBinder.DeviceStringValue  E 224", null);
                    return string.Empty;
                }

                return m_Parameter.GetDeviceValue(this.m_ValueIndex);
            }
        }

        public string DisplayStringValue
        {
            // Text that parses as a decimal in the current culture is shown unchanged; other text
            // is translated as a description of the parameter's item. Concatenated values are
            // split on Separator and each part translated, so "a,b" becomes the translation of "a"
            // and of "b" joined by ",". The setter writes raw text through StringValue without
            // reverse translation.
            get
            {
                if (decimal.TryParse(this.StringValue, out _))
                {
                    return this.StringValue;
                }
                if (this.IsConcatenatedStringValue)
                {
                    return string.Join(Separator, this.StringValue.Split(new[] { Separator }, StringSplitOptions.None).Select(p => 
                    this.m_Parameter.ParameterDB.Translator.TranslateText(p, this.m_Parameter.ItemName, ParameterAttributeType.Description)));
                }
                return this.m_Parameter?.ParameterDB.Translator.TranslateText(this.StringValue, this.m_Parameter.ItemName, ParameterAttributeType.Description) ?? this.StringValue;
            }
            set
            {
                this.StringValue = value;
            }
        }

        public string TranslatedStringValue { get; set; }

        public bool IsConcatenatedStringValue { get; set; }

        protected string TrimToBytes(string value, int bytes)
        {
            // Drops one trailing character at a time until the UTF-8 encoding fits the byte
            // budget. For example, "aé" (3 bytes) trimmed to 2 bytes becomes "a".
            while (Encoding.UTF8.GetByteCount(value) > bytes)
            {
                value = value.Substring(0, value.Length - 1);
            }
            return value;
        }
        public string StringValue
        {
            // Reads the user (edited) value, not the device value. An index past the end of the
            // user value array logs a warning and yields empty.
            get
            {
                if (m_Parameter == null)
                    return "";

                if (m_Parameter.GetUserValueLength() <= this.m_ValueIndex)
                {
                    EPLogger.Current.Warn(LogPrefix.COMMON, "ValueBinder.StringValue  E 224", null);
                    return "";
                }

                return m_Parameter.GetUserValue(this.m_ValueIndex);
            }
            set
            {
                // Cleared up front; only the float path below can set it again.
                m_InvalidValue = false;

                // Kept so that unparsable float input can be restored when invalid values are not
                // allowed.
                string oldStringValue = m_Parameter.GetUserValue(this.m_ValueIndex);
                // Outside system mode, text-or-empty fields are cut to ItemLength - 1 characters
                // and then to ItemLength - 1 UTF-8 bytes. For example, with ItemLength 8, "ääää"
                // (4 characters, 8 bytes) keeps its length but is trimmed to 7 bytes, giving "äää"
                // (6 bytes).
                if (!IoC.Resolve<IApplicationSettings>().SysMode
                    && this.m_Parameter.Range == RangeType.TextOrEmpty
                    && this.m_Parameter.ItemLength > 0
                    && Encoding.UTF8.GetByteCount(value) >= this.m_Parameter.ItemLength)
                {
                    if (value.Length >= this.m_Parameter.ItemLength)
                    {
                        value = value.Substring(0, this.m_Parameter.ItemLength - 1);
                    }
                    if (Encoding.UTF8.GetByteCount(value) > value.Length)
                    {
                        value = this.TrimToBytes(value, this.m_Parameter.ItemLength - 1);
                    }
                }

                // If SetUserValue returns false, the setter ends here and raises no notifications.
                if (!m_Parameter.SetUserValue(this.m_ValueIndex, value))
                    return;

                // Float binders need text that parses. Unparsable text is either flagged invalid
                // or replaced by the old text. Parsable text goes through FloatValue, which checks
                // the range, snaps to the step and writes formatted text back through this setter.
                if (m_IsFloat)
                {
                    double floatValue = ToRangeValue(value);

                    if (double.IsNaN(floatValue))
                    {
                        if (m_AllowInvalidValues)
                            m_InvalidValue = true;
                        else
                            m_Parameter.SetUserValue(this.m_ValueIndex, oldStringValue);
                    }
                    else
                        FloatValue = floatValue;
                }

                NotifyPropertyChanged("ValueDiffers");
                NotifyPropertyChanged("InvalidValue");
                NotifyPropertyChanged("StringValue");
                NotifyPropertyChanged("DisplayStringValue");

                if (m_IsBoolean)
                    NotifyPropertyChanged("BoolValue");

                if (m_IsFloat)
                    NotifyPropertyChanged("FloatValue");
            }
        }

        public bool IsBoolean
        {
            get { return m_IsBoolean; }
        }

        [JsonIgnore]
        public bool BoolValue
        {
            get
            {
                if (!m_IsBoolean)
                {
                    EPLogger.Current.Warn(LogPrefix.COMMON, "ValueBinder.BoolValue  E 259", null);
                    return false;
                }

                // Conversion goes through the parameter's BoolConverter with the current UI
                // culture. The setter goes back through StringValue, so length limits and
                // notifications apply there too.
                string value = this.StringValue;

                return (bool)m_Parameter.BoolConverter.Convert(value, typeof(bool), m_Parameter, CultureInfo.CurrentUICulture);
            }
            set
            {
                if (!m_IsBoolean)
                {
                    EPLogger.Current.Warn(LogPrefix.COMMON, "ValueBinder.BoolValue  E 271", null, value);
                    return;
                }
                string stringValue = (string)m_Parameter.BoolConverter.ConvertBack(value, typeof(string), m_Parameter, CultureInfo.CurrentUICulture);
                this.StringValue = stringValue;
            }
        }

        public double FloatValue
        {
            // Returns NaN for non-float binders. Otherwise it returns the cached value or parses
            // StringValue, caching only a successful parse, so a failed parse is retried on every
            // read.
            get
            {
                if (!m_IsFloat)
                    return double.NaN;

                if (!double.IsNaN(m_FloatValue))
                    return m_FloatValue;

                double result = 0;
                if (!TryParse(StringValue, out result))
                    return double.NaN;

                m_FloatValue = result;
                return result;
            }
            set
            {
                if (!m_IsFloat)
                    return;

                // In-range values are snapped and written as text. With AllowInvalidValues, an
                // out-of-range value is only cached and flagged, the parameter text stays
                // unchanged, and later reads return that cached value until the cache is cleared.
                // Otherwise the value is clamped first; for example, with range 0..10 the value
                // 12.3 becomes 10 before snapping.
                if (!double.IsNaN(value) && value >= m_RangeMinimum && value <= m_RangeMaximum)
                {
                    m_FloatValue = GetRoundedValue(value);
                    m_InvalidValue = false;
                    StringValue = ConvertToString(m_FloatValue);
                }
                else if (m_AllowInvalidValues)
                {
                    m_InvalidValue = true;
                    m_FloatValue = value;
                }
                else
                {
                    if (value < m_RangeMinimum)
                        value = m_RangeMinimum;
                    else if (value > m_RangeMaximum)
                        value = m_RangeMaximum;

                    m_FloatValue = GetRoundedValue(value);
                    m_InvalidValue = false;
                    StringValue = ConvertToString(m_FloatValue);
                }

                NotifyPropertyChanged("ValueDiffers");
                NotifyPropertyChanged("InvalidValue");
                NotifyPropertyChanged("FloatValue");
            }
        }

        public string ConvertToString(double value)
        {
            // Hex parameters format the value truncated to an integer using HexLength digits;
            // others format it as a decimal with the parameter's precision.
            if (!m_Parameter.IsHex)
            {
                return ParameterValuesHelper.FormatDecimal((decimal)value, m_Parameter.GetPrecision());
            }
            return ParameterValuesHelper.FormatHex((long)value, m_Parameter.HexLength);
        }

        /// <summary>
        /// Snaps to the nearest whole number of steps counted from the minimum. Math.Round rounds
        /// exact halves to even. For example, with minimum 1 and step 0.5, the value 2.3 gives
        /// round(2.6) = 3 steps, which is 2.5.
        /// </summary>
        private double GetRoundedValue(double value)
        {
            if (_rangeStep == 0)
                return value;

            var steps = Math.Round((value - this.m_RangeMinimum) / _rangeStep);
            return m_RangeMinimum + steps * _rangeStep;
        }

        public void ClearValue()
        {
            // Does nothing when the parameter does not allow clearing. Unlike ResetChanges, it
            // raises no BoolValue or FloatValue notification.
            if (!m_Parameter.CanBeCleared)
                return;

            m_Parameter.ClearValue(this.m_ValueIndex);
            ClearValueCache();
            NotifyPropertyChanged("ValueDiffers");
            NotifyPropertyChanged("InvalidValue");
            NotifyPropertyChanged("StringValue");
            NotifyPropertyChanged("DisplayStringValue");
        }

        public void ResetChanges()
        {
            if (m_Parameter == null)
                return;

            // Restores the parameter's user value for this slot. Float binders then send it
            // through FloatValue, so the cache and invalid flag match the restored text.
            m_Parameter.ResetUserValue(this.m_ValueIndex);

            if (m_IsFloat)
            {
                string purevalue = m_Parameter.GetUserValue(this.m_ValueIndex);
                double floatValue = ToRangeValue(purevalue);
                FloatValue = floatValue;
            }
            NotifyPropertyChanged("ValueDiffers");
            NotifyPropertyChanged("InvalidValue");
            NotifyPropertyChanged("StringValue");
            NotifyPropertyChanged("DisplayStringValue");

            if (m_IsBoolean)
                NotifyPropertyChanged("BoolValue");

            if (m_IsFloat)
                NotifyPropertyChanged("FloatValue");
        }

        public RangeType Range
        {
            get
            {
                if (m_Parameter == null)
                    return RangeType.None;

                return m_Parameter.Range;
            }
        }

        public String[] RangeOptions
        {
            get
            {
                return m_Parameter?.GetRangeOptions(ValueIndex);
            }
        }

        public List<ExtendedOptionItem> RangeOptionsExt
        {
            get
            {
                return m_Parameter?.GetRangeOptionsExt(ValueIndex);
            }
        }

        public ExtendedOptionItem OptionExt
        {
            get
            {
                // Matches by exact string equality with StringValue. Returns null when no option
                // matches or there are no extended options.
                return RangeOptionsExt?.FirstOrDefault(o => o.Value == StringValue);
            }
        }

        public string TranslatedRangeValue
        {
            get
            {
                return RangeOptionsExt?.FirstOrDefault(o => o.Value == StringValue)?.DisplayText;
            }
            set
            {
                // Reverse lookup from the displayed text to the stored option value.
                StringValue = RangeOptionsExt?.FirstOrDefault(o => o.DisplayText == value)?.Value;
            }
        }

        public void ChangeRange(string min, string max)
        {
            // Only tagged-table ranges can change at run time, and both limits must parse with the
            // invariant culture or nothing changes. The parameter's own range options are replaced
            // only when ItemLength is 1. The current value is not re-checked here, and the tooltip
            // shows the limits with one decimal, such as "0.0" and "12.5".
            if (m_Parameter.Range == RangeType.TaggedTabel)
            {
                if (double.TryParse(min, NumberStyles.Any, CultureInfo.InvariantCulture, out double minimum) &&
                double.TryParse(max, NumberStyles.Any, CultureInfo.InvariantCulture, out double maximum))
                {
                    m_RangeMinimum = minimum;
                    m_RangeMaximum = maximum;
                    if (m_Parameter.ItemLength == 1)
                        m_Parameter.RangeOptions = new string[] { min, max };
                    UpdateRangeTooltip(m_RangeMinimum, m_RangeMaximum);
                }
            }
        }

        private void UpdateRangeTooltip(double min, double max)
        {
            Tooltip = this.Parameter.GetTooltip(new string[] { min.ToString("F1"), max.ToString("F1") }, null, true);
            NotifyPropertyChanged("Tooltip");
        }

        private void UpdateTooltip()
        {
            // Parameters with per-index range options get a tooltip for this slot's index; others
            // get one tooltip shared by all slots.
            Tooltip = m_Parameter.HasIndexedRangeOptions ? m_Parameter.GetTooltip(null, ValueIndex, false) : m_Parameter.GetTooltip(null, null, false);
        }

        public string Tooltip
        {
            get { return tooltip;}
            // Raises a notification on every assignment, even when the text is unchanged.
            set
            {
                tooltip = value;
                NotifyPropertyChanged("Tooltip");
            }
        }


        public bool IsReadOnly
        {
            get { return isReadOnly; }
            set
            {
                isReadOnly = value;
                // IsEnabled is notified because it combines this flag with the parameter's
                // writability.
                NotifyPropertyChanged("IsEnabled");
            }
        }

        public double ToRangeValue(string value)
        {
            double doubleValue = 0;
            if (!TryParse(value, out doubleValue))
                return double.NaN;

            return doubleValue;
        }

        /// <summary>
        /// Hex parameters accept hex digits only, without a "0x" prefix. Other parameters replace
        /// commas with dots before invariant parsing, so "1,5" gives 1.5 and "1,000" gives 1.0.
        /// </summary>
        protected bool TryParse(string value, out double result)
        {
            result = 0;
            if (m_Parameter.IsHex)
            {
                long l;
                if (long.TryParse(value, NumberStyles.HexNumber, CultureInfo.InvariantCulture, out l))
                {
                    result = l;
                }
                else
                {
                    return false;
                }
            }
            else
            {
                value = value.Replace(',', '.');
                if (!double.TryParse(value, NumberStyles.Number, CultureInfo.InvariantCulture, out result))
                {
                    return false;
                }
            }
            return true;
        }

        /// <summary>
        /// Inclusive check against the stored limits; unparsable text counts as out of range. Step
        /// alignment is not checked.
        /// </summary>
        public bool CheckRangeValue(string value)
        {
            double doubleValue = ToRangeValue(value);
            if (double.IsNaN(doubleValue))
                return false;

            if (doubleValue < m_RangeMinimum || doubleValue > m_RangeMaximum)
                return false;

            return true;
        }

        /// <summary>
        /// The limits are returned even when the result is false. False only means SetParameter
        /// found no decimal count, for example because the range was not numeric. ChangeRange can
        /// move the limits without changing the decimal count.
        /// </summary>
        public bool GetRangeLimits(out double minimum, out double maximum, out int decimalCount)
        {
            minimum = m_RangeMinimum;
            maximum = m_RangeMaximum;
            decimalCount = m_RangeDecimalCount;

            if (m_RangeDecimalCount == -1)
                return false;

            return true;
        }

        #endregion

        public ElementViewType GetViewType()
        {
            if (m_IsBoolean)
                return ElementViewType.Checkbox;

            return GetViewType(m_Parameter);
        }

        /// <summary>
        /// Works from a parameter alone; null gives a text box. A boolean parameter comes before
        /// the command flag, and the command flag comes before the range type. Numeric range kinds
        /// get a slider only when the parameter is numeric, and range types not listed fall through
        /// to a text box.
        /// </summary>
        public static ElementViewType GetViewType(Parameter parameter)
        {
            if (parameter == null)
                return ElementViewType.Textbox;

            if (parameter.IsBoolean)
                return ElementViewType.Checkbox;

            if (parameter.VepsetFlag == ParameterFlag.CommandItem)
                return ElementViewType.CommandButtons;

            switch (parameter.Range)
            {
                case RangeType.None:
                case RangeType.TextBox:
                case RangeType.AmountOfTaggedTable:
                case RangeType.Ku2:
                case RangeType.Ky2:
                case RangeType.Kr:
                case RangeType.Set:
                case RangeType.Kode:
                case RangeType.Calendar:
                case RangeType.TextAndNumber:
                case RangeType.TextOrEmpty:
                case RangeType.MenuMask:
                case RangeType.Timer:
                    return ElementViewType.Textbox;
                case RangeType.Comboxbox:
                    return ElementViewType.Combobox;
                case RangeType.TaggedTabel:
                case RangeType.Range:
                case RangeType.RangeHex:
                case RangeType.RangeN:
                case RangeType.RangeB:
                case RangeType.RangeH:
                case RangeType.HalfSigned:
                case RangeType.Inv:
                case RangeType.Hyst:
                case RangeType.KuPlus200:
                case RangeType.NormalSigned:
                    return parameter.IsNumber ?
                      ElementViewType.Slider : ElementViewType.Textbox;
            }
            return ElementViewType.Textbox;
        }

        /// <summary>
        /// Detaches the same three handlers the Parameter setter attaches. The binder stays set as
        /// the parameter's ValueBinder, and Parameter must be set when this is called.
        /// </summary>
        public void RemoveEventHandlers()
        {
             this.Parameter.OnDeviceValueChanged -= OnParameterValueChanged;
             this.Parameter.OnUserValueChanged -= OnParameterValueChanged;
             this.Parameter.OnRangeChanged -= OnParameterRangeChanged;
        }

        /// <summary>
        /// Editor kinds that GetViewType chooses between.
        /// </summary>
        public enum ElementViewType
        {
            Textbox,
            Combobox,
            Checkbox,
            Slider,
            CommandButtons
        }
    }
}
