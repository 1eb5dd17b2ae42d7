/*
 * Declares a contract that turns a column and row index into one address string.
 */
namespace Studio.View.Module.Document
{
    public interface ICellAddressFormatter
    {
        string FormatCellAddress(int col, int row);
    }
}
