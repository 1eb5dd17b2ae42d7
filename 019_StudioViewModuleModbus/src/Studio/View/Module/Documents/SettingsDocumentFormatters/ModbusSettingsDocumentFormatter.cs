/*
 * Formats cell addresses from the column alone as four-digit uppercase hex, ignoring the row.
 */
using Studio.View.Module.Document;


namespace Studio.View.Module.Documents.SettingsDocumentFormatters
{
	public class ModbusSettingsDocumentFormatter : SettingsDocumentFormatter
	{
		public override string FormatCellAddress(int col, int row)
		{
			// Column 255 yields "00FF".
			return string.Format(@"{0:X4}", col);
		}
	}
}
