using System;
using System.Globalization;
using System.Windows.Forms;
using Melrovex.Globalization;

namespace Studio.View.Module.Document.Dialogs
{
    /// <summary>
    /// Edits a time-of-day setting; StringTime is the time as HH:mm:ss text. A current text that is
    /// no time starts at midnight.
    /// </summary>
    public class DialogTime : DialogBase
    {
        private readonly DateTimePicker mTimePicker = new DateTimePicker { Format = DateTimePickerFormat.Custom, CustomFormat = TimeFormat, ShowUpDown = true };
        private const string TimeFormat = "HH:mm:ss";

        public DialogTime(string header, string currentText)
        {
            Text = header;
            DateTime time;
            mTimePicker.Value = DateTime.TryParseExact(currentText, TimeFormat, CultureInfo.InvariantCulture, DateTimeStyles.None, out time)
                ? DateTime.Today.Add(time.TimeOfDay) : DateTime.Today;
            AddRows(null, new Label { AutoSize = true, Text = string.Format("{0}: {1}", LanguageResources.GetString("CurrentValue"), currentText) },
                LanguageResources.GetString("NewValue"), mTimePicker);
        }

        public string StringTime
        {
            get { return mTimePicker.Value.ToString(TimeFormat, CultureInfo.InvariantCulture); }
        }
    }
}
