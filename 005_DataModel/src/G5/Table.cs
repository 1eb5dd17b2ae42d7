using System.Collections.Generic;

namespace DataModel.G5
{
    /// <summary>
    /// A table view of the parameter database: columns of cells (value binders), with each
    /// column's name and type (2 is a check box column).
    /// </summary>
    public class Table
    {
        public List<string> ColumnNames { get; } = new List<string>();

        public List<int> ColumnTypes { get; } = new List<int>();

        public List<List<ValueBinder>> Cells { get; } = new List<List<ValueBinder>>();

        /// <summary>
        /// [column, row]
        /// </summary>
        public bool[,] CellVisible { get; set; } = new bool[0, 0];
    }
}
