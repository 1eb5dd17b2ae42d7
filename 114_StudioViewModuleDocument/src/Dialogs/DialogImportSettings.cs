using System.Windows.Forms;
using Melrovex.Globalization;

namespace Studio.View.Module.Document.Dialogs
{
    /// <summary>
    /// Chooses the format a settings file is imported from: Excel or XML.
    /// </summary>
    public class DialogImportSettings : DialogBase
    {
        private readonly RadioButton mXlsRadio = new RadioButton { Text = "XLS", Checked = true, AutoSize = true };
        private readonly RadioButton mXmlRadio = new RadioButton { Text = "XML", AutoSize = true };

        public DialogImportSettings(string caption)
        {
            Text = caption;
            FlowLayoutPanel formats = new FlowLayoutPanel { FlowDirection = FlowDirection.TopDown, AutoSize = true };
            formats.Controls.AddRange(new Control[] { mXlsRadio, mXmlRadio });
            AddRows(LanguageResources.GetString("Format"), formats);
        }

        public bool IsXLSChecked { get { return mXlsRadio.Checked; } }
    }
}
