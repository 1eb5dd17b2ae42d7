/*
 * Declares a contract that renders one driver setting as display text for a cell.
 */
using Studio.Data.Driver;

namespace Studio.View.Module.Document
{
    public interface ICellValueFormatter
    {
        string FormatCellValue(ISetting setting);
    }
}
