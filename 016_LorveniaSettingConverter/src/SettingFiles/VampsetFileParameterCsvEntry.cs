/*
 * Builds one semicolon-separated row of group, parameter, label and description, where Label and
 * Desc can each gather several pieces. GetHeaders returns the header row in the same column order
 * as ToString.
 */
namespace Lorvenia.SettingConverter.SettingFiles
{
    public class VampsetFileParameterCsvEntry
    {
        private const string Separator = ";";
        /// <summary>
        /// Placed between pieces gathered by AddLabel and AddDesc.
        /// </summary>
        private const string ItemSeparator = "  /  ";

        public string Group { get; }
        public string Parameter { get; }
        public string Label { get; protected set; }
        public string Desc { get; protected set; }

        public VampsetFileParameterCsvEntry(string groupName, string parameterName)
        {
            Group = groupName;
            Parameter = parameterName;
            Label = string.Empty;
            Desc = string.Empty;
        }

        public static string GetHeaders()
        {
            return string.Join(";", new[] { "Group", "Parameter", "Label", "Desc" });
        }

        /// <summary>
        /// The separator is added only once Label is non-empty. AddLabel("Open") then
        /// AddLabel("Close") gives "Open  /  Close", and an empty first label adds no separator.
        /// AddDesc works the same way.
        /// </summary>
        public void AddLabel(string label)
        {
            if (!string.IsNullOrEmpty(Label))
            {
                Label += ItemSeparator;
            }

            Label += label;
        }

        public void AddDesc(string desc)
        {
            if (!string.IsNullOrEmpty(Desc))
            {
                Desc += ItemSeparator;
            }

            Desc += desc;
        }

        /// <summary>
        /// Group "G", Parameter "P", Label "Open" and an empty Desc give "G;P;Open;".
        /// </summary>
        public override string ToString()
        {
            return string.Join(";", new[] { this.Group, this.Parameter, this.Label, this.Desc });
        }
    }
}
