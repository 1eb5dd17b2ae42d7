using System.Windows.Forms;
using Melrovex.Globalization;

namespace Studio.View.Module.Document.Dialogs
{
    /// <summary>
    /// Edits a text setting: at most MaxLength characters, for Courier settings only the printable
    /// ASCII characters between MinChar and MaxChar; a padded string is filled with the padding
    /// character up to MaxLength.
    /// </summary>
    public class DialogString : DialogBase
    {
        private readonly Label mCurrentLabel = new Label { AutoSize = true };
        private readonly Label mHintLabel = new Label { AutoSize = true };
        private readonly TextBox mTextBox = new TextBox();
        private readonly string mCurrentValue;
        private readonly char mPaddingChar;
        private readonly bool mPadded;
        private string mCurrentValueLabelKey = "CurrentValue";
        private string mNewValueLabelKey = "NewValue";

        public DialogString(string header, string currentValue)
            : this(header, currentValue, 0)
        {
        }

        public DialogString(string header, string currentValue, int maxLength)
            : this(header, currentValue, maxLength, ' ', false)
        {
        }

        public DialogString(string header, string currentValue, int maxLength, char paddingChar, bool padded)
        {
            Text = header;
            mCurrentValue = currentValue ?? string.Empty;
            MaxLength = maxLength;
            mPaddingChar = paddingChar;
            mPadded = padded;
            MinChar = ' ';
            MaxChar = '~';
            mTextBox.Text = padded ? mCurrentValue.TrimEnd(paddingChar) : mCurrentValue;
            if (maxLength > 0)
                mTextBox.MaxLength = maxLength;
            AddRows(null, mHintLabel, null, mCurrentLabel, LanguageResources.GetString(mNewValueLabelKey), mTextBox);
            UpdateLabels();
        }

        public int MaxLength { get; private set; }

        public bool LimitCharsToCourierChars { get; set; }

        public char MinChar { get; set; }

        public char MaxChar { get; set; }

        public string HintLabelKey
        {
            get { return mHintLabel.Text; }
            set { mHintLabel.Text = value; }
        }

        public string CurrentValueLabelKey
        {
            get { return mCurrentValueLabelKey; }
            set
            {
                mCurrentValueLabelKey = value;
                UpdateLabels();
            }
        }

        public string NewValueLabelKey
        {
            get { return mNewValueLabelKey; }
            set { mNewValueLabelKey = value; }
        }

        public string NewString
        {
            get { return mTextBox.Text; }
        }

        public string NewStringPadded
        {
            get { return MaxLength > 0 ? mTextBox.Text.PadRight(MaxLength, mPaddingChar) : mTextBox.Text; }
        }

        /// <summary>
        /// Checks value against the length and character limits; on failure errorText tells why.
        /// </summary>
        public bool Verify(ref string value, ref string errorText)
        {
            value = value ?? string.Empty;
            if (MaxLength > 0 && value.Length > MaxLength)
            {
                errorText = string.Format(LanguageResources.CultureInformation, "{0}: {1}", LanguageResources.GetString("TheTextIsTooLong"), MaxLength);
                return false;
            }

            if (LimitCharsToCourierChars)
            {
                foreach (char c in value)
                {
                    if (c < MinChar || c > MaxChar)
                    {
                        errorText = string.Format(LanguageResources.CultureInformation, "{0}: '{1}'", LanguageResources.GetString("InvalidCharacter"), c);
                        return false;
                    }
                }
            }

            errorText = string.Empty;
            return true;
        }

        protected override void OnOk()
        {
            string value = mTextBox.Text;
            string errorText = string.Empty;
            if (!Verify(ref value, ref errorText))
            {
                ShowError(errorText);
                return;
            }
            base.OnOk();
        }

        private void UpdateLabels()
        {
            mCurrentLabel.Text = string.Format("{0}: {1}", LanguageResources.GetString(mCurrentValueLabelKey), mCurrentValue);
        }
    }
}
