using System;
using System.Globalization;
using System.Windows.Forms;
using Melrovex.Globalization;

namespace Studio.View.Module.Document.Dialogs
{
    /// <summary>
    /// Edits a numeric setting between its minimum and maximum. A value off the step grid is
    /// refused when ValidateStepSize is set and only warned about otherwise.
    /// </summary>
    public class DialogNumeric : DialogBase
    {
        private readonly TextBox mTextBox = new TextBox();
        private readonly Label mUnitLabel = new Label { AutoSize = true };
        private readonly string mMinValue;
        private readonly string mMaxValue;
        private readonly string mStepSize;
        private readonly string mUnit;

        public DialogNumeric(string header, string currentValue, string minValue, string maxValue, string stepSize, string unit,
            bool showMultipliersAccordingToUnit = false, bool showUnitCheckbox = false, bool showSecundaryValueTextbox = false,
            bool showSecundaryValueCheckbox = false, bool showMultipliersCheckbox = false)
        {
            Text = header;
            mMinValue = minValue;
            mMaxValue = maxValue;
            mStepSize = stepSize;
            mUnit = unit ?? string.Empty;
            mTextBox.Text = currentValue;
            mUnitLabel.Text = mUnit;
            AddRows(null, new Label { AutoSize = true, Text = string.Format("{0}: {1} {2}", LanguageResources.GetString("CurrentValue"), currentValue, mUnit) },
                null, new Label { AutoSize = true, Text = string.Format("{0} {1} .. {2}, {3} {4}", LanguageResources.GetString("Range"), minValue, maxValue, LanguageResources.GetString("Step"), stepSize) },
                LanguageResources.GetString("NewValue"), mTextBox,
                null, mUnitLabel);
            mUnitLabel.Visible = mUnit.Length > 0;
        }

        public bool ValidateStepSize { get; set; }

        public string NewValue
        {
            get { return mTextBox.Text.Trim(); }
        }

        /// <summary>
        /// Checks value against the range and the step; errorText is set when it is refused,
        /// warningText when it is off the step grid but accepted.
        /// </summary>
        public bool Verify(ref string value, ref string errorText, ref string warningText)
        {
            errorText = string.Empty;
            warningText = string.Empty;
            double number;
            if (!TryParse(value, out number))
            {
                errorText = string.Format(LanguageResources.CultureInformation, "{0}: {1}", LanguageResources.GetString("InvalidValue"), value);
                return false;
            }

            double min, max, step;
            bool hasMin = TryParse(mMinValue, out min);
            bool hasMax = TryParse(mMaxValue, out max);
            if ((hasMin && number < min) || (hasMax && number > max))
            {
                errorText = string.Format(LanguageResources.CultureInformation, "{0}: {1} .. {2}", LanguageResources.GetString("ValueOutOfRange"), mMinValue, mMaxValue);
                return false;
            }

            if (TryParse(mStepSize, out step) && step > 0)
            {
                double steps = (number - (hasMin ? min : 0)) / step;
                if (Math.Abs(steps - Math.Round(steps)) > 1e-6)
                {
                    string text = string.Format(LanguageResources.CultureInformation, "{0}: {1}", LanguageResources.GetString("ValueIsNotAMultipleOfTheStep"), mStepSize);
                    if (ValidateStepSize)
                    {
                        errorText = text;
                        return false;
                    }
                    warningText = text;
                }
            }

            value = value.Trim();
            return true;
        }

        protected override void OnOk()
        {
            string value = NewValue;
            string errorText = string.Empty;
            string warningText = string.Empty;
            if (!Verify(ref value, ref errorText, ref warningText))
            {
                ShowError(errorText);
                return;
            }
            base.OnOk();
        }

        private static bool TryParse(string text, out double number)
        {
            number = 0;
            return !string.IsNullOrEmpty(text) && double.TryParse(text.Trim().Replace(',', '.'), NumberStyles.Float, CultureInfo.InvariantCulture, out number);
        }
    }
}
