using System;
using System.Drawing;
using System.Windows.Forms;
using Melrovex.Globalization;

namespace Studio.View.Module.Courier.Dialogs
{
    /// <summary>
    /// Asks which events to extract from the device: a number of records (from the latest or from
    /// the oldest one), or the records between two dates within the device's oldest and latest
    /// event.
    /// </summary>
    public class DialogExtractEvents : Form
    {
        private RadioButton mRadioButtonByNumber;
        private RadioButton mRadioButtonByDate;
        private NumericUpDown mNumericUpDownNumber;
        private CheckBox mCheckBoxStartWithLatest;
        private DateTimePicker mDateTimePickerFrom;
        private DateTimePicker mDateTimePickerTo;
        private Label mLabelCount;
        private Label mLabelFrom;
        private Label mLabelTo;
        private Button mButtonOK;
        private Button mButtonCancel;

        public DialogExtractEvents(int eventsCount, DateTime oldestEventDate, DateTime latestEventDate, bool filterByNumber, bool startWithLatest)
        {
            InitializeComponent();

            mNumericUpDownNumber.Minimum = eventsCount > 0 ? 1 : 0;
            mNumericUpDownNumber.Maximum = Math.Max(eventsCount, 0);
            mNumericUpDownNumber.Value = mNumericUpDownNumber.Maximum;
            mCheckBoxStartWithLatest.Checked = startWithLatest;

            // The pickers keep the device's range, so no date outside the stored events is chosen.
            DateTime from = oldestEventDate <= latestEventDate ? oldestEventDate : latestEventDate;
            DateTime to = oldestEventDate <= latestEventDate ? latestEventDate : oldestEventDate;
            foreach (DateTimePicker picker in new[] { mDateTimePickerFrom, mDateTimePickerTo })
            {
                picker.MinDate = from > DateTimePicker.MinimumDateTime ? from : DateTimePicker.MinimumDateTime;
                picker.MaxDate = to < DateTimePicker.MaximumDateTime ? to : DateTimePicker.MaximumDateTime;
            }
            mDateTimePickerFrom.Value = mDateTimePickerFrom.MinDate;
            mDateTimePickerTo.Value = mDateTimePickerTo.MaxDate;

            mRadioButtonByNumber.Checked = filterByNumber;
            mRadioButtonByDate.Checked = !filterByNumber;
            UpdateEnabled();

            Text = LanguageResources.GetString("ExtractEvents");
            mRadioButtonByNumber.Text = LanguageResources.GetString("NumberOfRecords");
            mRadioButtonByDate.Text = LanguageResources.GetString("DateRange");
            mCheckBoxStartWithLatest.Text = LanguageResources.GetString("StartWithLatest");
            mLabelCount.Text = string.Format("{0}: {1}", LanguageResources.GetString("EventsCount"), eventsCount);
            mLabelFrom.Text = LanguageResources.GetString("From");
            mLabelTo.Text = LanguageResources.GetString("To");
            mButtonOK.Text = LanguageResources.GetString("OK");
            mButtonCancel.Text = LanguageResources.GetString("Cancel");
        }

        public bool FilterByNumber
        {
            get { return mRadioButtonByNumber.Checked; }
        }

        public bool StartWithLatest
        {
            get { return mCheckBoxStartWithLatest.Checked; }
        }

        public int NumberOfRecords
        {
            get { return (int)mNumericUpDownNumber.Value; }
        }

        public DateTime DateFrom
        {
            get { return mDateTimePickerFrom.Value; }
        }

        public DateTime DateTo
        {
            get { return mDateTimePickerTo.Value; }
        }

        private void UpdateEnabled()
        {
            mNumericUpDownNumber.Enabled = mCheckBoxStartWithLatest.Enabled = mRadioButtonByNumber.Checked;
            mDateTimePickerFrom.Enabled = mDateTimePickerTo.Enabled = mRadioButtonByDate.Checked;
            mButtonOK.Enabled = mRadioButtonByNumber.Checked ? NumberOfRecords > 0 : DateFrom <= DateTo;
        }

        private void InitializeComponent()
        {
            mLabelCount = new Label { Location = new Point(12, 12), AutoSize = true };
            mRadioButtonByNumber = new RadioButton { Name = "mRadioButtonByNumber", Location = new Point(12, 40), AutoSize = true };
            mNumericUpDownNumber = new NumericUpDown { Name = "mNumericUpDownNumber", Location = new Point(32, 66), Width = 100 };
            mCheckBoxStartWithLatest = new CheckBox { Name = "mCheckBoxStartWithLatest", Location = new Point(150, 66), AutoSize = true };
            mRadioButtonByDate = new RadioButton { Name = "mRadioButtonByDate", Location = new Point(12, 100), AutoSize = true };
            mLabelFrom = new Label { Location = new Point(32, 130), AutoSize = true };
            mDateTimePickerFrom = new DateTimePicker { Name = "mDateTimePickerFrom", Location = new Point(100, 126), Width = 200, Format = DateTimePickerFormat.Custom, CustomFormat = "dd/MM/yyyy HH:mm:ss" };
            mLabelTo = new Label { Location = new Point(32, 160), AutoSize = true };
            mDateTimePickerTo = new DateTimePicker { Name = "mDateTimePickerTo", Location = new Point(100, 156), Width = 200, Format = DateTimePickerFormat.Custom, CustomFormat = "dd/MM/yyyy HH:mm:ss" };
            mButtonOK = new Button { Name = "mButtonOK", Location = new Point(144, 196), Size = new Size(75, 23), DialogResult = DialogResult.OK };
            mButtonCancel = new Button { Name = "mButtonCancel", Location = new Point(225, 196), Size = new Size(75, 23), DialogResult = DialogResult.Cancel };

            mRadioButtonByNumber.CheckedChanged += (s, e) => UpdateEnabled();
            mRadioButtonByDate.CheckedChanged += (s, e) => UpdateEnabled();
            mNumericUpDownNumber.ValueChanged += (s, e) => UpdateEnabled();
            mDateTimePickerFrom.ValueChanged += (s, e) => UpdateEnabled();
            mDateTimePickerTo.ValueChanged += (s, e) => UpdateEnabled();

            Controls.AddRange(new Control[] { mLabelCount, mRadioButtonByNumber, mNumericUpDownNumber, mCheckBoxStartWithLatest,
                mRadioButtonByDate, mLabelFrom, mDateTimePickerFrom, mLabelTo, mDateTimePickerTo, mButtonOK, mButtonCancel });
            AcceptButton = mButtonOK;
            CancelButton = mButtonCancel;
            ClientSize = new Size(316, 232);
            FormBorderStyle = FormBorderStyle.FixedDialog;
            MaximizeBox = false;
            MinimizeBox = false;
            ShowInTaskbar = false;
            StartPosition = FormStartPosition.CenterParent;
        }
    }
}
