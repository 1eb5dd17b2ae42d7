using System;
using System.Windows.Forms;
using Melrovex.Globalization;
using Studio.View.Module.Document.Dialogs;

namespace Studio.View.Module.Document
{
    /// <summary>
    /// Edits the log file options of a readout document: the file (or the device's measurement
    /// folder), time format, layout, values with or without unit, and rows per block. isChanged
    /// tells whether OK changed any of them.
    /// </summary>
    public class LogFileProperties : DialogBase
    {
        private readonly LogFileConfiguration mConfiguration;
        private readonly TextBox mPathTextBox = new TextBox();
        private readonly CheckBox mMeasFolderCheck = new CheckBox { AutoSize = true };
        private readonly ComboBox mTimeFormatCombo = new ComboBox { DropDownStyle = ComboBoxStyle.DropDownList };
        private readonly ComboBox mOutputFormatCombo = new ComboBox { DropDownStyle = ComboBoxStyle.DropDownList };
        private readonly ComboBox mOutputValueCombo = new ComboBox { DropDownStyle = ComboBoxStyle.DropDownList };
        private readonly NumericUpDown mRowsUpDown = new NumericUpDown { Minimum = 0, Maximum = 100000 };

        public bool isChanged;

        public LogFileProperties(IWin32Window owner, LogFileConfiguration configuration)
        {
            mConfiguration = configuration;
            Text = LanguageResources.GetString("LogFile");
            ClientSize = new System.Drawing.Size(420, 240);
            mMeasFolderCheck.Text = LanguageResources.GetString("LogToMeasurementsFolder");
            foreach (TimeFormats format in Enum.GetValues(typeof(TimeFormats)))
                mTimeFormatCombo.Items.Add(LogFileDetailsHelper.TimeFormats2String(format));
            mOutputFormatCombo.Items.AddRange(Enum.GetNames(typeof(OutputFormat)));
            mOutputValueCombo.Items.AddRange(Enum.GetNames(typeof(OutputValue)));

            mPathTextBox.Text = configuration.LogFilePath;
            mMeasFolderCheck.Checked = configuration.IsLogToMeasFolder;
            mTimeFormatCombo.SelectedIndex = (int)configuration.TimeFormat;
            mOutputFormatCombo.SelectedIndex = (int)configuration.OutputFormat;
            mOutputValueCombo.SelectedIndex = (int)configuration.OutputValue;
            mRowsUpDown.Value = Math.Max(0, configuration.ProtocolRows);

            AddRows(LanguageResources.GetString("File"), mPathTextBox, null, mMeasFolderCheck,
                LanguageResources.GetString("TimeFormat"), mTimeFormatCombo,
                LanguageResources.GetString("Format"), mOutputFormatCombo,
                LanguageResources.GetString("Value"), mOutputValueCombo,
                LanguageResources.GetString("Rows"), mRowsUpDown);
        }

        protected override void OnOk()
        {
            TimeFormats timeFormat = (TimeFormats)mTimeFormatCombo.SelectedIndex;
            OutputFormat outputFormat = (OutputFormat)mOutputFormatCombo.SelectedIndex;
            OutputValue outputValue = (OutputValue)mOutputValueCombo.SelectedIndex;
            int rows = (int)mRowsUpDown.Value;

            isChanged = mConfiguration.LogFilePath != mPathTextBox.Text || mConfiguration.IsLogToMeasFolder != mMeasFolderCheck.Checked
                || mConfiguration.TimeFormat != timeFormat || mConfiguration.OutputFormat != outputFormat
                || mConfiguration.OutputValue != outputValue || mConfiguration.ProtocolRows != rows;

            mConfiguration.LogFilePath = mPathTextBox.Text;
            mConfiguration.IsLogToMeasFolder = mMeasFolderCheck.Checked;
            mConfiguration.TimeFormat = timeFormat;
            mConfiguration.OutputFormat = outputFormat;
            mConfiguration.OutputValue = outputValue;
            mConfiguration.ProtocolRows = rows;
            base.OnOk();
        }
    }
}
