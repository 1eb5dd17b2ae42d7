using System;
using System.Globalization;
using System.Windows.Forms;
using Melrovex.Globalization;

namespace Studio.View.Module.Document.Dialogs
{
    /// <summary>
    /// Edits a date setting with a date picker; StringDate is the date as dd/MM/yyyy text. A
    /// current text that is no date starts the picker on today.
    /// </summary>
    public class DialogDate : DialogBase
    {
        protected DateTimePicker dateTimePicker = new DateTimePicker { Format = DateTimePickerFormat.Short };
        private const string DateFormat = "dd/MM/yyyy";

        public DialogDate(string header, string currentText)
        {
            Text = header;
            DateTime date;
            if (DateTime.TryParseExact(currentText, DateFormat, CultureInfo.InvariantCulture, DateTimeStyles.None, out date)
                && date >= dateTimePicker.MinDate && date <= dateTimePicker.MaxDate)
                dateTimePicker.Value = date;
            AddRows(null, new Label { AutoSize = true, Text = string.Format("{0}: {1}", LanguageResources.GetString("CurrentValue"), currentText) },
                LanguageResources.GetString("NewValue"), dateTimePicker);
        }

        public virtual string StringDate
        {
            get { return dateTimePicker.Value.ToString(DateFormat, CultureInfo.InvariantCulture); }
            set { dateTimePicker.Value = DateTime.ParseExact(value, DateFormat, CultureInfo.InvariantCulture); }
        }
    }
}
