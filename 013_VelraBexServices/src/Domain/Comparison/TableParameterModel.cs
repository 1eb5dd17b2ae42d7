/*
 * Comparison model for a table parameter, holding its columns, a read-only flag and the left and
 * right enablement of each row.
 */
using System.Collections.Generic;

namespace VelraBex.Services.Domain.Comparison
{
    public class TableParameterModel : IParameterModel
    {
        public string Name { get; set; }
        public string Header { get; set; }
        public string ToolTip { get; set; }
        public int Count { get; set; }
        public IList<TableColumnModel> Columns { get; set; }
        public bool IsReadOnly { get; set; }
        public TableRowAccessibility[] RowAccessibilities { get; set; }

        public TableParameterModel(string name)
        {
            Name = name;
            Columns = new List<TableColumnModel>();
            // Count starts at -1, so a count of 0 can be told apart from one that was never
            // assigned.
            Count = -1;
        }
    }

    public class TableRowAccessibility
    {
        /// <summary>
        /// A row is enabled on both sides unless a caller sets otherwise.
        /// </summary>
        public bool LeftEnabled { get; set; } = true;
        public bool RightEnabled { get; set; } = true;
    }
}
