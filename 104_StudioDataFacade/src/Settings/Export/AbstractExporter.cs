/*
 * Drives one settings export from start to finish. Export first resets its counters and the cancel
 * flag. It then asks a subclass to open its output through PrepareStructure, walks the top-level
 * elements of the settings file, and finally calls FinishStructure and SaveFile, in that order.
 * ExportSettingElement dispatches each element: groups go to the subclass's ExportSettingGroup,
 * which recurses back into ExportSettingElement for their children. Settings that pass
 * ShouldSettingBeExported and implement IExportableSetting go to ExportSingleSetting. Progress is
 * a percentage of the settings counted up front by GetSettingsNumber. The address formatting and
 * number parsing helpers read ProtocolType and a point-separated NumberFormatInfo that subclasses
 * share.
 */
using Melrovex;
using Melrovex.Common;
using Melrovex.Globalization;
using System;
using System.Globalization;
using System.IO;
using System.Text;
using Studio.Data.Model;
using Studio.Data.Driver;
using Studio.Data.Driver.File;
using Studio.Data.Model.Settings;
using Studio.Logger;

namespace Studio.Data.Facade.Settings.Export
{
    /// <summary>
    /// Subclasses supply the output format. The base owns traversal, filtering, progress and
    /// cancellation, and keeps its counters in instance fields that each Export call resets.
    /// </summary>
    internal abstract class AbstractExporter
    {
        #region CONSTANTS

        private const string POINT = ".";
        private const string COMMA = ",";
        /// <summary>
        /// D3 pads a decimal number to three digits (5 gives "005") and X2 gives at least two
        /// upper-case hex digits (26 gives "1A"). The two-byte forms join column and row with a
        /// point.
        /// </summary>
        private const string FORMAT_ADDRESS_FOR_ONE_BYTE_DEC = "{0:D3}";
        private const string FORMAT_ADDRESS_FOR_ONE_BYTE_HEX = "{0:X2}";
        private const string FORMAT_ADDRESS_FOR_TWO_BYTES_DEC = "{0:D3}.{1:D3}";
        private const string FORMAT_ADDRESS_FOR_TWO_BYTES_HEX = "{0:X2}.{1:X2}";
        private const string FORMAT_ADDRESS_FOR_TWO_BYTES_HEX_SIMPLE = "{0:X2}";
        /// <summary>
        /// IEC 103 group addresses use three hex digits and cell addresses use four, with no point
        /// separator.
        /// </summary>
        private const string FORMAT_ADDRESS_FOR_COLUMN_GROUP_IEC103_HEX = "{0:X3}";
        private const string FORMAT_ADDRESS_FOR_CELL_IEC103_HEX = "{0:X4}";
        private const string FORMAT_ADDRESS_FOR_CELL_IEC103_HEX_SIMPLE = "{0:X4}";

        #endregion CONSTANTS

        #region Private fields

        /// <summary>
        /// Denominator of the progress percentage, counted before any element is exported.
        /// </summary>
        private int numberOfSettingsToExport;
        /// <summary>
        /// Incremented only after ExportSingleSetting returns for a setting that passed every
        /// filter in ExportSettingElement.
        /// </summary>
        private int numberOfExportedSettings;

        #endregion Private fields

        #region Protected fields

        /// <summary>
        /// Shared with subclasses for the output path, device header data, protocol and filter
        /// flags.
        /// </summary>
        protected ExporterProperties properties;

        #endregion Protected fields

        #region Internal Properties

        /// <summary>
        /// Optional callbacks; a null value means nobody is listening. ProgressChanged receives the
        /// integer percentage computed in OnProgressChanged.
        /// </summary>
        internal Action<int> ProgressChanged;
        internal Action<string> ExportWarning;

        #endregion Internal Properties

        #region Internal fields

        /// <summary>
        /// Set by CancelOperation and cleared again at the start of every Export, so a cancel
        /// issued before Export starts has no effect.
        /// </summary>
        internal bool OperationCancelled { get; private set; }

        #endregion Internal fields

        #region Constructors

        public AbstractExporter(ExporterProperties properties)
        {
            this.numberOfSettingsToExport = 0;
            this.numberOfExportedSettings = 0;
            this.OperationCancelled = false;
            this.properties = properties;
            // A new NumberFormatInfo has culture-independent defaults, and the point separator
            // keeps parsing and output independent of the machine's regional settings.
            this.numberFormatInfo = new NumberFormatInfo();
            this.numberFormatInfo.NumberDecimalSeparator = POINT;
        }

        #endregion Constructors

        #region Internal methods

        /// <summary>
        /// Executes export according to the properties
        /// </summary>
        /// <returns>true if export was performed correctly</returns>
        internal bool Export()
        {
            // resets inner state of the exporter
            this.numberOfSettingsToExport = 0;
            this.numberOfExportedSettings = 0;
            this.OperationCancelled = false;

            // Without a settings file there is nothing to walk, so false is returned before any
            // output is created.
            if (this.properties.SettingsFile == null)
            {
                return false;
            }

            // creates structure
            if (!this.PrepareStructure())
            {
                return false;
            }

            // creates file content
            this.numberOfSettingsToExport = this.GetSettingsNumber(this.properties.SettingsFile.SettingsCollection);
            // Only top-level elements are iterated here, with a null parent marking the root
            // level. Depth is handled by ExportSettingGroup recursing through ExportSettingElement
            // with the group as parent.
            for (int i = 0; i < this.properties.SettingsFile.SettingsCollection.Count; i++)
            {
                this.ExportSettingElement(null, this.properties.SettingsFile.SettingsCollection.GetChild(i));

                // if OperationCancelled then overwritten output file should be deleted
                if (this.OperationCancelled)
                {
                    // Cancellation is checked only after each top-level element returns; inside a
                    // group, ExportSettingElement stops at its first check. Cleanup removes the
                    // file at OutputFilePath, and FinishStructure and SaveFile are then never
                    // called.
                    this.CleanUpOnCancelled();
                    return false;
                }
            }

            // finishes structure
            if (!this.FinishStructure())
            {
                return false;
            }

            // saves file at target path
            return this.SaveFile();
        }

        #endregion Internal methods

        #region Private methods

        /// <summary>
        /// Counts recursively with the same group and setting checks as ExportSettingElement,
        /// except that it does not require IExportableSetting. Null elements and IsGroup elements
        /// that are not ASettingsGroup count as zero. Example: one group holding three enabled,
        /// visible settings and one hidden setting gives 3 when ExportHidden is false.
        /// </summary>
        private int GetSettingsNumber(ISettingsCollection collection)
        {
            int result = 0;
            for (int i = 0; i < collection.Count; i++)
            {
                ISettingElement element = collection.GetChild(i);
                if (element == null)
                {
                    continue;
                }

                if (element.IsGroup)
                {
                    ASettingsGroup settingsGroup = element as ASettingsGroup;
                    if (settingsGroup != null)
                    {
                        result += this.GetSettingsNumber(settingsGroup);
                    }
                }
                else
                {
                    ISetting setting = element as ISetting;
                    if (setting != null && this.ShouldSettingBeExported(setting))
                    {
                        result++;
                    }
                }
            }

            return result;
        }

        #endregion Private methods

        #region Protected properties

        /// <summary>
        /// Point decimal separator, used by TryConvertToDouble and by subclasses when writing
        /// numbers back out.
        /// </summary>
        protected NumberFormatInfo numberFormatInfo;

        #endregion Protected properties

        #region Protected abstract methods

        /// <summary>
        /// Called once before traversal; returning false aborts Export with nothing else called.
        /// </summary>
        protected abstract bool PrepareStructure();

        /// <summary>
        /// Called after every top-level element is exported and only if not cancelled; false stops
        /// Export before SaveFile.
        /// </summary>
        protected abstract bool FinishStructure();

        /// <summary>
        /// Its result becomes the return value of a completed Export.
        /// </summary>
        protected abstract bool SaveFile();

        /// <summary>
        /// Receives a null parent for top-level groups. Implementations recurse via
        /// ExportSettingElement so that filtering, progress and cancellation apply to the children.
        /// </summary>
        protected abstract void ExportSettingGroup(ASettingsGroup parent, ASettingsGroup group);

        /// <summary>
        /// Called only for settings that passed ShouldSettingBeExported; each call advances
        /// progress by one even if the implementation writes nothing.
        /// </summary>
        protected abstract void ExportSingleSetting(ASettingsGroup parent, IExportableSetting setting);

        #endregion Protected abstract methods

        #region Protected methods

        /// <summary>
        /// Export operation for single setting element (ASetting or ASettingsGroup or ISettingsCollection)
        /// which is usually created by parent ASettingsGroup.
        /// </summary>
        /// <param name="parent">Parent ASettingsGroup where the current element is placed.</param>
        /// <param name="settingElement">Current setting element.</param>
        protected void ExportSettingElement(ASettingsGroup parent, ISettingElement settingElement)
        {
            // skips further export if export is canceled
            if (this.OperationCancelled || settingElement == null)
            {
                return;
            }

            // handles ISettingsCollection
            if (settingElement.IsGroup)
            {
                // Elements that report IsGroup but are not ASettingsGroup are skipped silently.
                ASettingsGroup group = settingElement as ASettingsGroup;
                if (group == null)
                {
                    return;
                }

                this.ExportSettingGroup(parent, group);
                return;
            }

            // handles ISetting
            ISetting setting = settingElement as ISetting;
            if (setting == null)
            {
                return;
            }

            if (!this.ShouldSettingBeExported(setting))
            {
                return;
            }

            // Settings that pass the filters but are not IExportableSetting are skipped without
            // advancing progress.
            IExportableSetting exportableSetting = setting as IExportableSetting;
            if (exportableSetting == null)
            {
                return;
            }

            this.ExportSingleSetting(parent, exportableSetting);
            // Progress advances after the subclass returns, whether or not it actually wrote
            // anything.
            this.numberOfExportedSettings++;
            this.OnProgressChanged();
        }

        /// <summary>
        /// Checks whether the given setting has to be exported or not.
        /// </summary>
        protected virtual bool ShouldSettingBeExported(ISetting setting)
        {
            // ExportReadonly governs settings whose Enabled is false, and ExportHidden governs
            // those whose Visible is false. Both checks must pass, so a disabled hidden setting
            // needs both flags set.
            if (!this.properties.ExportReadonly && !setting.Enabled)
            {
                return false;
            }

            if (!this.properties.ExportHidden && !setting.Visible)
            {
                return false;
            }

            return true;
        }

        protected virtual void OnProgressChanged()
        {
            if (this.ProgressChanged != null)
            {
                // Integer division truncates the result: 3 of 8 settings gives 300 / 8 = 37.
                int percentage = (100 * this.numberOfExportedSettings) / numberOfSettingsToExport;
                this.ProgressChanged(percentage);
            }
        }

        protected virtual void OnExportWarning(string message)
        {
            if (this.ExportWarning != null)
            {
                this.ExportWarning(message);
            }
        }

        /// <summary>
        /// An IOException also raises a localized warning through ExportWarning, and every
        /// exception is written to the event log. The caller still decides what to return.
        /// </summary>
        protected void ExceptionOnExport(Exception ex)
        {
            if (ex is IOException)
            {
                this.OnExportWarning(LanguageResources.GetString("ProcessError"));
            }
            EventLogger.Instance.WriteException(ex);
        }

        /// <summary>
        /// Cancels export process.
        /// </summary>
        internal virtual void CancelOperation()
        {
            // Only sets the flag. Traversal notices it at the next ExportSettingElement call or
            // top-level loop check, so a setting already being written is finished first.
            this.OperationCancelled = true;
        }

        /// <summary>
        /// Example with column 26: Modbus decimal gives "026", Modbus hex and Courier give "1A",
        /// IEC 103 gives "01A", and any other protocol gives "026".
        /// </summary>
        protected virtual string FormatGroupAddress(int columnAddress)
        {
            string format;

            switch (this.properties.ProtocolType)
            {
                case ProtocolTypeEnum.Modbus:
                    format = this.properties.HexadecimalAddressFormat ? FORMAT_ADDRESS_FOR_ONE_BYTE_HEX : FORMAT_ADDRESS_FOR_ONE_BYTE_DEC;
                    break;
                case ProtocolTypeEnum.Iec103:
                    format = FORMAT_ADDRESS_FOR_COLUMN_GROUP_IEC103_HEX;
                    break;
                case ProtocolTypeEnum.Courier:
                    format = FORMAT_ADDRESS_FOR_ONE_BYTE_HEX;
                    break;
                default:
                    format = FORMAT_ADDRESS_FOR_ONE_BYTE_DEC;
                    break;
            }

            return string.Format(format, columnAddress);
        }

        /// <summary>
        /// Example with column 1, row 10: Modbus decimal gives "001.010" and Modbus hex and Courier
        /// give "01.0A". The IEC 103 format has one placeholder, so only the column appears, as
        /// "0001".
        /// </summary>
        protected virtual string FormatCellAddress(int columnAddress, int rowAddress)
        {
            string format;

            switch (this.properties.ProtocolType)
            {
                case ProtocolTypeEnum.Modbus:
                    format = this.properties.HexadecimalAddressFormat ? FORMAT_ADDRESS_FOR_TWO_BYTES_HEX : FORMAT_ADDRESS_FOR_TWO_BYTES_DEC;
                    break;
                case ProtocolTypeEnum.Iec103:
                    format = FORMAT_ADDRESS_FOR_CELL_IEC103_HEX;
                    break;
                case ProtocolTypeEnum.Courier:
                    format = FORMAT_ADDRESS_FOR_TWO_BYTES_HEX;
                    break;
                default:
                    format = FORMAT_ADDRESS_FOR_TWO_BYTES_DEC;
                    break;
            }

            return string.Format(format, columnAddress, rowAddress);
        }

        /// <summary>
        /// Single-number variant: Modbus hex uses two hex digits, IEC 103 uses four, Courier uses
        /// two hex digits, and Modbus decimal and other protocols use three decimal digits. The
        /// widths are minimums, so 300 in X2 gives "12C".
        /// </summary>
        protected virtual string FormatCellAddress(int address)
        {
            string format;

            switch (this.properties.ProtocolType)
            {
                case ProtocolTypeEnum.Modbus:
                    format = this.properties.HexadecimalAddressFormat ? FORMAT_ADDRESS_FOR_TWO_BYTES_HEX_SIMPLE : FORMAT_ADDRESS_FOR_ONE_BYTE_DEC;
                    break;
                case ProtocolTypeEnum.Iec103:
                    format = FORMAT_ADDRESS_FOR_CELL_IEC103_HEX_SIMPLE;
                    break;
                case ProtocolTypeEnum.Courier:
                    format = FORMAT_ADDRESS_FOR_ONE_BYTE_HEX;
                    break;
                default:
                    format = FORMAT_ADDRESS_FOR_ONE_BYTE_DEC;
                    break;
            }

            return string.Format(format, address);
        }

        /// <summary>
        /// Null yields NaN and false. Otherwise the value is trimmed and every comma becomes a
        /// point, so " 1,5 " parses as 1.5, while "1,000.5" becomes "1.000.5" and fails to parse.
        /// </summary>
        protected virtual bool TryConvertToDouble(string value, out double result)
        {
            if (value == null)
            {
                result = double.NaN;
                return false;
            }

            value = value.Trim();
            value = value.Replace(COMMA, POINT);
            return double.TryParse(value, NumberStyles.Any, this.numberFormatInfo, out result);
        }

        /// <summary>
        /// Deletes whatever file exists at OutputFilePath. A failed delete is logged and not
        /// rethrown, so the cancelled Export still returns false normally.
        /// </summary>
        protected virtual void CleanUpOnCancelled()
        {
            if (System.IO.File.Exists(this.properties.OutputFilePath))
            {
                try
                {
                    System.IO.File.Delete(this.properties.OutputFilePath);
                }
                catch (Exception ex)
                {
                    EventLogger.Instance.WriteException(ex);
                }
            }
        }

        #endregion Protected methods
    }
}
