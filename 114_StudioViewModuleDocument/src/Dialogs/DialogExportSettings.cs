using System.Windows.Forms;
using Melrovex.Globalization;

namespace Studio.View.Module.Document.Dialogs
{
    /// <summary>
    /// Chooses the export format of a settings file (CSV, text table, Excel, XRIO or XML) and
    /// whether hidden and read-only settings go along and numbers are written in hexadecimal.
    /// </summary>
    public class DialogExportSettings : DialogBase
    {
        private readonly RadioButton mCsvRadio = new RadioButton { Text = "CSV", Checked = true, AutoSize = true };
        private readonly RadioButton mTextRadio = new RadioButton { AutoSize = true };
        private readonly RadioButton mXlsRadio = new RadioButton { Text = "XLS", AutoSize = true };
        private readonly RadioButton mXrioRadio = new RadioButton { Text = "XRIO", AutoSize = true };
        private readonly RadioButton mXmlRadio = new RadioButton { Text = "XML", AutoSize = true };
        private readonly CheckBox mHiddenCheck = new CheckBox { AutoSize = true };
        private readonly CheckBox mReadOnlyCheck = new CheckBox { AutoSize = true, Checked = true };
        private readonly CheckBox mHexCheck = new CheckBox { AutoSize = true };

        public DialogExportSettings(string caption)
        {
            Text = caption;
            ClientSize = new System.Drawing.Size(360, 300);
            mTextRadio.Text = LanguageResources.GetString("Text");
            mHiddenCheck.Text = LanguageResources.GetString("ExportHiddenSettings");
            mReadOnlyCheck.Text = LanguageResources.GetString("ExportReadOnlySettings");
            mHexCheck.Text = LanguageResources.GetString("HexadecimalFormat");
            FlowLayoutPanel formats = new FlowLayoutPanel { FlowDirection = FlowDirection.TopDown, AutoSize = true };
            formats.Controls.AddRange(new Control[] { mCsvRadio, mTextRadio, mXlsRadio, mXrioRadio, mXmlRadio });
            AddRows(LanguageResources.GetString("Format"), formats, null, mHiddenCheck, null, mReadOnlyCheck, null, mHexCheck);
        }

        public bool IsCSVChecked { get { return mCsvRadio.Checked; } }

        public bool IsTextChecked { get { return mTextRadio.Checked; } }

        public bool IsXLSChecked { get { return mXlsRadio.Checked; } }

        public bool IsXRIOChecked { get { return mXrioRadio.Checked; } }

        public bool IsXMLChecked { get { return mXmlRadio.Checked; } }

        public bool ExportHidden { get { return mHiddenCheck.Checked; } }

        public bool ExportReadOnly { get { return mReadOnlyCheck.Checked; } }

        public bool ExportHexadecimalFormat { get { return mHexCheck.Checked; } }
    }
}
