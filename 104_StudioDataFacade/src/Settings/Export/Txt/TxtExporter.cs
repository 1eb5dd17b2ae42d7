/*
 * Writes settings as a text table with pipe-separated columns. PrepareStructure creates or
 * overwrites the output file as UTF-8 with CRLF line endings and writes a header of "%Name: value"
 * lines. Groups produce no rows of their own; they pass themselves as parent, so each row shows
 * the name of its nearest group. ExportSingleSetting filters by protocol, writes one row per
 * setting, and adds rows for the visible items of list-like types. SaveFile closes the writer, and
 * a cancelled run closes it before the base class deletes the partial file.
 */
using Melrovex;
using System;
using System.Collections.Generic;
using System.IO;
using System.Text;
using Studio.Data.Driver.File;
using Studio.Data.Model;
using Studio.Data.Model.Settings;

namespace Studio.Data.Facade.Settings.Export.Txt
{
    internal class TxtExporter : AbstractExporter
    {
        #region COLUMNLENGTH
        /// <summary>
        /// Minimum column widths: FormattingColumnLength pads shorter text with spaces but never
        /// truncates longer text.
        /// </summary>
        const int COLUMNLENGTH_GROUPNAME = 20;
        const int COLUMNLENGTH_DESCRIPTION = 30;
        const int COLUMNLENGTH_VALUE = 16;
        const int COLUMNLENGTH_MINVALUE = 10;
        const int COLUMNLENGTH_MAXVALUE = 10;
        const int COLUMNLENGTH_STEP = 10;
        #endregion // COLUMNLENGTH

        #region Header

        private const string TXT = "TXT";
        private const string CRLF = "\r\n";
        private const string C = ":";
        private const string PROPERTY_FILE_TYPE = "%FileType";
        private const string PROPERTY_FORMAT_VERSION = "%FormatVersion";
        private const string PROPERTY_RELAY_TYPE = "%RelayType";
        private const string PROPERTY_MODEL_NUMBER = "%ModelNumber";
        private const string PROPERTY_FIRMWARE = "%Firmware";
        private const string PROPERTY_SERIAL_NUMBER = "%SerialNumber";
        private const string PROPERTY_INCLUDE_READ_ONLY = "%IncludeReadOnly";
        private const string PROPERTY_INCLUDE_HIDDEN = "%IncludeHidden";

        #endregion Header

        #region Private properties

        /// <summary>
        /// Opened in PrepareStructure and held open for the whole traversal; it is closed in
        /// SaveFile or CleanUpOnCancelled.
        /// </summary>
        private StreamWriter streamWriter;

        #endregion Private properties

        #region Constructors

        public TxtExporter(ExporterProperties properties)
            : base(properties)
        {
        }

        #endregion Constructors

        #region Protected methods

        protected override void ExportSettingGroup(ASettingsGroup parent, ASettingsGroup group)
        {
            if (group == null)
            {
                return;
            }

            // No row is written for the group itself. Its children receive this group as parent,
            // so nested settings show only their nearest group's name.
            for (int i = 0; i < group.Count; i++)
            {
                this.ExportSettingElement(group, group.GetChild(i));
            }
        }

        protected override void ExportSingleSetting(ASettingsGroup parent, IExportableSetting setting)
        {
            // The settings file's own cancel state is checked for each setting, in addition to
            // OperationCancelled. A setting skipped here still counts toward progress in the base
            // class.
            if (this.properties.SettingsFile.IsProccessCanceled())
            {
                return;
            }
            ExportableParameters exportParameters = setting.ExportParameters();

            if (exportParameters == null)
            {
                return;
            }
            if (!CheckIsExportableParameters(exportParameters))
            {
                return;
            }

            string address = this.FormatCellAddress(exportParameters.Column, exportParameters.Row);
            string groupName = parent == null ? string.Empty : parent.Name;
            string description = exportParameters.Name;
            string value;
            string minValue;
            // ComboBox and Password values and minimums are written as given. Other types pass
            // through GetStringValue, which normalizes numeric text, so "2,50" becomes "2.5".
            // Maximum and step are always normalized.
            if ((exportParameters.Type == SettingType.ComboBox) ||
                (exportParameters.Type == SettingType.Password))
            {
                value = this.GetValueWithUnit(exportParameters.Value, exportParameters.Unit);
                minValue = exportParameters.Min;
            }
            else
            {
                value = this.GetValueWithUnit(this.GetStringValue(exportParameters.Value), exportParameters.Unit);
                minValue = this.GetStringValue(exportParameters.Min);
            }
            string maxValue = this.GetStringValue(exportParameters.Max);
            string step = this.GetStringValue(exportParameters.Step);
            groupName = this.FormattingColumnLength(groupName, COLUMNLENGTH_GROUPNAME);
            description = this.FormattingColumnLength(description, COLUMNLENGTH_DESCRIPTION);
            value = this.FormattingColumnLength(value, COLUMNLENGTH_VALUE);
            minValue = this.FormattingColumnLength(minValue, COLUMNLENGTH_MINVALUE);
            maxValue = this.FormattingColumnLength(maxValue, COLUMNLENGTH_MAXVALUE);
            step = this.FormattingColumnLength(step, COLUMNLENGTH_STEP);

            // Row layout is address, group, description, value, min, max and step, each separated
            // by tab, pipe, tab.
            streamWriter.WriteLine(string.Format("{0}\t|\t{1}\t|\t{2}\t|\t{3}\t|\t{4}\t|\t{5}\t|\t{6}", address, groupName, description, value, minValue, maxValue, step));

            if (exportParameters.Items != null)
            {
                // Item rows are written only for these four types. The prefix is spaces as wide as
                // the address, so item rows line up under the setting row.
                if ((exportParameters.Type == SettingType.ComboBox) || (exportParameters.Type == SettingType.Password) || (exportParameters.Type == SettingType.HexEditBox) || (exportParameters.Type == SettingType.Vector))
                {
                    List<Item> collection = exportParameters.Items;
                    string preffix = new string(' ', address.Length);

                    for (int i = 0; i < collection.Count; i++)
                    {
                        if (collection[i].IsHidden)
                        {
                            continue;
                        }
                        string textToWrite = collection[i].Value;
                        if (exportParameters.Type == SettingType.Vector)
                        {
                            // Vector items carry their own formatted address and group name in
                            // front of the item text.
                            textToWrite = string.Format("{0} {1} {2}", this.FormatCellAddress(collection[i].Column, collection[i].Row), collection[i].Group, textToWrite);
                        }
                        // Item text is padded to the width of the already padded group name, which
                        // is at least 20 characters.
                        textToWrite = this.FormattingColumnLength(textToWrite, groupName.Length);
                        streamWriter.WriteLine(string.Format("{0}\t|\t{1}\t|\t{2}", preffix, textToWrite, collection[i].Index));
                    }
                }
            }
        }

        /// <summary>
        /// Null becomes empty. Numeric text is reparsed and rewritten with a point, so "007"
        /// becomes "7", and non-numeric text is returned unchanged.
        /// </summary>
        private string GetStringValue(string value)
        {
            if (value == null)
            {
                return string.Empty;
            }

            double convertedValue;
            if (this.TryConvertToDouble(value, out convertedValue))
            {
                return convertedValue.ToString(numberFormatInfo);
            }
            return value;
        }

        /// <summary>
        /// Appends the unit after one space unless the unit is null or empty: ("5", "A") gives "5
        /// A".
        /// </summary>
        private string GetValueWithUnit(string value, string unit)
        {
            if (unit == null || unit.Equals(string.Empty))
            {
                return value;
            }
            return string.Format("{0} {1}", value, unit);
        }

        /// <summary>
        /// Default-typed settings are never written. Courier rejects Document types and any of five
        /// attribute flags. Modbus accepts only the eight listed types. IEC 103 rejects Matrix
        /// settings marked GI, and settings with neither ST nor Forcible unless hidden settings are
        /// exported. Any other protocol writes nothing.
        /// </summary>
        private bool CheckIsExportableParameters(ExportableParameters exportParameters)
        {
            if (exportParameters.Type == SettingType.Default)
            {
                return false;
            }

            ProtocolTypeEnum protocolType = this.properties.ProtocolType;
            switch (protocolType)
            {
                case ProtocolTypeEnum.Courier:
                    if (exportParameters.Type == SettingType.Document ||
                        (exportParameters.Attributes & SettingAttributes.GI) == SettingAttributes.GI ||
                        (exportParameters.Attributes & SettingAttributes.DPMDevice) == SettingAttributes.DPMDevice ||
                        (exportParameters.Attributes & SettingAttributes.RBSBDevice) == SettingAttributes.RBSBDevice ||
                        (exportParameters.Attributes & SettingAttributes.P01Device) == SettingAttributes.P01Device ||
                        (exportParameters.Attributes & SettingAttributes.P02Device) == SettingAttributes.P02Device)
                    {
                        return false;
                    }
                    break;
                case ProtocolTypeEnum.Modbus:
                    if (exportParameters.Type != SettingType.Double &&
                       exportParameters.Type != SettingType.Number &&
                       exportParameters.Type != SettingType.CheckBox &&
                       exportParameters.Type != SettingType.Vector &&
                       exportParameters.Type != SettingType.Password &&
                       exportParameters.Type != SettingType.HexEditBox &&
                       exportParameters.Type != SettingType.String &&
                       exportParameters.Type != SettingType.Matrix)
                    {
                        return false;
                    }
                    break;
                case ProtocolTypeEnum.Iec103:
                    bool isParameterFG_or_FUN = exportParameters.Type == SettingType.Matrix;
                    bool isParameterGI = (exportParameters.Attributes & SettingAttributes.GI) == SettingAttributes.GI;
                    bool isParameterST = (exportParameters.Attributes & SettingAttributes.ST) == SettingAttributes.ST;
                    bool isParameterFG_or_FUN_usedForST = (exportParameters.Attributes & SettingAttributes.Forcible) == SettingAttributes.Forcible;

                    if ((isParameterGI && isParameterFG_or_FUN) || (!isParameterST && !isParameterFG_or_FUN_usedForST && !this.properties.ExportHidden))
                    {
                        return false;
                    }
                    break;
                default:
                    return false;
            }

            return true;
        }

        /// <summary>
        /// Example: "Abc" at width 5 becomes "Abc  ", while a 25-character name in a 20-wide column
        /// stays 25 characters long.
        /// </summary>
        private string FormattingColumnLength(string text, int columnLength)
        {
            if (text == null)
            {
                text = string.Empty;
            }
            if (text.Length >= columnLength)
            {
                return text;
            }
            return text.PadRight(columnLength);
        }

        #endregion Protected methods

        #region Abstract methods implementation

        /// <summary>
        /// Returns false without touching the disk if the settings file reports cancellation.
        /// Otherwise the file at OutputFilePath is created or truncated, which is why a later
        /// cancel needs CleanUpOnCancelled to remove it.
        /// </summary>
        protected override bool PrepareStructure()
        {
            Encoding encoding = Encoding.UTF8;
            if (this.properties.SettingsFile.IsProccessCanceled())
            {
                return false;
            }

            const string propFileType = TXT;
            const string propFormatVersion = "1";
            string propRelayType = properties.DeviceRelayType;
            string propModelNumber = properties.DeviceFullModel;
            string propFirmware = properties.DeviceSoftwareVersion;
            string propSerialNumber = properties.DeviceSerialNumber;
            // The two flags are written as "1" or "0".
            string propIncludeReadOnly = properties.ExportReadonly ? "1" : "0";
            string propIncludeHidden = properties.ExportHidden ? "1" : "0";

            try
            {
                this.streamWriter = new StreamWriter(properties.OutputFilePath, false, encoding);
            }
            catch (Exception ex)
            {
                // Open failures are logged, an IOException also raises a warning, and Export then
                // returns false.
                this.ExceptionOnExport(ex);
                return false;
            }

            if (this.streamWriter == null)
            {
                return false;
            }
            // Forces CRLF line endings whatever the platform default is.
            this.streamWriter.NewLine = CRLF;

            // Each header line reads like "%FileType: TXT". A null device string concatenates as
            // empty, leaving nothing after the colon.
            this.streamWriter.WriteLine(PROPERTY_FILE_TYPE + C + " " + propFileType);
            this.streamWriter.WriteLine(PROPERTY_FORMAT_VERSION + C + " " + propFormatVersion);
            this.streamWriter.WriteLine(PROPERTY_RELAY_TYPE + C + " " + propRelayType);
            this.streamWriter.WriteLine(PROPERTY_MODEL_NUMBER + C + " " + propModelNumber);
            this.streamWriter.WriteLine(PROPERTY_FIRMWARE + C + " " + propFirmware);
            this.streamWriter.WriteLine(PROPERTY_SERIAL_NUMBER + C + " " + propSerialNumber);
            this.streamWriter.WriteLine(PROPERTY_INCLUDE_READ_ONLY + C + " " + propIncludeReadOnly);
            this.streamWriter.WriteLine(PROPERTY_INCLUDE_HIDDEN + C + " " + propIncludeHidden);

            return true;
        }

        /// <summary>
        /// Nothing to do for this export type
        /// </summary>
        protected override bool FinishStructure()
        {
            return true;
        }

        protected override bool SaveFile()
        {
            // Closing flushes the buffered rows to the file.
            this.streamWriter.Close();
            return true;
        }

        protected override void CleanUpOnCancelled()
        {
            // The writer is still null if PrepareStructure returned before opening the file.
            // Closing it first releases the file handle before the base class deletes the file.
            if (this.streamWriter != null)
            {
                this.streamWriter.Close();
            }

            base.CleanUpOnCancelled();
        }

        #endregion Abstract methods implementation
    }
}
