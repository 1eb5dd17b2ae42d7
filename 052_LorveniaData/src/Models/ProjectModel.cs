using System.Xml.Serialization;

namespace Lorvenia.Data.Models
{
    /// <summary>
    /// A conversion project as saved: its name, the input, P3/P5 default and template files, the
    /// output and report files, and whether the template is a custom one.
    /// </summary>
    public class ProjectModel
    {
        public string ProjectName { get; set; }

        public string SettingFilePath { get; set; }

        public string DefaultP5FilePath { get; set; }

        public string TemplateFilePath { get; set; }

        public string CustomTemplateFilePath { get; set; }

        public string OutputFilePath { get; set; }

        public string ReportFilePath { get; set; }

        public bool IsCustom { get; set; }

        public bool Existing { get; set; }

        /// <summary>
        /// The number of file paths the project holds, reachable by index.
        /// </summary>
        [XmlIgnore]
        public int PropertiesPathsCount => 6;

        /// <summary>
        /// The file paths in order: input, default, template, custom template, output, report.
        /// </summary>
        [XmlIgnore]
        public string this[int index]
        {
            get
            {
                switch (index)
                {
                    case 0: return SettingFilePath;
                    case 1: return DefaultP5FilePath;
                    case 2: return TemplateFilePath;
                    case 3: return CustomTemplateFilePath;
                    case 4: return OutputFilePath;
                    default: return ReportFilePath;
                }
            }
            set
            {
                switch (index)
                {
                    case 0: SettingFilePath = value; break;
                    case 1: DefaultP5FilePath = value; break;
                    case 2: TemplateFilePath = value; break;
                    case 3: CustomTemplateFilePath = value; break;
                    case 4: OutputFilePath = value; break;
                    default: ReportFilePath = value; break;
                }
            }
        }
    }
}
