/*
 * Writes a device's exportable settings into a legacy .xls workbook. PrepareStructure must run
 * first: it creates the workbook, fills a protected "Relay" info sheet with header fields and a
 * legend, and names the second sheet "Settings". ExportSettingGroup walks each group and hands its
 * children to ExportSettingElement. ExportSingleSetting filters each setting by protocol and
 * appends one row per setting, with optional grouped sub-rows for its items. When a settings sheet
 * reaches the row limit, GetActualSettingsWorksheet adds another one. SaveFile autofits the
 * settings sheets, writes the file, and closes the workbook.
 */
using Studio.Data.Driver.File;
using Studio.Data.Model.Settings;
using System;
using System.Collections.Generic;
using Syncfusion.XlsIO;

using System.Drawing;

namespace Studio.Data.Facade.Settings.Export.Xls
{
    class XlsExporter : AbstractExporter
    {
        #region Parameters
        /// <summary>
        /// Password passed to Protect for the info sheet.
        /// </summary>
        private const string PROTECT_PASSWORD = "PROTECT PASSWORD";
        /// <summary>
        /// Rows per sheet in the Excel 97-2003 format; once a sheet's last row reaches this, output
        /// moves to a new sheet.
        /// </summary>
        private const int MAX_WORKSHEET = 65536;
        /// <summary>
        /// False places the outline summary row above its detail rows, so a setting's row sits
        /// above its grouped item rows.
        /// </summary>
        private const bool IS_SUMMARY_ROW_BELOW = false;
        /// <summary>
        /// Fill colour for the cells that hold setting values, set from fixed RGB values in the
        /// constructor; the legend on the info sheet explains what it marks.
        /// </summary>
        private readonly System.Drawing.Color settingValueCellColor;
        /// <summary>
        /// Word put before each Procedure index in the value-items string; the leading copy is
        /// stripped afterwards.
        /// </summary>
        private const string OR_SEPARATOR = "or";

        /// <summary>
        /// Created in PrepareStructure; every other method assumes it is already set.
        /// </summary>
        private IWorkbook workbook;
        #endregion

        #region Constructors
        public XlsExporter(ExporterProperties properties)
            : base(properties)
        {
            this.settingValueCellColor = Color.FromArgb(
                (int)(byte)198, (int)(byte)239,
                (int)(byte)206);
        }
        #endregion

        #region Protected AbstractExporter methods

        /// <summary>
        /// Returns false without creating anything if the process was cancelled. Otherwise it
        /// builds both fixed sheets, with labels in column A and values in column B.
        /// </summary>
        protected override bool PrepareStructure()
        {
            if (properties.SettingsFile.IsProccessCanceled())
            {
                return false;
            }

            // The code that follows uses worksheets 0 and 1, so the workbook must contain at least
            // two.
            workbook = ExcelUtils.CreateWorkbook(2);
            workbook.Version = ExcelVersion.Excel97to2003;

            IWorksheet infoWorksheet = this.workbook.Worksheets[0];
            // The whole info sheet is protected; the value cells unlocked below stay editable.
            infoWorksheet.Protect(PROTECT_PASSWORD, ExcelSheetProtection.All);
            infoWorksheet.Name = "Relay";
            infoWorksheet.Range[1, 1].Text = "%FileType:";
            infoWorksheet.Range[2, 1].Text = "%FormatVersion:";
            infoWorksheet.Range[3, 1].Text = "%RelayType:";
            infoWorksheet.Range[4, 1].Text = "%ModelNumber:";
            infoWorksheet.Range[5, 1].Text = "%Firmware:";
            infoWorksheet.Range[6, 1].Text = "%SerialNumber:";
            infoWorksheet.Range[7, 1].Text = "%IncludeReadOnly:";
            infoWorksheet.Range[8, 1].Text = "%IncludeHidden:";
            infoWorksheet.Range[9, 1].Text = "%HexadecimalFormat:";
            infoWorksheet.Range[10, 1].Text = "%FileComments:";
            infoWorksheet.AutofitColumn(1);

            infoWorksheet.Range[1, 2].Text = "XLS";
            infoWorksheet.Range[2, 2].Text = "1.1";
            infoWorksheet.Range[3, 2].Text = properties.DeviceRelayType;
            infoWorksheet.Range[4, 2].Text = properties.DeviceFullModel;
            // Model, firmware and serial cells (B4–B6) are unlocked; every other cell on the
            // protected sheet stays locked.
            infoWorksheet.Range[4, 2].CellStyle.Locked = false;
            infoWorksheet.Range[5, 2].Text = properties.DeviceSoftwareVersion;
            infoWorksheet.Range[5, 2].CellStyle.Locked = false;
            infoWorksheet.Range[6, 2].Text = properties.DeviceSerialNumber;
            infoWorksheet.Range[6, 2].CellStyle.Locked = false;
            // Boolean options are stored as 1 or 0 so they read back as numbers.
            infoWorksheet.Range[7, 2].Number = properties.ExportReadonly ? 1 : 0;
            infoWorksheet.Range[8, 2].Number = properties.ExportHidden ? 1 : 0;
            infoWorksheet.Range[9, 2].Number = properties.HexadecimalAddressFormat ? 1 : 0;
            // A null user description becomes an empty cell instead of a null text.
            infoWorksheet.Range[10, 2].Text = (properties.SettingsFile.UserHeaderDescription == null) ? String.Empty : properties.SettingsFile.UserHeaderDescription;
            infoWorksheet.AutofitColumn(2);

            // Legend starts at row 15, below the ten header rows.
            AddLegend(infoWorksheet, 15, 1);

            IWorksheet settingsWorksheet = this.workbook.Worksheets[1];
            settingsWorksheet.Name = "Settings";
            // New settings sheets created in GetActualSettingsWorksheet get the same outline
            // setting, so grouping looks the same on each one.
            settingsWorksheet.PageSetup.IsSummaryRowBelow = IS_SUMMARY_ROW_BELOW;

            return true;
        }

        /// <summary>
        /// No closing work is needed here; writing the file happens in SaveFile.
        /// </summary>
        protected override bool FinishStructure()
        {
            return true;
        }

        /// <summary>
        /// Writes the "Legend:" title, then on the next row a cell filled with the value colour
        /// and, beside it, the explanation in wrapped text. The row is autofitted so the wrapped
        /// explanation is fully visible.
        /// </summary>
        private void AddLegend(IWorksheet worksheet, int startingRow, int startingColumn)
        {
            worksheet.Range[startingRow, startingColumn].Text = "Legend:";
            // Setting value cell color
            IRange settingValueColorCell = worksheet.Range[startingRow + 1, startingColumn];
            this.ApplySettingValueStyle(settingValueColorCell);

            IRange settingValueTextCell = worksheet.Range[startingRow + 1, startingColumn + 1];
            settingValueTextCell.Text = "The cells that contain the settings values. Only those cells are taken into account in the settings import process.";
            settingValueTextCell.CellStyle.WrapText = true;
            worksheet.AutofitRow(startingRow + 1);
        }

        /// <summary>
        /// Returns false if saving throws; the error goes to ExceptionOnExport. The workbook and
        /// ExcelUtils are closed only after a successful save.
        /// </summary>
        protected override bool SaveFile()
        {
            // Starts at index 1 because the info sheet was already autofitted in PrepareStructure.
            for (int worksheetIndex = 1; worksheetIndex < workbook.Worksheets.Count; worksheetIndex++)
            {
                IWorksheet setWorksheet = workbook.Worksheets[worksheetIndex];
                for (int columnIndex = 1; columnIndex <= setWorksheet.Columns.Length; columnIndex++)
                {
                    try
                    {
                        setWorksheet.AutofitColumn(columnIndex);
                    }
                    catch (OverflowException) { }  // This exception thrown everytime with no reason, must avoid it
                }
            }

            try
            {
                workbook.SaveAs(properties.OutputFilePath);
            }
            catch (Exception e)
            {
                ExceptionOnExport(e);
                return false;
            }
            workbook.Close();
            ExcelUtils.Close();

            return true;
        }

        /// <summary>
        /// A null group is ignored. Each child, in index order, is passed to ExportSettingElement
        /// with the group as its parent.
        /// </summary>
        protected override void ExportSettingGroup(ASettingsGroup parent, ASettingsGroup group)
        {
            if (group == null)
            {
                return;
            }
            for (int settingIndex = 0; settingIndex < group.Count; ++settingIndex)
            {
                ExportSettingElement(group, group.GetChild(settingIndex));
            }
        }

        protected override void ExportSingleSetting(ASettingsGroup parent, Studio.Data.Model.Settings.IExportableSetting setting)
        {
            if (properties.SettingsFile.IsProccessCanceled())
            {
                return;
            }

            Studio.Data.Model.Settings.ExportableParameters exportParameters = setting.ExportParameters();
            if (exportParameters == null)
            {
                return;
            }

            if (!CheckIsExportableParameters(exportParameters))
            {
                return;
            }

            // Taken before each row so that a full sheet is swapped for a new one.
            IWorksheet setWorksheet = GetActualSettingsWorksheet();
            // Adding a new row with setting
            int actualRow = setWorksheet.Range.LastRow + 1;

            InsertCellStringContent(setWorksheet[actualRow, 1], FormatCellAddress(exportParameters.Column, exportParameters.Row));
            InsertCellStringContent(setWorksheet[actualRow, 2], exportParameters.Name);
            // BinaryFlags and SelectionTable values and minimums are forced to text. Other types
            // try a numeric conversion and fall back to text.
            if (exportParameters.Type == SettingType.BinaryFlags || exportParameters.Type == SettingType.SelectionTable)
            {
                InsertCellStringContent(setWorksheet[actualRow, 3], exportParameters.Value);
                InsertCellStringContent(setWorksheet[actualRow, 6], exportParameters.Min);
            }
            else
            {
                InsertCellNumberContent(setWorksheet[actualRow, 3], exportParameters.Value);
                InsertCellNumberContent(setWorksheet[actualRow, 6], exportParameters.Min);
            }

            this.ApplySettingValueStyle(setWorksheet[actualRow, 3]);
            InsertCellStringContent(setWorksheet[actualRow, 4], exportParameters.Type.ToString());
            InsertCellStringContent(setWorksheet[actualRow, 5], exportParameters.Unit);
            InsertCellNumberContent(setWorksheet[actualRow, 7], exportParameters.Max);
            InsertCellNumberContent(setWorksheet[actualRow, 8], exportParameters.Step);
            InsertCellStringContent(setWorksheet[actualRow, 9], exportParameters.Description);
            // Value items are written only for Procedure and Logic settings; other types leave
            // column J empty.
            if (exportParameters.ValueItems != null)
            {
                if (exportParameters.Type == SettingType.Procedure
                    || exportParameters.Type == SettingType.Logic)
                {
                    string valueItems = String.Empty;
                    switch (exportParameters.Type)
                    {
                        case SettingType.Procedure:
                            foreach (ValueItem actualItem in exportParameters.ValueItems)
                            {
                                // With indices 3 and 5 this builds "or 3 or 5 ".
                                valueItems += String.Format("{0} {1} ", OR_SEPARATOR, actualItem.Index);
                            }
                            break;
                        case SettingType.Logic:
                            foreach (ValueItem actualItem in exportParameters.ValueItems)
                            {
                                // Logic uses each item's own operator name, for example "and 2 or
                                // 4 ".
                                valueItems += String.Format("{0} {1} ", actualItem.OperatorName, actualItem.Index);
                            }
                            break;
                    }
                    // Removes the separator and its following space (3 characters). "or 3 or 5 "
                    // becomes "3 or 5 ". The check applies to either type's string, and the
                    // trailing space is kept.
                    if (valueItems.StartsWith(OR_SEPARATOR))
                    {
                        valueItems = valueItems.Remove(0, OR_SEPARATOR.Length + 1);
                    }
                    InsertCellStringContent(setWorksheet[actualRow, 10], valueItems);
                    ApplySettingValueStyle(setWorksheet[actualRow, 10]);
                }
            }

            // Item types write one sub-row per visible item below the setting row.
            // ConfigurationTable instead rewrites the value cell.
            if (exportParameters.Items != null)
            {
                if (exportParameters.Type == SettingType.BinaryFlags
                    || exportParameters.Type == SettingType.SelectionTable
                    || exportParameters.Type == SettingType.TableEvent
                    || exportParameters.Type == SettingType.Procedure
                    || exportParameters.Type == SettingType.Logic)
                {
                    #region Exporting of normal setting
                    List<Studio.Data.Model.Settings.Item> settingItems = exportParameters.Items;
                    // The first item row is expected right below the setting row. Grouping happens
                    // only when actualRow moves past groupStart, so a single visible item row is
                    // left ungrouped.
                    int groupStart = actualRow + 1;
                    for (int i = 0; i < settingItems.Count; i++)
                    {
                        if (settingItems[i].IsHidden)
                        {
                            continue;
                        }
                        // If the sheet is full, the rows written so far are grouped, writing moves
                        // to a new sheet, and a fresh group starts at that sheet's first free row.
                        if (IsNeedNewWorksheet(setWorksheet))
                        {
                            if (groupStart < actualRow)
                            {
                                setWorksheet.Range[groupStart, 1, actualRow, 1].Group(ExcelGroupBy.ByRows);
                            }
                            setWorksheet = GetActualSettingsWorksheet();
                            groupStart = actualRow = setWorksheet.Range.LastRow + 1;
                        }
                        else
                        {
                            actualRow = setWorksheet.Range.LastRow + 1;
                        }

                        string cellFormatting = settingItems[i].Value;
                        if (exportParameters.Type == SettingType.Procedure
                            || exportParameters.Type == SettingType.Logic)
                        {
                            // For Procedure and Logic, the item text becomes "address group value"
                            // so the item can be found again by its cell address.
                            cellFormatting = String.Format("{0} {1} {2}", FormatCellAddress(settingItems[i].Column, settingItems[i].Row), settingItems[i].Group, cellFormatting);
                        }

                        setWorksheet.Range[actualRow, 2].Text = cellFormatting;
                        // Column C holds the item index, the number the import side matches on.
                        setWorksheet.Range[actualRow, 3].Number = settingItems[i].Index;
                    }
                    if (groupStart < actualRow)
                    {
                        setWorksheet.Range[groupStart, 1, actualRow, 1].Group(ExcelGroupBy.ByRows);
                    }
                    #endregion
                }
                else if (exportParameters.Type == SettingType.ConfigurationTable
                    && exportParameters.ValueItems != null && exportParameters.ValueItems.Count > 0)
                {
                    #region Exporting of configuration table setting
                    // In this case, asking only for first configValue, but all of that inside this setting
                    int fixedIndex = exportParameters.ValueItems[0].Index;

                    Item configValueItem = exportParameters.Items.Find(m => m.Index == fixedIndex);
                    if (configValueItem != null)
                    {
                        InsertCellNumberContent(setWorksheet[actualRow, 3], String.Format("{0:D3}.{1:D3} {2}", configValueItem.Column, configValueItem.Row, exportParameters.Value));
                    }
                    #endregion
                }
            }
        }

        /// <summary>
        /// Settings of Undefined type are always rejected; any protocol not listed is rejected too.
        /// Courier drops date-time settings and any setting carrying one of five excluded attribute
        /// flags. IEC 61850 accepts only nine listed types. IEC 103 is handled below.
        /// </summary>
        private bool CheckIsExportableParameters(Studio.Data.Model.Settings.ExportableParameters exportParameters)
        {
            if (exportParameters.Type == SettingType.Undefined)  // Shall not be exported
            {
                return false;
            }
            switch (this.properties.ProtocolType)
            {
                #region Courier
                case Studio.Data.Model.ProtocolTypeEnum.Courier:
                    if (exportParameters.Type == SettingType.AnalogueDateTime  // Courier doesn't have this type
                        || (exportParameters.Attributes & SettingAttributes.PasswordCell) == SettingAttributes.PasswordCell        // Excluding some cell types
                        || (exportParameters.Attributes & SettingAttributes.BreakerControlCell) == SettingAttributes.BreakerControlCell || (exportParameters.Attributes & SettingAttributes.AddressCell) == SettingAttributes.AddressCell
                        || (exportParameters.Attributes & SettingAttributes.SettingTransferCell) == SettingAttributes.SettingTransferCell || (exportParameters.Attributes & SettingAttributes.Excluded) == SettingAttributes.Excluded)
                    {
                        return false;
                    }
                    break;
                #endregion
                #region IEC61850
                case Studio.Data.Model.ProtocolTypeEnum.Iec61850:
                    if (exportParameters.Type != SettingType.AnalogueEvent && exportParameters.Type != SettingType.AnalogueInteger
                        && exportParameters.Type != SettingType.AnalogueFloatingPoint && exportParameters.Type != SettingType.TableEvent
                        && exportParameters.Type != SettingType.SelectionTable && exportParameters.Type != SettingType.ConfigurationTable
                        && exportParameters.Type != SettingType.Procedure && exportParameters.Type != SettingType.Logic && exportParameters.Type != SettingType.Text)
                    {
                        return false;  // Exclude other types of settings
                    }
                    break;
                #endregion
                #region IEC103
                case Studio.Data.Model.ProtocolTypeEnum.Iec103:
                    bool isText = exportParameters.Type == SettingType.Text;
                    bool isPassword = (exportParameters.Attributes & SettingAttributes.PasswordCell) == SettingAttributes.PasswordCell;
                    bool isAlwaysVisible = (exportParameters.Attributes & SettingAttributes.AlwaysVisible) == SettingAttributes.AlwaysVisible;
                    bool isTestVisible = (exportParameters.Attributes & SettingAttributes.TestVisible) == SettingAttributes.TestVisible;

                    // && binds tighter than ||. A text password is rejected, and so is any setting
                    // that has neither AlwaysVisible nor TestVisible. For example, a TestVisible
                    // analogue setting passes.
                    if (isPassword && isText || (!isAlwaysVisible && !isTestVisible))
                    {
                        return false;  // Exclude other settings
                    }
                    break;
                #endregion
                default:
                    return false;
            }
            return true;
        }

        /// <summary>
        /// Null becomes an empty string. The cell is marked as text before the value is assigned,
        /// so the content is kept as a string.
        /// </summary>
        private void InsertCellStringContent(IRange cell, string content)
        {
            if (content == null)
            {
                content = String.Empty;
            }
            cell.NumberFormat = "text";
            cell.Text = content;
        }

        /// <summary>
        /// Stores a real number when TryConvertToDouble accepts the string. Otherwise it stores
        /// text, with null turned into an empty cell.
        /// </summary>
        private void InsertCellNumberContent(IRange cell, string content)
        {
            double numericContent;
            if (TryConvertToDouble(content, out numericContent))
            {
                cell.Number = numericContent;
            }
            else
            {
                cell.NumberFormat = "text";
                cell.Text = (content != null) ? content : String.Empty;
            }
        }

        /// <summary>
        /// Only the last worksheet is examined, because the loop body acts only when settingsSheet
        /// is the final index. If that sheet is full, a new sheet is created and returned. For
        /// example, with two sheets and "Settings" full, that sheet is renamed "Settings 1" and
        /// "Settings 2" is created. Returns null when the workbook has no sheet after the info
        /// sheet.
        /// </summary>
        private IWorksheet GetActualSettingsWorksheet()
        {
            for (int settingsSheet = 1; settingsSheet < workbook.Worksheets.Count; settingsSheet++)
            {
                if (settingsSheet + 1 == workbook.Worksheets.Count)
                {
                    if (IsNeedNewWorksheet(workbook.Worksheets[settingsSheet]))
                    {
                        if (settingsSheet == 1)
                        {
                            workbook.Worksheets[settingsSheet].Name = String.Format("Settings {0}", settingsSheet);
                        }
                        // The new sheet is created through the application's active workbook
                        // rather than through the workbook field.
                        IWorksheet newWorksheet = workbook.Application.ActiveWorkbook.Worksheets.Create(String.Format("Settings {0}", settingsSheet + 1));
                        newWorksheet.PageSetup.IsSummaryRowBelow = IS_SUMMARY_ROW_BELOW;
                        return newWorksheet;
                    }
                    else
                    {
                        return workbook.Worksheets[settingsSheet];
                    }
                }
            }
            return null;
        }

        /// <summary>
        /// True once the sheet's last used row has reached 65536.
        /// </summary>
        private bool IsNeedNewWorksheet(IWorksheet worksheet)
        {
            return worksheet.Range.LastRow >= MAX_WORKSHEET;
        }

        private void ApplySettingValueStyle(IRange cell)
        {
            cell.CellStyle.Color = settingValueCellColor;
        }
        #endregion
    }
}
