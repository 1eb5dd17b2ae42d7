namespace Studio.Data.Facade.Settings.Import.Xls
{
    using System;
    using System.Collections.Generic;
    using System.Globalization;
    using System.IO;
    using System.Windows.Forms;
    using Syncfusion.XlsIO;
    using Melrovex.Globalization;
    using Model = Studio.Data.Model;
    using Common = Melrovex.Common;

    /// <summary>
    /// Provides methods for importing of the settings from selected XLS document.
    /// </summary>
    internal class XlsImporter : AbstractImporter
    {
        #region Constants...

        /// <summary>
        /// Index of the worksheet with the relay information.
        /// </summary>
        private const int INDEX_OF_RELAY_WORKSHEET = 0;

        /// <summary>
        /// Index of the worksheet with the first group of settings.
        /// </summary>
        private const int INDEX_OF_FIRST_SETTINGS_WORKSHEET = 1;

        /// <summary>
        /// Minimum count of worksheets in the XLS-document.
        /// </summary>
        private const int MIN_COUNT_OF_WORKSHEET_IN_DOCUMENT = 2;

        /// <summary>
        /// Index of row with the flag of hexadecimal format.
        /// </summary>
        private const int INDEX_ROW_HEXADECIMAL_FLAG = 9;

        /// <summary>
        /// Index of column with the flag of hexadecimal format.
        /// </summary>
        private const int INDEX_COLUMN_HEXADECIMAL_FLAG = 2;

        /// <summary>
        /// Index of row with the model number.
        /// </summary>
        private const int INDEX_ROW_MODEL_NUMBER = 4;

        /// <summary>
        /// Index of column with the model number.
        /// </summary>
        private const int INDEX_COLUMN_MODEL_NUMBER = 2;

        /// <summary>
        /// Index of row with the format version.
        /// </summary>
        private const int INDEX_ROW_FORMAT_VERSION = 2;

        /// <summary>
        /// Index of column with the format version.
        /// </summary>
        private const int INDEX_COLUMN_FORMAT_VERSION = 2;

        /// <summary>
        /// Index of a column with setting addresses.
        /// </summary>
        private const int INDEX_COLUMN_ADDRESS = 1;

        /// <summary>
        /// Index of a column with setting values.
        /// </summary>
        private const int INDEX_COLUMN_VALUE = 3;

        /// <summary>
        /// Index of a column with setting type.
        /// </summary>
        private const int INDEX_COLUMN_TYPE = 4;
        /// <summary>
        /// The version is compared as text. A numeric cell is first formatted with one decimal
        /// place, so a cell holding 1.1 matches, while "1.10" typed as text does not.
        /// </summary>
        private const string LAST_SUPPORTED_FORMAT_VERSION = "1.1";
        /// <summary>
        /// Listed old versions can still be imported after the user confirms; any other version is
        /// refused.
        /// </summary>
        private readonly IList<string> OLD_FORMAT_VERSION = new List<string> { { "1" }, { "1.0" } }.AsReadOnly();
        #endregion

        #region Variables...

        /// <summary>
        /// Variable stores a reference to the opened XLS-document - file to parse.
        /// </summary>
        private IWorkbook workbook;

        #endregion Variables...

        #region Constructors...

        /// <summary>
        /// Initializes a new instance of the XlsImporter class.
        /// </summary>
        public XlsImporter(ImporterProperties properties) : base(properties) { }

        #endregion

        #region Methods...

        #region AbstractImporter's members

        /// <summary>
        /// Parses a file structure, checks their against DOM and prepares all common data for further operations.
        /// </summary>
        /// <returns>True if the operation completed successfully, false otherwise.</returns>
        protected override bool ReadFileStructure()
        {
            try
            {
                /* Retrieve spreadsheet document. */
                workbook = ExcelUtils.Open(properties.InputFilePath);

                /* Check whether the workbook is valid, i.e.
                 * - The names of worksheets are correct.
                 * - The number of worksheets is more than (INDEX_OF_FIRST_SETTINGS_WORKSHEET + 1).
                 */
                if (CheckIfWorkbookIsValid())
                {
                    if (CheckIfFormatVersionIsSupported())
                    {
                        /* Get state of hexadecimal format flag
                         * and apply to default worksheet settings. */
                        HexadecimalAddressFormat = workbook.Worksheets[INDEX_OF_RELAY_WORKSHEET].Range[INDEX_ROW_HEXADECIMAL_FLAG, INDEX_COLUMN_HEXADECIMAL_FLAG].Number == 1.0d;

                        /* Returning true to continue file parsing. */
                        return true;
                    }
                    else
                    {
                        OnImportWarning(LanguageResources.GetString("TheFileFormatVersionIsNotSupported"));
                    }
                }
                else
                {
                    /* Worksheets were not found or the number of worksheet is incorrect. */
                    OnImportWarning(LanguageResources.GetString("RelayOrSettingsWorksheetNotFound"));
                }
            }
            catch (IOException /* io */)
            {
                /* Notify the system or I/O error. */
                OnImportWarning(LanguageResources.GetString("ProcessError"));
            }
            catch (Exception /* exception */)
            {
                /* Notify the wrong structure of the document. */
                OnImportWarning(LanguageResources.GetString("InvalidDocumentStructure"));
            }

            /* Release the document when the import cannot continue. */
            if (workbook != null)
            {
                workbook.Close();
                ExcelUtils.Close();
            }
            return false;
        }

        private bool CheckIfWorkbookIsValid()
        {
            // The sheet order is fixed: sheet 0 must be named exactly "Relay" and sheet 1 need
            // only contain "Settings". Further sheets are read as settings without checking their
            // names.
            return workbook != null &&
                        workbook.Worksheets.Count >= MIN_COUNT_OF_WORKSHEET_IN_DOCUMENT &&
                        workbook.Worksheets[INDEX_OF_RELAY_WORKSHEET].Name.Equals("Relay") &&
                        workbook.Worksheets[INDEX_OF_FIRST_SETTINGS_WORKSHEET].Name.Contains("Settings");
        }

        private bool CheckIfFormatVersionIsSupported()
        {
            // A numeric cell is formatted with invariant culture so that 1 becomes "1.0" and
            // matches the list regardless of the user's locale; a text cell is compared as
            // written.
            string actualFormatVersion = workbook.Worksheets[INDEX_OF_RELAY_WORKSHEET].Range[INDEX_ROW_FORMAT_VERSION, INDEX_COLUMN_FORMAT_VERSION].HasNumber ? workbook.Worksheets[INDEX_OF_RELAY_WORKSHEET].Range[INDEX_ROW_FORMAT_VERSION, INDEX_COLUMN_FORMAT_VERSION].Number.ToString("0.0", CultureInfo.InvariantCulture) : workbook.Worksheets[INDEX_OF_RELAY_WORKSHEET].Range[INDEX_ROW_FORMAT_VERSION, INDEX_COLUMN_FORMAT_VERSION].Text;

            if (actualFormatVersion == LAST_SUPPORTED_FORMAT_VERSION)
            {
                return true;
            }
            else if (OLD_FORMAT_VERSION.Contains(actualFormatVersion))
            {
                // This blocks the import until the user answers; only an explicit Yes continues.
                string userMessage = string.Format("{0} {1} {2}{3}{4}{5}{6}{7}",
                    string.Format(LanguageResources.GetString("DetectedObsoleteDataFormat"), actualFormatVersion),
                    string.Format(LanguageResources.GetString("UpToDateFormatVersionIs"), LAST_SUPPORTED_FORMAT_VERSION),
                    LanguageResources.GetString("ObsoleteDataFormatIsKnownToContainIncompleteInformation"),
                    Environment.NewLine,
                    LanguageResources.GetString("ItIsRecommendedToRepeatDataExportProcessUsingCurrentVersion"),
                    Environment.NewLine,
                    Environment.NewLine,
                    LanguageResources.GetString("DoYouWishToContinueTheImportProcess"));

                if (DialogResult.Yes == WaitForUserChoice(userMessage, BackgroundChoiceButtons.YesNo, false))
                {
                    // The user's answer is logged either way, so the import report shows why the
                    // import went on or stopped.
                    ImportWarning(string.Format("{0}: {1}", LanguageResources.GetString("UserChoice"), LanguageResources.GetString("Yes")));
                    return true;
                }
                else
                {
                    ImportWarning(string.Format("{0}: {1}", LanguageResources.GetString("UserChoice"), LanguageResources.GetString("No")));
                }
            }

            return false;
        }

        /// <summary>
        /// Parse header of XLS-document.
        /// </summary>
        /// <returns>true - header was parsed successfuly; false - otherwise</returns>
        protected override bool CheckFullModelHeader()
        {
            try
            {
                /* Check 'Device' node`s value and get model number value. */
                string FileModel = workbook.Worksheets[INDEX_OF_RELAY_WORKSHEET].GetText(INDEX_ROW_MODEL_NUMBER, INDEX_COLUMN_MODEL_NUMBER);

                bool equalModels = CompareModels(FileModel, properties.DeviceFullModel);

                /* Check the container. */
                if ((!equalModels))
                {
                    /* Notify the model mismatch. */
                    OnImportWarning(LanguageResources.GetString("ModelNumbersMismatch"));
                }

                return equalModels;
            }
            catch (Exception /* exception */)
            {
                /* Local function of notifications. */
                OnImportWarning(LanguageResources.GetString("InvalidDocumentStructure"));
            }

            return false;
        }

        /// <summary>
        /// Parses a data structure of XLS-document, retrieves a setting value from the file
        /// and inserts it to the device`s data model according the setting name.
        /// </summary>
        /// <returns>True if setting data parsed and inserted successfully, false otherwise.</returns>
        protected override bool ReadAndInsertSettings()
        {
            bool complete = false;

            /* Process the worksheet of device settings. */
            for (int worksheetIndex = INDEX_OF_FIRST_SETTINGS_WORKSHEET; worksheetIndex < workbook.Worksheets.Count; ++worksheetIndex)
            {

                /* Get the worksheet by the index. */
                Syncfusion.XlsIO.IWorksheet worksheet = workbook.Worksheets[worksheetIndex];

                /* Get the number of rows. */
                int rowCount = worksheet.Rows.Length;
                /* Get the value and create the editable graphic symbol. */
                for (int rowIndex = 1; rowIndex <= rowCount; rowIndex++)
                {
                    /* Check cancelation of the operation. */
                    if (OperationCancelled)
                    {
                        workbook.Close();
                        ExcelUtils.Close();
                        return false;
                    }

                    /* Increment the number of imported settings and set progress. */
                    IncrementNumberOfImportedSettings();
                    OnProgressChanged();

                    /* Retrieve default address information of the setting. */
                    IRange range = worksheet.Range[rowIndex, INDEX_COLUMN_ADDRESS];

                    // Rows whose address cell is not text are skipped silently, which drops
                    // headers, blank rows and addresses typed as numbers.
                    if (!range.HasString)
                    {
                        continue;
                    }

                    // Addresses come from a single cell, unlike the XML form where column and row
                    // are separate.
                    if (!TryParseCellAddress(range.Text, out int currentCGroup, out int currentSGroup))
                    {
                        OnImportWarning(string.Format(LanguageResources.GetString("XTheFormatOfTheSettingAddressIsIncorrect"), range.Text));
                        continue;
                    }

                    IList<Driver.ISetting> settingElement = GetSettingElement(currentCGroup, currentSGroup);
                    if (settingElement == null)
                    {
                        /* Notify the invalid setting. */
                        OnImportCellWarning(LanguageResources.GetString("XAddressNotFoundInTheSettingsFile"), currentCGroup, currentSGroup);
                        continue;
                    }

                    foreach (Driver.ISetting setting in settingElement)
                    {
                        Model.Settings.IImportableSetting importableSetting = setting as Model.Settings.IImportableSetting;

                        Model.Settings.ImportableParameters param = new Model.Settings.ImportableParameters();

                        /* Retrieve value and type of the setting from the file. */
                        try
                        {
                            /* Retrieve setting type */
                            param.Type = (Model.Settings.SettingType)Enum.Parse(
                                    typeof(Model.Settings.SettingType),
                                    worksheet.Range[rowIndex, INDEX_COLUMN_TYPE].Text);

                            /* Retrieve user's readable setting value. */
                            var val = (!(worksheet.Range[rowIndex, INDEX_COLUMN_VALUE].HasNumber) ?
                                worksheet.Range[rowIndex, INDEX_COLUMN_VALUE].Text :
                                worksheet.Range[rowIndex, INDEX_COLUMN_VALUE].Number.ToString(numberFormatInfo));

                            /* Put data to the context graphic symbol. */
                            param.Value = (val == null) ? string.Empty : val;

                            /* User defined setting items (used only for parameters of possible types UserDefined) */
                            param.ValueItems = (worksheet.Range[rowIndex, 10].Text == null) ? string.Empty : worksheet.Range[rowIndex, 10].Text;
                        }
                        catch (Exception /* exception */)
                        {
                            // Despite its name, this flag is set when a setting could not be read,
                            // and it turns the final result into false after every sheet has been
                            // processed.
                            complete = true;

                            /* Notify the invalid format of setting. */
                            OnImportCellWarning(LanguageResources.GetString("XErrorReadingSettingFromAFile"), currentCGroup, currentSGroup);

                            continue;
                        }

                        /* Check existence of the graphic symbol and push value to the settings tree. */
                        if (importableSetting != null)
                        {
                            /* Placing different setting values to a connected symbol. */
                            try
                            {
                                /* Insert setting value to the data model. */
                                if (!importableSetting.ImportParameters(param))
                                {
                                    /* Notify the wrong value. */
                                    string importInfoActual = null, importInfoExpected = null;
                                    if (string.IsNullOrEmpty(setting.Unit))
                                    {
                                        importInfoActual = param.Value;
                                    }
                                    else
                                    {
                                        importInfoActual = string.Format("{0} {1}", param.Value, Common.Conversion.MapProturaSymbolsToUnicode(setting.Unit).Trim());
                                    }

                                    importInfoExpected = Common.Conversion.MapProturaSymbolsToUnicode(setting.ValuePresentation).Trim();

                                    OnImportCellWarning(LanguageResources.GetString("XTheValueOfTheImportedFileIsYTheValueInTheSettingsFileIsZ"),
                                        currentCGroup, currentSGroup,
                                        string.IsNullOrEmpty(param.ValueItems) ? importInfoActual : param.ValueItems, importInfoExpected);
                                }
                            }
                            catch (Exception /* exception */)
                            {
                                /* Notify the wrong value. */
                                string importInfoActual = null, importInfoExpected = null;
                                if (string.IsNullOrEmpty(setting.Unit))
                                {
                                    importInfoActual = param.Value;
                                }
                                else
                                {
                                    importInfoActual = string.Format("{0} {1}", param.Value, Common.Conversion.MapProturaSymbolsToUnicode(setting.Unit).Trim());
                                }

                                importInfoExpected = Common.Conversion.MapProturaSymbolsToUnicode(setting.ValuePresentation).Trim();

                                OnImportCellWarning(LanguageResources.GetString("XTheValueOfTheImportedFileIsYTheValueInTheSettingsFileIsZ"),
                                    currentCGroup, currentSGroup,
                                    string.IsNullOrEmpty(param.ValueItems) ? importInfoActual : param.ValueItems, importInfoExpected);
                                // An exception from the model is reported like a rejected value
                                // and does not fail the import.
                                continue;
                            }
                        }
                        else
                        {
                            /* Notify the wrong value. */
                            string importInfoActual = null, importInfoExpected = null;
                            if (string.IsNullOrEmpty(setting.Unit))
                            {
                                importInfoActual = param.Value;
                            }
                            else
                            {
                                importInfoActual = string.Format("{0} {1}", param.Value, Common.Conversion.MapProturaSymbolsToUnicode(setting.Unit).Trim());
                            }

                            importInfoExpected = Common.Conversion.MapProturaSymbolsToUnicode(setting.ValuePresentation).Trim();

                            OnImportCellWarning(LanguageResources.GetString("XTheValueOfTheImportedFileIsYTheValueInTheSettingsFileIsZ"),
                                currentCGroup, currentSGroup,
                                string.IsNullOrEmpty(param.ValueItems) ? importInfoActual : param.ValueItems, importInfoExpected);
                        }
                    }
                }
            }

            /* Close the workbook. */
            workbook.Close();

            /* Close the Excel application. */
            ExcelUtils.Close();

            if (complete)
            {
                return false;
            }

            /* Allow the interface to be repainted. */
            Application.DoEvents();

            return true;
        }

        /// <summary>
        /// Retrieves a number of settings which supposed to be imported.
        /// </summary>
        /// <returns>A number of setting to import.</returns>
        protected override int GetNumberOfSettingToImport()
        {
            int count = 0;

            /* Process the worksheet of device settings. */
            for (int worksheetIndex = INDEX_OF_FIRST_SETTINGS_WORKSHEET; worksheetIndex < workbook.Worksheets.Count; ++worksheetIndex)
            {
                // This counts the used rows on each settings sheet, matching the rows visited by
                // the import loop, skipped rows included.
                count += workbook.Worksheets[worksheetIndex].Rows.Length;
            }

            return count;
        }

        #endregion AbstractImporter's members

        #endregion Methods...
    }
}
