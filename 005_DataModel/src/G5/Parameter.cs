using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Globalization;
using System.Linq;
using VelraBex.Infrastructure.Enums;

namespace DataModel.G5
{
    /// <summary>
    /// One parameter of the device database. It holds one or more values, each twice: the value
    /// the device has (device value) and the value the user has set and not yet written (user
    /// value). A user value equal to the device value is no change.
    /// </summary>
    public partial class Parameter : INotifyPropertyChanged
    {
        public enum AccessLevel
        {
            User,
            Operator,
            Configurator,
            System
        }

        private string[] deviceValues;
        private string[] userValues;
        private string[] rangeOptions = new string[0];

        public Parameter(string itemName, int length = 1)
        {
            ItemName = itemName;
            deviceValues = Enumerable.Repeat(string.Empty, Math.Max(length, 1)).ToArray();
            userValues = (string[])deviceValues.Clone();
        }

        public event PropertyChangedEventHandler PropertyChanged;

        /// <summary>
        /// Raised with the value index and the new text.
        /// </summary>
        public event Action<Parameter, int, string> OnDeviceValueChanged;

        public event Action<Parameter, int, string> OnUserValueChanged;

        public event Action<Parameter> OnRangeChanged;

        public string ItemName { get; set; }

        public string Description { get; set; }

        public string TranslatedDescription =>
            ParameterDB?.Translator?.TranslateText(Description, ItemName, ParameterAttributeType.Description) ?? Description;

        public string Unit { get; set; }

        public RangeType Range { get; set; }

        /// <summary>
        /// For a number range: minimum, maximum and optionally the step; for a choice: the options.
        /// </summary>
        public string[] RangeOptions
        {
            get => rangeOptions;
            set
            {
                rangeOptions = value ?? new string[0];
                OnRangeChanged?.Invoke(this);
            }
        }

        /// <summary>
        /// Options per value index, for parameters whose values each have their own range.
        /// </summary>
        public Dictionary<int, string[]> IndexedRangeOptions { get; } = new Dictionary<int, string[]>();

        public bool HasIndexedRangeOptions => IndexedRangeOptions.Count > 0;

        /// <summary>
        /// Storage size of one value (bytes for text).
        /// </summary>
        public int ItemLength { get; set; }

        /// <summary>
        /// Number of values.
        /// </summary>
        public int Length => deviceValues.Length;

        public ParameterFlag VepsetFlag { get; set; } = ParameterFlag.NULL;

        public IParameterDB ParameterDB { get; set; }

        public bool IsReadOnly { get; set; }

        public bool IsHidden { get; set; }

        public bool CanBeRead => ParameterDB?.UICanRead(this) ?? true;

        public bool CanBeWritten => !IsReadOnly && (ParameterDB?.UICanWrite(this) ?? true);

        public bool CanBeCleared => CanBeWritten && (ParameterDB?.UICanClear(this) ?? true);

        public ValueBinder ValueBinder { get; set; }

        public BitValueBinder BitValueBinder { get; set; }

        public EnumCustomParam EnumCustomEnumObject { get; set; }

        public bool IsHex => Range == RangeType.RangeH || Range == RangeType.RangeHex;

        public int HexLength => Math.Max(ItemLength * 2, 1);

        public bool IsRangeType =>
            Range == RangeType.Range || Range == RangeType.RangeB || Range == RangeType.RangeH ||
            Range == RangeType.RangeHex || Range == RangeType.RangeN || Range == RangeType.NormalSigned ||
            Range == RangeType.HalfSigned;

        public bool IsNumber => IsRangeType;

        /// <summary>
        /// A choice of exactly two options is shown as a check box: the first is off, the second on.
        /// </summary>
        public bool IsBoolean => (Range == RangeType.Set || Range == RangeType.Comboxbox) && RangeOptions.Length == 2;

        public ValueBoolConverter BoolConverter => IsBoolean ? new ValueBoolConverter(RangeOptions[0], RangeOptions[1], false) : null;

        public int GetDeviceValueLength() => deviceValues.Length;

        public int GetUserValueLength() => userValues.Length;

        public string GetDeviceValue(int index = 0) => index >= 0 && index < deviceValues.Length ? deviceValues[index] : null;

        public string GetUserValue(int index = 0) => index >= 0 && index < userValues.Length ? userValues[index] : null;

        public string[] GetDeviceValueArray() => (string[])deviceValues.Clone();

        public string[] GetUserValueArray() => (string[])userValues.Clone();

        public bool ValueDiffers(int index) => GetUserValue(index) != GetDeviceValue(index);

        /// <summary>
        /// Sets the user value when the parameter can be written and the text fits its range.
        /// </summary>
        public bool SetUserValue(int index, string value)
        {
            if (!CanBeWritten || !IsValidValue(index, value))
            {
                return false;
            }

            SilentSetUserValue(index, value);
            OnUserValueChanged?.Invoke(this, index, value);
            return true;
        }

        public bool SetUserValue(string value) => SetUserValue(0, value);

        /// <summary>
        /// Sets the user value without checks or events.
        /// </summary>
        public void SilentSetUserValue(int index, string value)
        {
            EnsureLength(index + 1);
            userValues[index] = value;
        }

        /// <summary>
        /// The device reported this value; the user value follows unless the user has changed it.
        /// </summary>
        public void SetDeviceValue(int index, string value, bool notify = true)
        {
            EnsureLength(index + 1);
            bool userFollows = userValues[index] == deviceValues[index];
            deviceValues[index] = value;
            if (userFollows)
            {
                userValues[index] = value;
            }

            if (notify)
            {
                OnDeviceValueChanged?.Invoke(this, index, value);
                if (userFollows)
                {
                    OnUserValueChanged?.Invoke(this, index, value);
                }
            }
        }

        public void SetDeviceValueArray(string[] values)
        {
            for (int i = 0; i < values.Length; i++)
            {
                SetDeviceValue(i, values[i]);
            }
        }

        public void SetUserValueArray(string[] values)
        {
            for (int i = 0; i < values.Length; i++)
            {
                SetUserValue(i, values[i]);
            }
        }

        public void ResetUserValue(int index)
        {
            if (index >= 0 && index < userValues.Length && userValues[index] != deviceValues[index])
            {
                userValues[index] = deviceValues[index];
                OnUserValueChanged?.Invoke(this, index, userValues[index]);
            }
        }

        public void ClearValue(int index)
        {
            if (CanBeCleared)
            {
                SilentSetUserValue(index, string.Empty);
                OnUserValueChanged?.Invoke(this, index, string.Empty);
            }
        }

        public string[] GetRangeOptions(int index)
        {
            return IndexedRangeOptions.TryGetValue(index, out var options) ? options : RangeOptions;
        }

        public List<ExtendedOptionItem> GetRangeOptionsExt(int index)
        {
            return GetRangeOptions(index)?.Select(o => new ExtendedOptionItem(o,
                ParameterDB?.Translator?.TranslateText(o, ItemName, ParameterAttributeType.Description) ?? o)).ToList();
        }

        /// <summary>
        /// Decimals of the range: the most decimals of the minimum and the maximum.
        /// </summary>
        public int GetPrecision()
        {
            return GetRangeOptions(0).Take(2).Select(DecimalCount).DefaultIfEmpty(0).Max();
        }

        public bool ParseRangeLimits(out double min, out double max, out int decimalCount, int index)
        {
            var options = GetRangeOptions(index);
            min = 0;
            max = 0;
            decimalCount = 0;
            if (options == null || options.Length < 2)
            {
                return false;
            }

            var style = IsHex ? NumberStyles.HexNumber : NumberStyles.Float;
            if (IsHex)
            {
                if (!long.TryParse(options[0], style, CultureInfo.InvariantCulture, out long hexMin) ||
                    !long.TryParse(options[1], style, CultureInfo.InvariantCulture, out long hexMax))
                {
                    return false;
                }

                min = hexMin;
                max = hexMax;
                return true;
            }

            if (!double.TryParse(options[0], style, CultureInfo.InvariantCulture, out min) ||
                !double.TryParse(options[1], style, CultureInfo.InvariantCulture, out max))
            {
                return false;
            }

            decimalCount = Math.Max(DecimalCount(options[0]), DecimalCount(options[1]));
            return true;
        }

        /// <summary>
        /// "Description (unit) [min - max]" for numbers, "Description: option / option" for
        /// choices; rangeLimits replaces the parameter's own limits.
        /// </summary>
        public string GetTooltip(string[] rangeLimits, int? index, bool isRange)
        {
            var options = rangeLimits ?? GetRangeOptions(index ?? 0) ?? new string[0];
            var text = TranslatedDescription ?? ItemName;
            if (!string.IsNullOrEmpty(Unit))
            {
                text += $" ({Unit})";
            }

            if ((isRange || IsRangeType) && options.Length >= 2)
            {
                return $"{text} [{options[0]} - {options[1]}]";
            }

            return options.Length > 0 ? $"{text}: {string.Join(" / ", options)}" : text;
        }

        /// <summary>
        /// A value is valid when it is one of the options of a choice, or a number inside the
        /// range, or a text that fits ItemLength.
        /// </summary>
        public bool IsValidValue(int index, string value)
        {
            if (value == null)
            {
                return false;
            }

            var options = GetRangeOptions(index);
            if ((Range == RangeType.Set || Range == RangeType.Comboxbox) && options.Length > 0)
            {
                return options.Contains(value);
            }

            if (IsRangeType && ParseRangeLimits(out double min, out double max, out _, index))
            {
                var style = IsHex ? NumberStyles.HexNumber : NumberStyles.Float;
                if (IsHex)
                {
                    return long.TryParse(value, style, CultureInfo.InvariantCulture, out long hex) && hex >= min && hex <= max;
                }

                return double.TryParse(value, style, CultureInfo.InvariantCulture, out double number) && number >= min && number <= max;
            }

            return ItemLength <= 0 || System.Text.Encoding.UTF8.GetByteCount(value) <= ItemLength;
        }

        public override string ToString() => ItemName;

        protected void NotifyPropertyChanged(string propertyName)
        {
            PropertyChanged?.Invoke(this, new PropertyChangedEventArgs(propertyName));
        }

        private void EnsureLength(int length)
        {
            if (deviceValues.Length < length)
            {
                int old = deviceValues.Length;
                Array.Resize(ref deviceValues, length);
                Array.Resize(ref userValues, length);
                for (int i = old; i < length; i++)
                {
                    deviceValues[i] = string.Empty;
                    userValues[i] = string.Empty;
                }
            }
        }

        private static int DecimalCount(string number)
        {
            int separator = number?.IndexOf('.') ?? -1;
            return separator < 0 ? 0 : number.Length - separator - 1;
        }
    }
}
