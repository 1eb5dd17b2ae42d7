using System.IO;
using System.Windows.Forms;

namespace IEC61850_IED_Configurator
{
    /// <summary>
    /// Writes the summary of a device template (model, file, and the first IED's name, type,
    /// description, configuration revision and logical devices) into a rich text box.
    /// </summary>
    public class cTemplateSummaryGenerator
    {
        private readonly RichTextBox m_Box;

        public cTemplateSummaryGenerator(RichTextBox Box)
        {
            m_Box = Box;
        }

        public void GenerateEmpty(string Message)
        {
            m_Box.Clear();
            m_Box.AppendText(Message);
        }

        /// <summary>
        /// With FullPath the whole template path is shown, else its file name.
        /// </summary>
        public void Generate(string Model, string TemplateFilename, bool FullPath)
        {
            m_Box.Clear();
            SCLLib.cSCL scl = new SCLLib.cSCL(TemplateFilename);
            SCLLib.cIEDIdentification[] summary = scl.GenerateIEDSummary();
            AppendLine("Model", Model);
            AppendLine("File", FullPath ? TemplateFilename : Path.GetFileName(TemplateFilename));
            if (summary == null || summary.Length == 0)
                return;
            AppendLine("IED", summary[0].IEDName);
            AppendLine("Type", summary[0].IEDType);
            AppendLine("Description", summary[0].IEDDescription);
            AppendLine("Config version", summary[0].ConfigRev);
        }

        private void AppendLine(string Caption, string Value)
        {
            m_Box.SelectionFont = new System.Drawing.Font(m_Box.Font, System.Drawing.FontStyle.Bold);
            m_Box.AppendText(Caption + ": ");
            m_Box.SelectionFont = m_Box.Font;
            m_Box.AppendText((Value ?? string.Empty) + "\n");
        }
    }
}
