namespace Studio.Data.Facade.Settings.Import.Xml
{
    using Melrovex.Globalization;
    using System;
    using System.Collections.Generic;
    using System.IO;
    using System.Windows.Forms;
    using System.Xml;
    using Studio.Data.Facade.Settings.Export.XmlBased.Xml;
    using Common = Melrovex.Common;
    using Model = Studio.Data.Model;

    /// <summary>
    /// Provides methods for importing of the settings from selected XML document.
    /// </summary>
    internal class XmlImporter : AbstractImporter
    {
        /// <summary>
        /// The root node of document.
        /// It contains the information about application which created the XML document.
        /// </summary>
        private XmlElement m_settingsRoot;

        /// <summary>
        /// Provides access to model number of the selected relay in the XML document.
        /// </summary>
        private string m_modelNumber;

        #region Constructors...

        /// <summary>
        /// Initializes a new instance of the XmlImporter class.
        /// </summary>
        public XmlImporter(ImporterProperties properties) : base(properties) { }

        #endregion

        #region Methods...

        /// <summary>
        /// Checks the root structure of the selected XML document.
        /// </summary>
        /// <param name="documentRoot">The root node of the selected XML document.</param>
        /// <returns>true - document structure is valid; false - otherwise</returns>
        protected bool ParseDocumentRootStructure(XmlElement documentRoot)
        {
            /* Parse the 'Settings' node. */
            XmlNodeList settings = documentRoot.GetElementsByTagName(
                XmlIdentifiers.GetMarkupIdentifier(XmlMarkupType.Settings));
            // GetElementsByTagName searches the whole tree, so a 'Settings' element at any depth
            // counts; with none, the document is rejected before any field is set.
            if ((settings == null) || settings.Count < 1)
            {
                return false;
            }

            // Only the first 'Settings' element is used; every later lookup of 'Parameter'
            // elements is scoped to it.
            m_settingsRoot = (XmlElement)settings[0];
            // The address format is hexadecimal only when the attribute text is exactly "true", in
            // lower case; a missing attribute gives an empty string and so decimal addresses.
            string MittelFlag = m_settingsRoot.GetAttribute(
                XmlIdentifiers.GetMarkupIdentifier(XmlMarkupType.HexadecimalAddressFormat));
            HexadecimalAddressFormat = (MittelFlag == "true");

            // The 'Device' element is looked up from the document root, not from the settings
            // node, and only the first one found is used.
            XmlNodeList FileDevice = documentRoot.GetElementsByTagName("Device");
            if ((FileDevice == null) || FileDevice.Count < 1)
            {
                return false;
            }

            /* Read the IED model number. */
            ReadElement(FileDevice[0], XmlMarkupType.ModelNumber, out m_modelNumber);

            // A missing model number element still returns true here, leaving the model number
            // empty; the mismatch is then reported by the model check instead.
            return true;
        }

        /// <summary>
        /// Get value of inner text of specified XML element.
        /// </summary>
        /// <param name="node">Node of document which contains searching text.</param>
        /// <param name="type">Type of markup.</param>
        /// <param name="val">Value to lookup text in the specified XML element.</param>
        /// <returns>True if the element is found and false otherwise</returns>
        private bool ReadElement(XmlNode node, XmlMarkupType type, out string val)
        {
            // The out value is always set, so callers get an empty string rather than null when
            // the element is absent.
            val = string.Empty;
            // The parsed copy is never used for the lookup below; the relative XPath runs on the
            // original node.
            XmlDocument document = new XmlDocument();
            document.LoadXml(node.OuterXml);

            // "./" limits the search to direct children, so an element of the same name nested
            // deeper under the parameter is never read.
            XmlNodeList found = node.SelectNodes("./" + XmlIdentifiers.GetMarkupIdentifier(type));
            if ((found == null) || (found.Count < 1))
            {
                return false;
            }

            // InnerText joins the text of all descendants, and only the first matching child is
            // read.
            val = found[0].InnerText;
            return true;
        }

        /// <summary>
        /// Get value of specified attribute.
        /// </summary>
        /// <param name="node">Node of document which contains searching attribute.</param>
        /// <param name="type">Type of attribute.</param>
        /// <param name="state">Value of specified attribute.</param>
        /// <returns>True if the tag is found and false otherwise</returns>
        private bool ReadAttribute(XmlNode node, XmlMarkupType type, out string state)
        {
            // The out value is always set, so a missing attribute reads as an empty string.
            state = string.Empty;

            // node.Attributes is null for nodes that cannot carry attributes; callers pass only
            // elements.
            XmlNode attribute = node.Attributes.GetNamedItem(XmlIdentifiers.GetMarkupIdentifier(type));
            if (attribute != null)
            {
                state = attribute.Value;
                return true;
            }

            return false;
        }

        /// <summary>
        /// Get possible value from XML-document structure for specified XML element:
        /// user-defined settings with list of possible values.
        /// </summary>
        /// <param name="node">Node of document which contains searching text.</param>
        /// <param name="val">String which contains value separated by symbols "or" for user-defined values.</param>
        /// <returns>True if search was sucessfull.</returns>
        private bool ReadValueItems(XmlNode node, out string val)
        {
            // The result starts empty and each item adds a separator before its index, so the
            // string begins with a space. Example: indexes 1 and 3 with no operator give " or 1 or
            // 3".
            val = string.Empty;
            XmlDocument document = new XmlDocument();
            document.LoadXml(node.OuterXml);
            XmlNodeList foundValueItems = node.SelectNodes("./" + XmlIdentifiers.GetMarkupIdentifier(XmlMarkupType.ValueItems));
            if ((foundValueItems == null) || (foundValueItems.Count < 1))
            {
                return false;
            }

            // Only the first 'ValueItems' container is read, and only its direct 'ValueItem'
            // children.
            foundValueItems = foundValueItems[0].SelectNodes("./" + XmlIdentifiers.GetMarkupIdentifier(XmlMarkupType.ValueItem));

            foreach (XmlNode foundValueItem in foundValueItems)
            {
                // An item without an index attribute makes attriIndex null, so reading its Value
                // throws; the caller's handler then reports the whole setting as unreadable.
                XmlAttribute attriIndex = foundValueItem.Attributes[XmlIdentifiers.GetMarkupIdentifier(XmlMarkupType.Index)];
                XmlAttribute attriOperator = foundValueItem.Attributes[XmlIdentifiers.GetMarkupIdentifier(XmlMarkupType.Operator)];

                // Items with an empty index are skipped, and no separator is added for them.
                if (!string.IsNullOrEmpty(attriIndex.Value))
                {
                    // An explicit operator replaces the default "or" between items, for example "
                    // and 2".
                    if ((attriOperator != null) && (!string.IsNullOrEmpty(attriOperator.Value)))
                    {
                        val += " " + attriOperator.Value + " ";
                    }
                    else
                    {
                        val += " or ";
                    }

                    val += attriIndex.Value;
                }
            }

            return true;
        }

        /// <summary>
        /// Get value from XML-document structure for specified XML element:
        /// user-defined settings with enumeration of options.
        /// </summary>
        /// <param name="node">Node of document which contains searching text.</param>
        /// <param name="idx">Value which is used as an index of value in the list
        /// of options for user-defined settings.</param>
        /// <param name="val">A String contain a name of user-defined associate setting with
        /// specified index.</param>
        /// <returns>True if search was sucessfull.</returns>
        private bool ReadItem(XmlNode node, string idx, out string val)
        {
            val = string.Empty;

            // SelectNodes returns an empty list rather than null when nothing matches, so with no
            // items the loop is skipped and the result is false.
            XmlNodeList foundItems = node.SelectNodes("./Items/Item");
            if (foundItems == null)
            {
                return false;
            }

            foreach (XmlNode foundItem in foundItems)
            {
                XmlAttribute attribute = foundItem.Attributes[XmlIdentifiers.GetMarkupIdentifier(XmlMarkupType.Index)];
                // Indexes are compared as exact, case-sensitive strings, so "01" does not match
                // "1".
                if ((attribute != null) && (attribute.Value.CompareTo(idx) == 0))
                {
                    XmlAttribute attributeName = foundItem.Attributes[XmlIdentifiers.GetMarkupIdentifier(XmlMarkupType.Name)];
                    // A matching item with no name or an empty name is passed over, and the search
                    // goes on to later items with the same index.
                    if ((attributeName != null) && (!string.IsNullOrEmpty(attributeName.Value)))
                    {
                        val = attributeName.Value;
                        return true;
                    }
                }
            }

            return false;
        }

        /// <summary>
        /// Extracts String value from XML item config table, if value is not a number (item name)
        /// or value in form: Column.Row GroupName SettingName for numbers.
        /// </summary>
        /// <param name="node">XML node for selected setting.</param>
        /// <param name="idx">Value to find in XML file.</param>
        /// <param name="val">String to return.</param>
        /// <returns>True if value was found in XML or false otherwise.</returns>
        private bool ReadItemConfigTable(XmlNode node, string idx, out string val)
        {
            // Whether the lookup key is numeric decides the whole search: a number is matched
            // against the item index, anything else against the item name.
            bool isIndexANumber = TryConvertToDouble(idx, out double number);
            val = string.Empty;

            XmlNodeList foundItems = node.SelectNodes("./Items/Item");
            if (foundItems == null)
            {
                return false;
            }

            XmlNode foundItem = null;
            foreach (XmlNode item in foundItems)
            {
                XmlAttribute attribute = item.Attributes[XmlIdentifiers.GetMarkupIdentifier(XmlMarkupType.Index)];
                if (attribute != null)
                {
                    // For a numeric key the name is never looked at, so the first item whose index
                    // text equals the key is the match.
                    if (isIndexANumber)
                    {
                        if (attribute.Value.CompareTo(idx) != 0)
                        {
                            continue;
                        }

                        foundItem = item;
                        break;
                    }

                    /* There is no column in XML file.
                     * Index value of idx is searched. */
                    XmlAttribute attributeName = item.Attributes[XmlIdentifiers.GetMarkupIdentifier(XmlMarkupType.Name)];
                    // For a text key the name must match exactly and case-sensitively; items with
                    // an empty name can never match.
                    if ((attributeName != null) && (!string.IsNullOrEmpty(attributeName.Value)) && idx.CompareTo(attributeName.Value) == 0)
                    {
                        foundItem = item;
                        break;
                    }
                }
            }

            if (foundItem == null)
            {
                return false;
            }

            // An item with no name fails the lookup even when its index matched.
            XmlAttribute attributeName2 = foundItem.Attributes[XmlIdentifiers.GetMarkupIdentifier(XmlMarkupType.Name)];
            if ((attributeName2 == null) || (string.IsNullOrEmpty(attributeName2.Value)))
            {
                return false;
            }

            // A text key returns only the name; group, column and row are required only for
            // numeric keys.
            if (!isIndexANumber)
            {
                val = attributeName2.Value;
                return true;
            }

            XmlAttribute attrGroup = foundItem.Attributes[XmlIdentifiers.GetMarkupIdentifier(XmlMarkupType.Group)];
            if ((attrGroup == null) || (string.IsNullOrEmpty(attrGroup.Value)))
            {
                return false;
            }

            XmlAttribute attrCol = foundItem.Attributes[XmlIdentifiers.GetMarkupIdentifier(XmlMarkupType.Column)];
            if ((attrCol == null) || (string.IsNullOrEmpty(attrCol.Value)))
            {
                return false;
            }

            XmlAttribute attrRow = foundItem.Attributes[XmlIdentifiers.GetMarkupIdentifier(XmlMarkupType.Row)];
            if ((attrRow == null) || (string.IsNullOrEmpty(attrRow.Value)))
            {
                return false;
            }

            // The D3 format specifier has no effect on string arguments, so column and row appear
            // exactly as written in the file; for example column "1", row "20", group "G1" and
            // name "Trip" give "1.20 G1 Trip".
            val = string.Format("{0:D3}.{1:D3} {2} {3}", attrCol.Value, attrRow.Value, attrGroup.Value, attributeName2.Value);
            return true;
        }

        #region AbstractImporter's members

        /// <summary>
        /// Parse the header of XML-document.
        /// </summary>
        /// <returns>true - header was parsed successfuly; false - otherwise</returns>
        protected override bool CheckFullModelHeader()
        {
            try
            {
                /* Check 'Device' node`s value and get model number value. */
                string FileModel = m_modelNumber;

                // The model number read during structure parsing is compared with the connected
                // device's full model; an empty number read from the file goes through the same
                // comparison.
                bool equalModels = CompareModels(FileModel, properties.DeviceFullModel);

                /* Check the container. */
                if ((!equalModels))
                {
                    /* Notify the model mismatch. */
                    OnImportWarning(LanguageResources.GetString("ModelNumbersMismatch"));
                }

                // A mismatch both warns and returns false, so the caller can stop before any
                // setting is touched.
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
        /// Tries to convert a string representation of a number to its double-precision
        /// floating-point number equivalent. A return value indicates whether the conversion
        /// succeeded or failed.
        /// </summary>
        /// <param name="value">A string containing a number to convert.</param>
        /// <param name="result">When this method returns, contains the double-precision floating-point number
        /// equivalent of the s parameter, if the conversion succeeded, or NaN if the conversion failed.
        /// This parameter is passed uninitialized; any value originally supplied in result will be overwritten.</param>
        /// <returns>True if s was converted successfully; otherwise, false.</returns>
        protected virtual bool TryConvertToDouble(string value, out double result)
        {
            // A null value gives NaN and false without calling the parser.
            if (value == null)
            {
                result = double.NaN;
                return false;
            }

            /* remove any leading or trailing whitespace(s) */
            value = value.Trim();

            /* replace comma with dot '.' */
            value = value.Replace(',', '.');

            /* get the number */
            return double.TryParse(value, System.Globalization.NumberStyles.Any, numberFormatInfo, out result);
        }

        /// <summary>
        /// Transform value from user readable XMLformat to value readable by SSP.
        /// </summary>
        /// <param name="value">Value to transform.</param>
        /// <returns>Transformed value.</returns>
        protected string TransformValue(string value)
        {
            /* Test if setting value is valid numeric value. */
            if (!TryConvertToDouble(value, out double convertedValue))
            {
                /* Value is not valid numeric, can't transform, send back as is. */
                return value;
            }

            /* Transform valid numeric value for specified language. */
            return convertedValue.ToString(numberFormatInfo);
        }

        /// <summary>
        /// Parses a data structure of XML-document, retrieves a setting value from the file
        /// and inserts it to the device`s data model according the setting name.
        /// </summary>
        /// <returns>True if setting data parsed and inserted successfully, false otherwise.</returns>
        protected override bool ReadAndInsertSettings()
        {
            // Despite its name, this flag is set when a setting could not be read, and it makes
            // the method return false after the loop has finished.
            bool complete = false;

            // Parameters are taken from the whole subtree under the settings node, in document
            // order; the count used for progress is taken the same way.
            foreach (XmlNode settings in m_settingsRoot.GetElementsByTagName("Parameter"))
            {
                /* Check cancelation of the operation. */
                if (OperationCancelled)
                {
                    // Cancelling stops at once, leaving settings imported so far in the model.
                    return false;
                }

                /* Increment the number of imported settings and set progress. */
                IncrementNumberOfImportedSettings();
                // Progress counts every parameter, including those later skipped with a warning,
                // so the total matches GetNumberOfSettingToImport.
                OnProgressChanged();


                /* Retrieve column and row information */
                ReadElement(settings, XmlMarkupType.Column, out string column);
                ReadElement(settings, XmlMarkupType.Row, out string row);

                // Column and row are joined with a dot to make one address; if either element is
                // missing, the address looks like "5." and fails to parse, and only a warning is
                // issued.
                if (!TryParseCellAddress(column + "." + row, out int currentCGroup, out int currentSGroup))
                {
                    OnImportWarning(string.Format(LanguageResources.GetString("XTheFormatOfTheSettingAddressIsIncorrect"), (column + "." + row)));
                    continue;
                }

                // One address can map to several settings; each one gets the same value from the
                // file.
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

                    // These reads do not depend on the setting, so they give the same result on
                    // every pass of the inner loop.
                    ReadElement(settings, XmlMarkupType.Value, out string SettingValue);
                    ReadElement(settings, XmlMarkupType.ValuePresentation, out string SettingValuePresentation);
                    ReadAttribute(settings, XmlMarkupType.State, out string SettingState);

                    try
                    {
                        ReadValueItems(settings, out string SettingValueItems);

                        /* Retrieve setting type */
                        ReadAttribute(settings, XmlMarkupType.Type, out string SettingType);

                        // Parsing the type ignores case; a missing type attribute gives an empty
                        // string, which makes Enum.Parse throw and sends the setting to the
                        // read-error branch.
                        param.Type = (Model.Settings.SettingType)Enum.Parse(typeof(Model.Settings.SettingType), SettingType, ignoreCase: true);

                        string val = null;
                        switch (param.Type)
                        {
                            case Model.Settings.SettingType.Bit:
                                val = SettingValue;
                                break;

                            case Model.Settings.SettingType.Integer:
                            case Model.Settings.SettingType.Float:
                            case Model.Settings.SettingType.IntScaler:
                                /* Check is setting in state "Blocked state" or "Not measured state" */
                                if (!String.IsNullOrEmpty(SettingState))
                                {
                                    // Blocked and not-measured states skip unit handling; the
                                    // stored value is preferred and the presentation text is used
                                    // only when no value is present.
                                    if ((SettingState == "blocked") || (SettingState == "notMeasured"))
                                    {
                                        /* It is not need to process further. */
                                        val = SettingValue;

                                        if (!string.IsNullOrEmpty(val))
                                        {
                                            break;
                                        }

                                        val = SettingValuePresentation;
                                        break;
                                    }
                                }

                                /* Retrieve unit if exists. */
                                ReadElement(settings, XmlMarkupType.Unit, out string SettingUnit);

                                /* Debug unit old settings file fix. */
                                string numberPresVal = string.Empty;

                                // With a unit present, the text before the last space in the
                                // presentation is taken as the number, for example "12.5 A" gives
                                // "12.5". Text with no space, or a space only at position 0, gives
                                // nothing.
                                if (!string.IsNullOrEmpty(SettingUnit))
                                {
                                    // SettingValuePresentation comes from ReadElement and is never
                                    // null, so LastIndexOf is safe here.
                                    int unitPos = SettingValuePresentation.LastIndexOf(' ');

                                    if (unitPos > 0)
                                    {
                                        string numberPres = SettingValuePresentation.Substring(0, unitPos);

                                        if (TryConvertToDouble(numberPres, out double unused))
                                        {
                                            numberPresVal = numberPres;
                                        }
                                    }
                                }

                                // An explicit value always takes priority; the presentation is
                                // used only when the value element is empty or missing.
                                if (string.IsNullOrEmpty(SettingValue))
                                {
                                    /* There is no value, so value is read from presentation */
                                    if (string.IsNullOrEmpty(numberPresVal))
                                    {
                                        // With no unit, or no usable number before the unit, the
                                        // whole presentation text is passed on. TransformValue
                                        // returns it unchanged when it is not numeric.
                                        numberPresVal = SettingValuePresentation;
                                    }

                                    SettingValue = TransformValue(numberPresVal);
                                }

                                /* No need to transform, same for all languages. */
                                val = SettingValue;
                                break;

                            case Model.Settings.SettingType.List:
                                /* Get text of value from 'Items' element by index of value. */
                                ReadItem(settings, SettingValue, out val);
                                break;

                            case Model.Settings.SettingType.ConfigTable:
                                /* Get the text of an item from the 'Config table' element by index of value.
                                 * Searching row can also contain string value. */
                                ReadItemConfigTable(settings, (!string.IsNullOrEmpty(SettingValue)) ? SettingValue : SettingValuePresentation, // setting
                                    out val);                                                                                                  // out
                                break;

                            case Model.Settings.SettingType.Virtual:
                                /* Do not parse. This type valid only for export purposes. */
                                if (!string.IsNullOrEmpty(SettingValuePresentation))
                                {
                                    // val stays null when the presentation is empty, and becomes
                                    // an empty string below.
                                    val = SettingValuePresentation;
                                }

                                break;

                            case Model.Settings.SettingType.Date:
                                /* Get the text of value. */
                                ReadItem(settings, SettingValue, out val);
                                break;

                            case Model.Settings.SettingType.IPAddress:
                                /* No need to parse. Value is in presentation. */
                                val = SettingValuePresentation;
                                break;

                            case Model.Settings.SettingType.MACAddress:
                                /* No need to parse. Value is in presentation. */
                                val = SettingValuePresentation;
                                break;
                        }

                        /* Put data to the context graphic symbol. */
                        param.Value = (val == null) ? string.Empty : val;

                        /* User defined setting items (used only for parameters of possible types UserDefined) */
                        param.ValueItems = (SettingValueItems == null) ? string.Empty : SettingValueItems;

                    }
                    catch (Exception /* exception */)
                    {
                        // Read errors mark the whole import as failed but do not stop it, so the
                        // rest of the parameters are still applied.
                        complete = true;
                        /* Notify the invalid format of setting */
                        OnImportCellWarning(LanguageResources.GetString("XErrorReadingSettingFromAFile"), currentCGroup, currentSGroup);
                        continue;
                    }

                    // A setting that cannot take imported values gets the same mismatch warning as
                    // a rejected value.
                    if (importableSetting != null)
                    {
                        try
                        {
                            /* Insert setting value to the data model. */
                            if (!importableSetting.ImportParameters(param))
                            {
                                /* Notify the wrong value. */
                                string importInfoActual = null, importInfoExpected = null;
                                // The unit is appended only when the setting has one, so the
                                // message shows the imported value as "value unit".
                                if (string.IsNullOrEmpty(setting.Unit))
                                {
                                    importInfoActual = param.Value;
                                }
                                else
                                {
                                    importInfoActual = $"{param.Value} {Common.Conversion.MapProturaSymbolsToUnicode(setting.Unit).Trim()}";
                                }

                                importInfoExpected = Common.Conversion.MapProturaSymbolsToUnicode(setting.ValuePresentation).Trim();

                                OnImportCellWarning(LanguageResources.GetString("XTheValueOfTheImportedFileIsYTheValueInTheSettingsFileIsZ"), currentCGroup, currentSGroup,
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
                                importInfoActual = $"{param.Value} {Common.Conversion.MapProturaSymbolsToUnicode(setting.Unit).Trim()}";
                            }

                            importInfoExpected = Common.Conversion.MapProturaSymbolsToUnicode(setting.ValuePresentation).Trim();

                            OnImportCellWarning(
                                LanguageResources.GetString("XTheValueOfTheImportedFileIsYTheValueInTheSettingsFileIsZ"),
                                    currentCGroup,
                                    currentSGroup,
                                    importedValue: (string.IsNullOrEmpty(param.ValueItems) ? importInfoActual : param.ValueItems),
                                    settingsValue: importInfoExpected);
                            // An exception from the model is treated like a rejected value: it is
                            // reported but does not fail the import.
                            continue;
                        }
                    }
                    else
                    {
                        string importInfoActual = null, importInfoExpected = null;
                        if (string.IsNullOrEmpty(setting.Unit))
                        {
                            importInfoActual = param.Value;
                        }
                        else
                        {
                            importInfoActual = $"{param.Value} {Common.Conversion.MapProturaSymbolsToUnicode(setting.Unit).Trim()}";
                        }

                        importInfoExpected = Common.Conversion.MapProturaSymbolsToUnicode(setting.ValuePresentation).Trim();

                        OnImportCellWarning(
                            LanguageResources.GetString("XTheValueOfTheImportedFileIsYTheValueInTheSettingsFileIsZ"),
                                currentCGroup,
                                currentSGroup,
                                importedValue: string.IsNullOrEmpty(param.ValueItems) ? importInfoActual : param.ValueItems,
                                settingsValue: importInfoExpected);
                    }
                }
            }

            // Any read error makes the result false even though the other settings were applied.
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
            /* Retrieve the number of setting which supposed to be modified in the data model. */
            return m_settingsRoot.GetElementsByTagName("Parameter").Count;
        }

        /// <summary>
        /// Parses a file structure, checks their against DOM and prepares all common data for further operations.
        /// </summary>
        /// <returns>True if the operation completed successfully, false otherwise.</returns>
        protected override bool ReadFileStructure()
        {
            try
            {
                /* Retrieve the top container. */
                XmlDocument document = new XmlDocument();
                // Load throws on malformed XML; that lands in the general handler and is reported
                // as an invalid structure.
                document.Load(properties.InputFilePath);
                // A document without a 'Settings' or 'Device' element returns false with no
                // warning.
                return ParseDocumentRootStructure(document.DocumentElement);
            }
            catch (IOException /* exception */)
            {
                /* Notify the system or I/O error. */
                OnImportWarning(LanguageResources.GetString("ProcessError"));
            }
            catch (Exception /* exception */)
            {
                /* Notify the wrong structure of the document. */
                OnImportWarning(LanguageResources.GetString("InvalidDocumentStructure"));
            }

            // Both handlers already warned, so the caller only needs the false result.
            return false;
        }

        #endregion AbstractImporter's members

        #endregion Methods...
    }
}
