namespace Studio.View.Module.Documents.SettingsDocumentFormatters
{
    using Studio.Data.Driver;
    using Studio.View.Module.Document;

    /// <summary>
    /// Default implementation of format values
    /// </summary>
    public class SettingsDocumentFormatter : ICellAddressFormatter, ICellValueFormatter
    {
        /// <summary>
        /// Format cell address
        /// </summary>
        /// <param name="col"></param>
        /// <param name="row"></param>
        /// <returns></returns>
        public virtual string FormatCellAddress( int col, int row )
        {
            // Column and row as two-digit hex, joined with no separator. Example: column 10 and
            // row 3 give "0A03". Values above 255 give more digits, so the length is not fixed.
            return string.Format( "{0:X2}{1:X2}", col, row );
        }

        /// <summary>
        /// Format setting value
        /// </summary>
        /// <param name="setting"></param>
        /// <returns></returns>
        public virtual string FormatCellValue( ISetting setting )
        {
            // Value and unit are joined with no space.
            return string.Format( "{0}{1}", setting.ValuePresentation, setting.Unit );   
        }
    }
}
