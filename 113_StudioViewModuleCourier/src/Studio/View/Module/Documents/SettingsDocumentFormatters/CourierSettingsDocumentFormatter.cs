/*
 * Turns one setting into display text for a grid cell, joining value and unit in a layout chosen
 * by data type, and writes cell addresses as two-digit hex pairs.
 */
using Studio.Data.Driver;


namespace Studio.View.Module.Documents.SettingsDocumentFormatters
{
    /// <summary>
    /// Mise en forme des données (d'UNE seule cellule)
    /// </summary>
    public class CourierSettingsDocumentFormatter : SettingsDocumentFormatter
    {
        public override string FormatCellValue(ISetting setting)
        {
            // An empty presentation gives an empty cell, and the unit is not shown.
            if (!string.IsNullOrEmpty(setting.ValuePresentation))
            {
                switch (setting.Type)
                {
                    case ISetting.tagDataType.ASCII_SEPARATOR_TIME:
                        return (setting.ValuePresentation + setting.Unit).TrimStart();

                    case ISetting.tagDataType.NUMERIC_SIGNED:      // type 5
                    case ISetting.tagDataType.TP_ENUM_REVERSE:     // type 6
                        return setting.ValuePresentation + " " + setting.Unit;
                    case ISetting.tagDataType.TACH_I_PERC:         // type 7
                    case ISetting.tagDataType.TACH_I_PRI_SEC:      // type 9
                        string result = string.Empty;
                        string tempValue = setting.ValuePresentation.Trim();
                        string tempUnit = setting.Unit.Trim();
                        char[] numbers = ("0123456789").ToCharArray();
                        // A trailing non-digit suffix moves next to the unit: "12A" with unit "%"
                        // gives "12 A%", and "12" gives "12 %".
                        int value = tempValue.LastIndexOfAny(numbers);

                        if (value == tempValue.Length - 1)
                            result = string.Format("{0} {1}", tempValue, tempUnit);
                        else
                            result = string.Format("{0} {1}{2}", tempValue.Substring(0, value + 1), tempValue.Substring(value + 1), tempUnit);
                        return result;

                    case ISetting.tagDataType.ASCII_MODIFY_PASSWORD:
                    case ISetting.tagDataType.ASCII_I_P4C:
                        return setting.ValuePresentation.Trim();

                    default:
                        return setting.ValuePresentation + setting.Unit;
                }
            }
            return string.Empty;
        }

        public override string FormatCellAddress(int col, int row)
        {
            // Column 10 and row 255 give "0A.FF".
            return string.Format("{0:X2}.{1:X2}", col, row);
        }
    }
}
