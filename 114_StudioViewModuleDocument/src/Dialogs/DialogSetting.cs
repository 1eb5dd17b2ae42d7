using System.Collections.Generic;
using System.Globalization;
using System.Windows.Forms;
using Melrovex.Globalization;

namespace Studio.View.Module.Document.Dialogs
{
    /// <summary>
    /// Chooses one entry of an indexed setting. The current value is either the entry's index or
    /// its text, and NewSetting gives the choice back in the same form; NewSettingGlobal is always
    /// the index. A minimum and maximum limit the indexes that may be chosen.
    /// </summary>
    public class DialogSetting : DialogBase
    {
        private readonly ComboBox mComboBox = new ComboBox { DropDownStyle = ComboBoxStyle.DropDownList };
        private readonly IList<string> mIndexStrings;
        private readonly string mMinValue;
        private readonly string mMaxValue;
        private readonly bool mValueIsIndex;

        public DialogSetting(string header, string currentValue, IList<string> indexStrings)
            : this(header, currentValue, indexStrings, null, null, null)
        {
        }

        public DialogSetting(string header, string currentValue, int currentIndex, IList<string> indexStrings)
            : this(header, currentIndex.ToString(CultureInfo.InvariantCulture), indexStrings, null, null, null)
        {
        }

        public DialogSetting(string header, string currentValue, IList<string> indexStrings, string minValue, string maxValue, string stepSize)
        {
            Text = header;
            mIndexStrings = indexStrings ?? new List<string>();
            mMinValue = minValue;
            mMaxValue = maxValue;
            int index;
            mValueIsIndex = TryGetIndex(currentValue, out index) && currentValue.Trim() == index.ToString(CultureInfo.InvariantCulture);
            foreach (string entry in mIndexStrings)
                mComboBox.Items.Add(entry);
            if (index >= 0 && index < mComboBox.Items.Count)
                mComboBox.SelectedIndex = index;
            AddRows(null, new Label { AutoSize = true, Text = string.Format("{0}: {1}", LanguageResources.GetString("CurrentValue"), index >= 0 && index < mIndexStrings.Count ? mIndexStrings[index] : currentValue) },
                LanguageResources.GetString("NewValue"), mComboBox);
        }

        public string NewSetting
        {
            get
            {
                if (mComboBox.SelectedIndex < 0)
                    return string.Empty;
                return mValueIsIndex ? NewSettingGlobal : mIndexStrings[mComboBox.SelectedIndex];
            }
        }

        public string NewSettingGlobal
        {
            get { return mComboBox.SelectedIndex.ToString(CultureInfo.InvariantCulture); }
        }

        /// <summary>
        /// Checks that value names an entry (by index or text) inside the allowed index range.
        /// </summary>
        public bool Verify(ref string value, ref string errorText)
        {
            int index;
            if (!TryGetIndex(value, out index))
            {
                errorText = string.Format(LanguageResources.CultureInformation, "{0}: {1}", LanguageResources.GetString("InvalidValue"), value);
                return false;
            }

            int min, max;
            if ((int.TryParse(mMinValue, NumberStyles.Integer, CultureInfo.InvariantCulture, out min) && index < min)
                || (int.TryParse(mMaxValue, NumberStyles.Integer, CultureInfo.InvariantCulture, out max) && index > max))
            {
                errorText = string.Format(LanguageResources.CultureInformation, "{0}: {1} .. {2}", LanguageResources.GetString("ValueOutOfRange"), mMinValue, mMaxValue);
                return false;
            }

            errorText = string.Empty;
            return true;
        }

        protected override void OnOk()
        {
            string value = NewSettingGlobal;
            string errorText = string.Empty;
            if (!Verify(ref value, ref errorText))
            {
                ShowError(errorText);
                return;
            }
            base.OnOk();
        }

        private bool TryGetIndex(string value, out int index)
        {
            index = -1;
            if (value == null)
                return false;
            if (int.TryParse(value.Trim(), NumberStyles.Integer, CultureInfo.InvariantCulture, out index))
                return index >= 0 && index < mIndexStrings.Count;
            index = mIndexStrings.IndexOf(value);
            return index >= 0;
        }
    }
}
