using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using System.Windows.Forms;

using Studio.Data.Driver;
using Studio.Data.Driver.File;
using Studio.Data.Model;
using Studio.Data.Model.Settings;
using Studio.Data.Library;

namespace Studio.Data.Facade.Settings.Import
{
    /// <summary>
    /// Abstract class for a file importer.
    /// </summary>
    internal abstract class AbstractImporter
    {
        /// <summary>
        /// Delegate to notify the IHM to wait for user choice.
        /// </summary>
        /// <param name="message"></param>
        /// <param name="buttons"></param>
        /// <param name="supressMessage"></param>
        /// <returns></returns>
        internal delegate DialogResult WaitForChoiceDelegate(string message, BackgroundChoiceButtons buttons, bool supressMessage = false);

        /// <summary>
        /// Properties for import
        /// </summary>
        protected ImporterProperties properties;

        /// <summary>
        /// Progress changed event handler.
        /// </summary>
        internal Action<int> ProgressChanged;

        /// <summary>
        /// Imports warning event handler.
        /// </summary>
        internal Action<string> ImportWarning;

        /// <summary>
        /// Event handler to wait for user choice.
        /// </summary>
        internal WaitForChoiceDelegate WaitForUserChoice;

        /// <summary>
        /// Flag of cancel operation by importer.
        /// </summary>
        internal bool OperationCancelled { get; private set; }

        /// <summary>
        /// Indicates if the settings imported uses hexadecimal format.
        /// </summary>
        protected bool HexadecimalAddressFormat;

        /// <summary>
        /// Number format info for settings.
        /// </summary>
        protected NumberFormatInfo numberFormatInfo;

        /// <summary>
        /// Settings dictionary for import.
        /// </summary>
        private Dictionary<string, List<ISetting>> SettingsDictionary;

        /// <summary>
        /// Number of settings to import. Used for progress changed calculation.
        /// </summary>
        private int numberOfSettingsToImport;

        /// <summary>
        /// Number of settings imported. Used for progress changed calculation.
        /// </summary>
        private int numberOfImportedSettings;

        /// <summary>
        /// Constructor.
        /// </summary>
        /// <param name="properties">Importer general properties</param>
        public AbstractImporter(ImporterProperties properties)
        {
            this.numberOfImportedSettings = 0;
            this.numberOfSettingsToImport = 0;
            this.OperationCancelled = false;
            this.properties = properties;
            // Fixed "." decimal separator so imported numbers parse the same under any machine
            // culture.
            this.numberFormatInfo = new NumberFormatInfo { NumberDecimalSeparator = "." };
            this.SettingsDictionary = new Dictionary<string, List<ISetting>>();
        }

        /// <summary>
        /// Import method
        /// </summary>
        /// <returns>has the import been successful?</returns>
        internal bool Import()
        {
            // Set initial values
            this.numberOfSettingsToImport = 0;
            // Counters and the cancel flag are reset so one importer instance can run Import
            // again.
            this.numberOfImportedSettings = 0;
            this.OperationCancelled = false;


            // Check properties
            if (properties.SettingsFile == null || properties.SettingsFile.SettingsCollection == null)
                return false;
            // Null or empty path, settings file or model makes Import return false before any
            // reading.
            if (properties.InputFilePath == null || properties.InputFilePath.Equals(string.Empty))
                return false;
            if (properties.DeviceFullModel == null || properties.DeviceFullModel.Equals(string.Empty))
                return false;
            
            // Built before reading the file so each read cell can be looked up by its formatted
            // address; repeated Import calls add to the existing dictionary.
            PrepareDictionarySettings(properties.SettingsFile.SettingsCollection);

            // Import
            if (!ReadFileStructure())
                return false;
            // The model check runs after ReadFileStructure, which must have loaded the header it
            // checks.
            if (!CheckFullModelHeader())
                return false;

            // Counted before inserting; OnProgressChanged divides by this, so zero there throws.
            this.numberOfSettingsToImport = GetNumberOfSettingToImport();

            if (!this.ReadAndInsertSettings())
                return false;

            return true;
        }

        /// <summary>
        /// Only sets the flag; subclasses must poll OperationCancelled to stop.
        /// </summary>
        internal virtual void CancelOperation(object sender, EventArgs e)
        {
            this.OperationCancelled = true;
        }

        /// <summary>
        /// Method to read necessary file structures from import file.
        /// </summary>
        /// <returns>has been successful?</returns>
        protected abstract bool ReadFileStructure();

        /// <summary>
        /// Check if the full model from the file to import is compatible with this current settings file.
        /// </summary>
        /// <returns>has been successful?</returns>
        protected abstract bool CheckFullModelHeader();

        /// <summary>
        /// Read settings and insert into the files.
        /// </summary>
        /// <returns>has been successful?</returns>
        protected abstract bool ReadAndInsertSettings();

        /// <summary>
        /// Calculates the number of settings to import
        /// </summary>
        /// <returns></returns>
        protected abstract int GetNumberOfSettingToImport();

        /// <summary>
        /// Triggers the import warning event with the cellAddress composed to send the message
        /// </summary>
        /// <param name="message">warning message</param>
        /// <param name="column">column</param>
        /// <param name="row">row</param>
        protected virtual void OnImportCellWarning(string message, int column, int row)
        {
            if (ImportWarning == null)
                return;

            // The message must hold a {0} placeholder for the formatted cell address.
            ImportWarning(string.Format(message, FormatCellAddress(column, row)) );
        }

        /// <summary>
        /// Triggers the import warning event with the cellAddress composed to send the message
        /// </summary>
        /// <param name="message">warning message</param>
        /// <param name="column">column address</param>
        /// <param name="row">row address</param>
        protected virtual void OnImportCellWarning(string message, int column, int row, string importedValue, string settingsValue)
        {
            if (ImportWarning == null)
                return;

            // Placeholders: {0} cell address, {1} imported value, {2} current setting value.
            ImportWarning(string.Format(message, FormatCellAddress(column, row), importedValue, settingsValue));
        }

        /// <summary>
        /// Triggers the import warning event.
        /// </summary>
        /// <param name="message"></param>
        protected virtual void OnImportWarning(string message)
        {
            if (ImportWarning == null)
                return;

            ImportWarning(message);
        }

        /// <summary>
        /// Gets the setting elements from the import settings collection
        /// </summary>
        /// <param name="columnAddress">The setting column address</param>
        /// <param name="rowAddress">The setting row address</param>
        /// <returns>return the setting elements or null</returns>
        protected virtual List<ISetting> GetSettingElement(int columnAddress, int rowAddress)
        {
            // Lookup uses the same formatting as the dictionary keys, so both must follow the same
            // protocol.
            var tmpCellAddress = FormatCellAddress(columnAddress, rowAddress);
            if (SettingsDictionary.ContainsKey(tmpCellAddress))
                return SettingsDictionary[tmpCellAddress];

            return null;
        }

        /// <summary>
        /// Prepares a dictionary of settings that need to be inserted
        /// </summary>
        /// <param name="collection">settings collection</param>
        private void PrepareDictionarySettings(ISettingsCollection collection)
        {
            // Walks groups recursively so nested settings get flat address keys.
            for (int i = 0; i < collection.Count; i++)
            {
                var element = collection.GetChild(i);
                if (element == null)
                    continue;

                if (element.IsGroup)
                {
                    var elementAsGroup = element as ASettingsGroup;
                    if (elementAsGroup != null)
                        PrepareDictionarySettings(elementAsGroup);
                }
                else
                {
                    var elementAsSetting = element as ISetting;
                    if (elementAsSetting != null && CheckIfSettingIsImportable(elementAsSetting))
                    {
                        string key = FormatCellAddress(elementAsSetting.Column, elementAsSetting.Row);
                        // Several settings can share one address; they are kept together in one
                        // list.
                        if (!(SettingsDictionary.ContainsKey(key)))
                        {
                            var settingsList = new List<ISetting>();
                            settingsList.Add(elementAsSetting);
                            SettingsDictionary.Add(key, settingsList);
                        }
                        else
                        {
                            SettingsDictionary[key].Add(elementAsSetting);
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Check if the setting from the file is importable into the settings file.
        /// </summary>
        /// <param name="setting">A setting</param>
        /// <returns>true if is importable, else false.</returns>
        private bool CheckIfSettingIsImportable(ISetting setting)
        {
            ProtocolTypeEnum protocolType = this.properties.ProtocolType;
            switch (protocolType)
            {
                case ProtocolTypeEnum.Courier:
                case ProtocolTypeEnum.IEC103:
                    return true;
                case ProtocolTypeEnum.Modbus:
                    // Modbus settings that are not exportable are never importable.
                    var tmpSetting = setting as IExportableSetting;
                    if (tmpSetting == null)
                        return false;

                    SettingAttributes attribute = tmpSetting.ExportAttributes;
                    bool isComposed = tmpSetting.ExportType == SettingType.Composed_Setting;

                    // Only settings that are both read-only and composed are skipped; uses the
                    // non-short-circuit &.
                    if ((attribute & SettingAttributes.Read_Only_Flag) == SettingAttributes.Read_Only_Flag & isComposed)
                        return false;
                    return true;
                default:
                    return false;
            }
        }

        /// <summary>
        /// Tries to parse the cellAddress, this cell's address divided by protocol type
        /// </summary>
        /// <param name="address">address text</param>
        /// <param name="column">output column</param>
        /// <param name="row">output row</param>
        /// <returns>true if parsing successful, otherwise returns false</returns>
        protected virtual bool TryParseCellAddress(string address, out int column, out int row)
        {
            column = -1;
            row = -1;
            // Hexadecimal IEC103 addresses take the "col.row" hex path; otherwise IEC103 is parsed
            // as decimal below.
            if (HexadecimalAddressFormat && this.properties.ProtocolType == ProtocolTypeEnum.IEC103)
            {
                try
                {
                    var addressSplited = address.Split('.');
                    // A missing part throws IndexOutOfRange and a bad digit FormatException; both
                    // give false. Extra parts are ignored.
                    column = System.Convert.ToInt32(addressSplited[0], 16);
                    row = System.Convert.ToInt32(addressSplited[1], 16);
                }
                catch (Exception)
                {
                    return false;
                }
            }
            else
            switch (this.properties.ProtocolType)
            {
                case ProtocolTypeEnum.Modbus:
                    try
                    {
                        // Modbus has one register number, stored in both outputs; for example
                        // "0010" gives 16 and 16.
                        row = column = System.Convert.ToInt32(address, 16);
                    }
                    catch (Exception)
                    {
                        return false;
                    }
                    break;
                case ProtocolTypeEnum.Courier:
                    try
                    {
                        var addressSplited = address.Split('.');
                        column = System.Convert.ToInt32(addressSplited[0], 16);
                        row = System.Convert.ToInt32(addressSplited[1], 16);
                    }
                    catch (Exception)
                    {
                        return false;
                    }
                    break;
                case ProtocolTypeEnum.IEC103:                    
                default:
                    var splitedAddress = address.Split('.');
                    // Exactly two decimal parts are required, for example "001.017" gives column 1
                    // and row 17.
                    if (splitedAddress.Length != 2 || !int.TryParse(splitedAddress[0], out column) ||
                        !int.TryParse(splitedAddress[1], out row))
                    {
                        return false;
                    }
                    break;
            }

            return true;
        }

        /// <summary>
        /// Formats the cellAddress text into protocol's cell address
        /// </summary>
        /// <param name="columnAddress">column address</param>
        /// <param name="rowAddress">row address</param>
        /// <returns>the formatted cell address</returns>
        protected virtual string FormatCellAddress(int columnAddress, int rowAddress)
        {
            string format;
            switch (properties.ProtocolType)
            {
                case ProtocolTypeEnum.IEC103:
                    // For example column 1 and row 17 give "001.017"; IEC103 keys are always
                    // decimal here even when the file used hex.
                    format = "{0:D3}.{1:D3}";
                    break;
                case ProtocolTypeEnum.Modbus:
                    // Only the column is written; for example 16 gives "0010".
                    format = "{0:X4}";
                    break;
                case ProtocolTypeEnum.Courier:
                    // For example column 10 and row 1 give "0A.01".
                    format = "{0:X2}.{1:X2}";
                    break;
                default:
                    format = "{0:D3}.{1:D3}";
                    break;
            }

            return string.Format(format, columnAddress, rowAddress);
        }

        /// <summary>
        /// Increments the number of imported settings counter
        /// </summary>
        protected virtual void IncrementNumberOfImportedSettings()
        {
            this.numberOfImportedSettings++;
        }

        /// <summary>
        /// Changes the progress percentage
        /// </summary>
        protected virtual void OnProgressChanged()
        {
            if (ProgressChanged != null)
            {
                // Integer percent, for example 5 of 20 settings gives 25; throws when the count to
                // import is zero.
                var perc = 100 * this.numberOfImportedSettings / this.numberOfSettingsToImport;
                ProgressChanged(perc);
            }

            // Lets the UI repaint and deliver the cancel click while the import runs on this
            // thread.
            Application.DoEvents();
        }

        /// <summary>
        /// Compares imported values from actual settings model with the settings file,
        /// also translates the version from courier models
        /// </summary>
        /// <param name="importedModel">imported model</param>
        /// <param name="fileModel">settings file model</param>
        /// <returns>if is compatible return true, otherwise returns false</returns>
        protected virtual bool CompareModels(string importedModel, string fileModel)
        {
            switch (this.properties.ProtocolType)
            {
                case ProtocolTypeEnum.Courier:
                    return CompareModelsCourier(importedModel, fileModel);
                case ProtocolTypeEnum.IEC103:
                    return CompareModelsIEC103(importedModel, fileModel);
                case ProtocolTypeEnum.Modbus:
                    return CompareModelsModbus(importedModel, fileModel);
                default:
                    return false;
            }
        }

        /// <summary>
        /// Compares imported values from actual settings model with the settings file
        /// for Modbus characteristics
        /// </summary>
        /// <param name="importedModel">imported model</param>
        /// <param name="fileModel">settings file model</param>
        /// <returns>if is compatible return true, otherwise returns false</returns>
        private bool CompareModelsModbus(string importedModel, string fileModel)
        {
            var importModelTmp = importedModel;
            var fileModelTmp = fileModel;

            // Both models empty count as a match; exactly one empty does not.
            if (string.IsNullOrEmpty(importModelTmp) && string.IsNullOrEmpty(fileModelTmp))
                return true;

            if (string.IsNullOrEmpty(importModelTmp) || string.IsNullOrEmpty(fileModelTmp))
                return false;

            // Ordinal match with no wildcards, case-sensitive.
            if (importModelTmp.CompareTo(fileModelTmp) != 0)
                return false;

            return true;
        }

        /// <summary>
        /// Compares imported values from actual settings model with the settings file
        /// for Courier characteristics
        /// </summary>
        /// <param name="importedModel">imported model</param>
        /// <param name="fileModel">settings file model</param>
        /// <returns>if is compatible return true, otherwise returns false</returns>
        private bool CompareModelsCourier(string importedModel, string fileModel)
        {

            var importModelTmp = importedModel;
            var fileModelTmp = fileModel;

            // remove characteristics (e.g. Model 6-V.x [19])
            int lastIndexOf = importModelTmp.LastIndexOf(" ");
            if (lastIndexOf != -1)
                importModelTmp = importModelTmp.Substring(0, lastIndexOf);

            // remove characteristics (e.g. Model 6-V.x [19])
            lastIndexOf = fileModelTmp.LastIndexOf(" ");
            if (lastIndexOf != -1)
                fileModelTmp = fileModelTmp.Substring(0, lastIndexOf);

            // '?' in either string matches any character at that position.
            if (this.CompareStrings(importModelTmp, fileModelTmp, '?'))
                return true;

            return false;
        }

        /// <summary>
        /// Compares imported values from actual settings model with the settings file
        /// for IEC103 characteristics
        /// </summary>
        /// <param name="importedModel">imported model</param>
        /// <param name="fileModel">settings file model</param>
        /// <returns>if is compatible return true, otherwise returns false</returns>
        private bool CompareModelsIEC103(string importedModel, string fileModel)
        {
            var importModelTmp = importedModel;
            var fileModelTmp = fileModel;

            // Text from the first "(" on is dropped, for example "P14N(x)" becomes "P14N"; a null
            // model throws.
            var parenthesisIndex = importModelTmp.IndexOf("(");

            if (parenthesisIndex != -1)
            {
                importModelTmp = importModelTmp.Substring(0, parenthesisIndex);
            }

            parenthesisIndex = fileModelTmp.IndexOf("(");

            if (parenthesisIndex != -1)
            {
                fileModelTmp = fileModelTmp.Substring(0, parenthesisIndex);
            }

            // 'P' in either model acts as the any-character wildcard.
            if (!CompareStrings(importModelTmp, fileModelTmp, 'P'))
            {
                return false;
            }

            return true;
        }

        /// <summary>
        /// Compares strings by a wildcard where a match may be any char.
        /// </summary>
        /// <param name="strA">string A</param>
        /// <param name="strB">stringB</param>
        /// <param name="wildcard">"any char" wildcard</param>
        /// <returns>if both are compatible return true, otherwise returns false</returns>
        private bool CompareStrings(string strA, string strB, char wildcard)
        {
            // Two empty or null strings match; a single empty one does not.
            if (string.IsNullOrEmpty(strA) || string.IsNullOrEmpty(strB))
            {
                if (string.IsNullOrEmpty(strA) && string.IsNullOrEmpty(strB))
                {
                    return true;
                }

                return false;
            }

            // Wildcards stand for one character each, so lengths must be equal.
            if (strA.Length != strB.Length)
            {
                return false;
            }

            for (int i = 0; i < strA.Length; i++)
            {
                if (strA[i] != wildcard && strB[i] != wildcard && strA[i] != strB[i])
                {
                    return false;
                }
            }

            return true;
        }
    }

    /// <summary>
    /// Class representing the parameters for import
    /// </summary>
    internal class ImporterProperties
    {        
        /// <summary>
        /// Protocol type
        /// </summary>
        internal ProtocolTypeEnum ProtocolType { get; set; }

        /// <summary>
        /// Settings file to be editted with the new values
        /// </summary>
        internal AFileSetting SettingsFile { get; set; }

        /// <summary>
        /// Input file path for import
        /// </summary>
        internal string InputFilePath { get; set; }

        /// <summary>
        /// The settings file device full model
        /// </summary>
        internal string DeviceFullModel { get; set; }
    }
}
