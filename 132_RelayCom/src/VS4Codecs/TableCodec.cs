using System.Collections.Generic;
using System.Linq;
using DataModel.G5;
using RelayCom.VepsetStack;

namespace RelayCom.VS4Codecs
{
    /// <summary>
    /// Decodes table views: each value item from startIndex on is a column, its values the rows.
    /// </summary>
    public static class TableCodec
    {
        /// <summary>
        /// endIndex is the index of the last item read.
        /// </summary>
        public static Table ParseARCTable(List<DBItem> items, int startIndex, out int endIndex)
        {
            var table = new Table();
            var columns = new List<DBItem>();
            endIndex = startIndex;
            for (int i = startIndex; i < items.Count; i++)
            {
                var item = items[i];
                if (item == null || item.IsLiteral || item.Type == DBItem.ItemType.group)
                {
                    continue;
                }

                columns.Add(item);
                endIndex = i;
            }

            int rows = columns.Count == 0 ? 0 : columns.Max(c => c.Parameter.Length);
            table.CellVisible = new bool[columns.Count, rows];
            for (int c = 0; c < columns.Count; c++)
            {
                var parameter = columns[c].Parameter;
                table.ColumnNames.Add(parameter.TranslatedDescription ?? parameter.ItemName);
                table.ColumnTypes.Add(parameter.IsBoolean ? 2 : 1);
                table.Cells.Add(Enumerable.Range(0, parameter.Length).Select(r => new ValueBinder(parameter, r)).ToList());
                for (int r = 0; r < rows; r++)
                {
                    table.CellVisible[c, r] = r < parameter.Length;
                }
            }

            return table;
        }
    }
}
