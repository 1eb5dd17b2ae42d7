/*
 * Profibus table parameter for a group, holding a name, a display name, column headers and entry
 * rows, with both lists starting empty.
 */
using System.Collections.Generic;

namespace VelraBex.Services.Domain.Comparison
{
    public class ProfibusParameterModel: IParameterModel
    {
        public ProfibusParameterModel(string name, string displayName)
        {
            Name = name;
            DisplayName = displayName;
            this.ColumnNames = new List<string>();
            this.Rows = new List<ProfibusEntryModel>();
        }

        public string Name { get; set; }
        public string DisplayName { get; set; }
        /// <summary>
        /// Column headers are kept apart from the value arrays of each row.
        /// </summary>
        public IList<string> ColumnNames { get; set; }
        public IList<ProfibusEntryModel> Rows { get; set; }
    }
}
