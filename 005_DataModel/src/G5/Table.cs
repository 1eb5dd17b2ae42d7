using System.Collections.Generic;

namespace DataModel.G5
{
    /// <summary>
    /// A table view of the parameter database: its rows are parameters.
    /// </summary>
    public class Table
    {
        public List<Parameter> Rows { get; } = new List<Parameter>();
    }
}
