/*
 * Formats IEC 103 settings for the document grid, showing a value without its unit and addresses
 * as zero-padded column.row.
 */
using System;
using IEC103DotNetDriver.File.Iec103;
using Studio.Data.Driver;

namespace Studio.View.Module.Documents.SettingsDocumentFormatters
{
    public class IEC103SettingsDocumentFormatter : SettingsDocumentFormatter
    {
        #region Overrides

        /// <summary>
        /// Joins the value with its unit and adds "~" when a double-point logic setting's first
        /// operator is NOT. It then cuts the text at the last occurrence of the unit, so "12.5"
        /// with unit "A" gives "12.5A", then "12.5". An empty value gives an empty string, or "~"
        /// under NOT.
        /// </summary>
        public override string FormatCellValue(ISetting setting)
        {
        string Name = setting.ValuePresentation;

        string strUnit = setting.Unit;

        string strName = !string.IsNullOrEmpty(Name) ? Name + strUnit : string.Empty;

        IEC103DotNetDriver.File.Iec103.TypedSettings.Iec103DpLogicSetting setting1TypeDPLogicSetting = setting as IEC103DotNetDriver.File.Iec103.TypedSettings.Iec103DpLogicSetting;
            if ((setting1TypeDPLogicSetting != null) && setting1TypeDPLogicSetting.ValueByLogicItemList.Count > 0 && setting1TypeDPLogicSetting.ValueByLogicItemList[0].Operator == LogicOperators.NOT)
            {
                strName = "~" + strName;
            }

            // With a blank unit there is nothing to remove. A null unit counts as blank.
            if (strUnit == null || string.IsNullOrEmpty(strUnit.Trim()))
            {
                return strName.Trim();
            }

            int iPosition = strName.LastIndexOf(strUnit);
            return iPosition >= 0 ? strName.Substring(0, iPosition).Trim() : strName.Trim();
        }

        public override string FormatCellAddress(int col, int row)
        {
            // Column 7, row 12 gives "007.012"; numbers above 999 keep all their digits.
            return String.Format("{0:D3}.{1:D3}", col, row);
        }

        #endregion
    }
}
