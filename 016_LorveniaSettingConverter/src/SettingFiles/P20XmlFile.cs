/*
 * Reads a P20 XML settings file into the converter's setting tree. IsValid accepts a path only
 * when it has an .xml extension and its Device/Protocol element equals "MODBUS". It records any
 * read failure in the caller's error collection instead of throwing. LoadSettingsInternally first
 * builds a Device group holding the model number, then walks Group elements recursively and turns
 * each Parameter element into a Setting keyed by its Column. Each new setting is added both to the
 * inherited settings dictionary and to its parent group. The Type attribute chooses the value kind
 * and the properties that are created, and binaryFlags also creates a sub-group of per-bit
 * settings. Progress steps are sized from the count of all Parameter descendants and advanced as
 * each Parameter element is visited.
 */
using System;
using System.Linq;
using System.Xml.Linq;
using Lorvenia.SettingConverter.Consts;
using Lorvenia.SettingConverter.Errors;
using Lorvenia.SettingConverter.Interface.SettingFiles;
using Lorvenia.SettingConverter.Properties;
using Lorvenia.SettingConverter.Rules;
using Lorvenia.SettingConverter.Rules.Units;

namespace Lorvenia.SettingConverter.SettingFiles
{
    /// <summary>
    /// Settings are stored twice: in the inherited settings dictionary keyed by ItemFullName, and
    /// in the inherited Root group tree. Identifiers are built from FileType plus a slash path.
    /// </summary>
    internal class P20XmlFile : SettingFile
    {
        // Constructor
        public P20XmlFile(string filePath) : base(filePath, SettingFileType.P20Xml, "Px20", "Px20")
        {
        }

        // Validate file   
        public static bool IsValid(string filePath, ErrorCollection errors)
        {
            // Starts false, so any path that does not reach the protocol match returns false.
            Boolean isValid = false;
            try
            {
                // Check extension
                string fileExtension = System.IO.Path.GetExtension(filePath).ToLowerInvariant();
                // The extension is lowercased before the ordinal compare, so "a.XML" gives ".xml"
                // and passes.
                if (string.CompareOrdinal(fileExtension, ".xml") == 0)
                {
                    // Check protocol
                    XElement root = XElement.Load(filePath);
                    // A missing Device or Protocol element yields a null protocol. CompareOrdinal
                    // then returns a non-zero value, so the file is rejected without an exception.
                    string protocol = root?.Element("Device")?.Element("Protocol")?.Value;
                    // The match is case-sensitive: "Modbus" is rejected.
                    if(string.CompareOrdinal(protocol, "MODBUS") == 0)
                    {
                        isValid = true;
                    }
                }
            }
            catch (Exception ex)
            {
                // Any exception, such as a missing file or malformed XML, is added to the caller's
                // collection with the path and message, and the file counts as invalid.
                errors.AddException(
                    Resources.AnExceptionOccurredWhileReadingTheFile,
                    new object[] { filePath, ex.Message });
                isValid = false;
            }

            // Only accepted files are logged. Rejections leave no log entry here.
            if (isValid == true)
            {
                // Log file type information
                Loggers.Info(Resources.FileIsAValidFile, filePath, Resources.P20XmlFileType);
            }

            return isValid;
        }

        #region Protected methods

        // Load file contents   
        protected override bool LoadSettingsInternally()
        {
            // There is no try block here, so load and parse exceptions propagate out of this
            // method.
            XElement root = XElement.Load(FilePath);

            // Device Information
            XElement eDevice = root?.Element("Device");
            // The Device group is built before anything else, and the rest of the file is
            // processed only when it loads.
            bool result = LoadDevice(eDevice, Root);
            if (result == true)
            {
                // Set number of setting to load and report progress
                int parameterCount = root.Descendants("Parameter").Count();
                // The count covers every Parameter descendant anywhere in the document, including
                // those under unnamed groups whose parameters are never visited.
                SetStepCount(parameterCount);

                // Groups are processed before the top-level parameters. A visible setting created
                // from a group therefore wins over a later top-level parameter with the same
                // Column.
                XElement eSettings = root?.Element("Settings");
                // Process groups
                foreach (XElement eGroup in eSettings.Elements("Group"))
                {
                    // Loading stops at the first failed group, and that failure becomes the
                    // method's result.
                    result = LoadGroup(eGroup, Root);
                    if (result == false)
                    {
                        break;
                    }
                }

                // Process parameters
                foreach (XElement eParameter in eSettings.Elements("Parameter"))
                {
                    // Report progress
                    PerformStep();

                    // Parse setting
                    result = LoadParameter(eParameter, Root);
                    if (result == false)
                    {
                        break;
                    }
                }
            }

            // This is false only if a group or parameter load reported failure.
            return result;
        }

        #endregion

        #region Private methods

        // Try to load device model number.   
        private bool LoadDevice(XElement element, SettingGroup parent)
        {
            // add new group 
            string name = "Device";
            // The group is added to Root directly. The parent argument only supplies the base
            // display name.
            SettingGroup group = new SettingGroup(name)
                {DisplayName = name, BaseDisplayName = parent.FullDisplayName};
            // don't care if the group was added or not
            Root.AddGroup(group);

            // Load identifier
            string value = element?.Element("ModelNumber")?.Value ;
            // The value is null when the Device or ModelNumber element is missing, and the Device
            // is still created with it.
            Device = new Device(value);
            // The return value is ignored, so an existing "/Device/ModelNumber" setting is kept
            // unchanged.
            AddSetting("ModelNumber", value, group);
            // LoadDevice returns true whatever the element contains.
            return true;
        }

        // Try to add setting
        private bool AddSetting(string name, string value, SettingGroup parent)
        {
            // Returns false and changes nothing when the identifier is already in settings, so the
            // first definition is kept.
            bool result = false;

            // Create setting identifier
            IItemId identifier = CreateSettingIdentifier(parent.Name, name);

            // Check if setting already exists
            if (!this.settings.ContainsKey(identifier.ItemFullName))
            {
                // Create setting
                Setting setting =
                    new Setting(identifier, FilePrefix, name, true)
                    {
                        DisplayName = name, 
                        BaseDisplayName = parent.FullDisplayName,
                        ValueType = SettingValueType.Text
                    };

                // Create properties
                SettingScalarProperty propValue = new SettingScalarProperty(setting, "Value", value, true);

                // Add properties to settings
                setting.AddProperty(propValue);

                // Add setting to file
                this.settings.Add(setting.Id.ItemFullName, setting);

                // Add setting to parent group
                parent.AddSetting(setting);

                // True means the setting was added both to the file dictionary and to the parent
                // group.
                result = true;
            }

            return result;
        }

        // Try to load group.   
        private bool LoadGroup(XElement element, SettingGroup parent)
        {
            // Validate group existence
            if (element != null)
            {
                // Load group name
                string name = element.Attribute("Name")?.Value;
                // The group is created and added to the parent even when its Name attribute is
                // missing.
                SettingGroup group = new SettingGroup(name)
                    {DisplayName = name, BaseDisplayName = parent.FullDisplayName};
                // don't care if the group was added or not
                // probably it already exists and it's not necessary to display the error message
                parent.AddGroup(group);

                // An unnamed group contributes nothing further: its sub-groups and parameters are
                // skipped and no progress steps are taken for them.
                if(String.IsNullOrEmpty(name) == false)
                { 
                    // Process sub-groups
                    foreach (XElement eGroup in element.Elements("Group"))
                    {
                        // The recursion follows nesting to any depth. Return values of nested
                        // calls are ignored.
                        LoadGroup(eGroup, group);
                    }

                    // Process parameters
                    foreach (XElement eParameter in element.Elements("Parameter"))
                    {
                        // Report progress
                        PerformStep();

                        // Parse setting
                        LoadParameter(eParameter, group);
                    }
                }
            }

            // LoadGroup returns true whether or not the element existed or had a name.
            return true;
        }

        // Try to load parameter
        private bool LoadParameter(XElement element, SettingGroup parent)
        {
            // A null element or one missing a required field is skipped and still reports success.
            bool result = true;
            if (element != null)
            {
                // Load parameter name
                string name = element.Attribute("Name")?.Value;

                // Load parameter type
                string type = element.Attribute("Type")?.Value;

                // Get column
                string columnName = element.Element("Column")?.Value;

                // Name, Type and Column must all be non-empty. Otherwise the element is skipped
                // silently.
                if ((String.IsNullOrEmpty(name) == false)
                    && (String.IsNullOrEmpty(type) == false)
                    && (String.IsNullOrEmpty(columnName) == false))
                {
                    // Create setting identifier
                    IItemId itemIdentifier = CreateSettingIdentifier(columnName);
                    // Identifiers come from Column alone: Column "C12" gives "/C12" whatever the
                    // group is. Two parameters with the same Column therefore share one setting.
                    // createProperties records whether this element should fill it.
                    bool createProperties = false;

                    // Check if setting already exists
                    Setting setting;
                    // An existing hidden setting is cleared and refilled from this element. An
                    // existing visible one keeps createProperties false and is only logged at the
                    // else branch below. A reused setting stays in the group it was first added
                    // to.
                    if (this.settings.TryGetValue(itemIdentifier.ItemFullName, out setting)) // it already exists
                    {
                        // Check if this is a bit and if it was visited previously
                        if (setting.Hidden == true)
                        {
                            setting.Clear(); // It can be added back to the file
                            createProperties = true;
                        }
                    }
                    else
                    {
                        // Create setting
                        setting =
                            new Setting(itemIdentifier, FilePrefix, name, true)
                            {
                                DisplayName = name, BaseDisplayName = parent.FullDisplayName
                            };

                        // Add setting to file
                        this.settings.Add(setting.Id.ItemFullName, setting);

                        // Add setting to parent group
                        parent.AddSetting(setting);

                        // Only a newly created or a cleared hidden setting reaches the
                        // property-building block.
                        createProperties = true;
                    }

                    // Process setting fields
                    if (createProperties == true)
                    {
                        // IsHidden
                        string isHiddenStr = element?.Attribute("IsHidden")?.Value;
                        // IsHidden is kept as a property holding the raw text and also converted
                        // into the Hidden flag. The Hidden flag controls later duplicate handling
                        // and the hidden state of bit settings.
                        setting.AddProperty(new SettingBoolScalarProperty(setting, "IsHidden", isHiddenStr, true));
                        setting.Hidden = Rules.ExpressionFactory.ConvertXmlBooleanToBool(isHiddenStr);

                        if (type != null)
                        {
                            // Determine what we have
                            switch (type)
                            {
                                // Type names are matched case-sensitively. An unrecognised type
                                // gets no ValueType and no value properties, only the common
                                // properties added after the switch.
                                case "text":
                                    setting.ValueType = SettingValueType.Text;

                                    // Create properties
                                    setting.AddProperty(new SettingScalarProperty(
                                        setting, "Value", element?.Element("Value")?.Value, true));
                                    break;
                                // Value, Min, Max and Step are stored as raw strings. A missing
                                // child element gives a null value.
                                case "analogueInteger":
                                    setting.ValueType = SettingValueType.Int;

                                    // Create properties
                                    setting.AddProperty(new SettingScalarProperty(
                                        setting, "Value", element?.Element("Value")?.Value, true));
                                    setting.AddProperty(new SettingScalarProperty(
                                        setting, "Min", element?.Element("Min")?.Value, true));
                                    setting.AddProperty(new SettingScalarProperty(
                                        setting, "Max", element?.Element("Max")?.Value, true));
                                    setting.AddProperty(new SettingScalarProperty(
                                        setting, "Step", element?.Element("Step")?.Value, true));

                                    break;
                                // Builds the same four properties as analogueInteger. Only
                                // ValueType differs.
                                case "analogueFloatingPoint":
                                    setting.ValueType = SettingValueType.Double;

                                    // Create properties
                                    setting.AddProperty(new SettingScalarProperty(
                                        setting, "Value", element?.Element("Value")?.Value, true));
                                    setting.AddProperty(new SettingScalarProperty(
                                        setting, "Min", element?.Element("Min")?.Value, true));
                                    setting.AddProperty(new SettingScalarProperty(
                                        setting, "Max", element?.Element("Max")?.Value, true));
                                    setting.AddProperty(new SettingScalarProperty(
                                        setting, "Step", element?.Element("Step")?.Value, true));
                                    break;
                                case "selectionTable":
                                    setting.ValueType = SettingValueType.SingleSelectionTable;

                                    // Create properties
                                    SettingProperty propValue = new SettingScalarProperty(
                                        setting, "Value", element?.Element("Value")?.Value, true);
                                    // ValueItems holds the option names, positioned by each Item's
                                    // Index attribute.
                                    SettingVectorProperty propValueItems = new SettingVectorProperty(setting, "ValueItems", true);

                                    int valueItemsIndex = 0;
                                    // Descendants also finds nested Item elements. Each item is
                                    // placed at the position given by its Index; gaps are padded
                                    // with empty entries, and an item listed after a higher index
                                    // fills its own padded position.
                                    foreach (XElement eValueItem in element.Descendants("Item"))
                                    {
                                        string indexStr = eValueItem?.Attribute("Index")?.Value;
                                        string valueItemName = eValueItem?.Attribute("Name")?.Value;

                                        int index;
                                        bool hasIndex = int.TryParse(indexStr, out index);
                                        // Example: Items with Index 0 "A", 2 "C", then 1 "B". "A"
                                        // fills position 0. "C" first pads position 1 with "" and
                                        // then lands at 2. "B" fills the padded position 1, giving
                                        // [A, C, B]. A missing, non-numeric or negative Index is
                                        // skipped.
                                        if (hasIndex && (index >= valueItemsIndex))
                                        {
                                            for (; valueItemsIndex < index; valueItemsIndex++)
                                            {
                                                propValueItems.Values.Add(String.Empty);
                                            }

                                            propValueItems.Values.Add(valueItemName);
                                            valueItemsIndex++;
                                        }
                                        else if (hasIndex && (index >= 0)
                                            && string.IsNullOrEmpty(propValueItems.Values[index]))
                                        {
                                            propValueItems.Values[index] = valueItemName;
                                        }
                                    }

                                    // The properties are attached only after the whole Item list
                                    // has been read.
                                    setting.AddProperty(propValue);
                                    setting.AddProperty(propValueItems);

                                    break;
                                case "binaryFlags":
                                    setting.ValueType = SettingValueType.MultipleSelectionTable;

                                    // Create properties
                                    SettingVectorProperty propValueBits = new SettingVectorProperty(setting, "Value", true);
                                    // Value holds the Index text of each ValueItem element, which
                                    // marks the set bits. ValueItems holds the bit names by bit
                                    // position.
                                    SettingVectorProperty propValueBitItems = new SettingVectorProperty(setting, "ValueItems", true);

                                    // Get binary flags enumeration values
                                    foreach (XElement eValueBitItem in element.Descendants("ValueItem"))
                                    {
                                        string valueBitIndexStr = eValueBitItem?.Attribute("Index")?.Value;

                                        // The Index text is stored as written. The bit states
                                        // below test these values against the position written as
                                        // text, for example "3".
                                        propValueBits.Values.Add(valueBitIndexStr);
                                    }

                                    setting.AddProperty(propValueBits);

                                    // Generate bit enumaration values
                                    int valueIndex = 0;
                                    // Unlike selectionTable, every Item with a numeric Index is
                                    // appended. One whose Index is below the current position
                                    // lands at the end. For example, Index 2 "c" then Index 0 "a"
                                    // gives ["", "", "c", "a"].
                                    foreach (XElement eValueItem in element.Descendants("Item"))
                                    {
                                        string valueIndexStr = eValueItem?.Attribute("Index")?.Value;
                                        string valueItemName = eValueItem?.Attribute("Name")?.Value;
                                        int index;
                                        if (int.TryParse(valueIndexStr, out index))
                                        {
                                            for (; valueIndex < index; valueIndex++)
                                            {
                                                propValueBitItems.Values.Add(String.Empty);
                                            }

                                            propValueBitItems.Values.Add(valueItemName);
                                            valueIndex++;
                                        }
                                    }

                                    setting.AddProperty(propValueBitItems);

                                    // Create sub-group
                                    string groupName = setting.Name;
                                    // The sub-group is named after the setting's Name, not its
                                    // Column, and sits beside the setting in the same parent.
                                    SettingGroup group = new SettingGroup(groupName)
                                        {DisplayName = groupName, BaseDisplayName = parent.FullDisplayName};
                                    parent.AddGroup(group);

                                    // Create bit settings
                                    for (valueIndex = 0; valueIndex < propValueBitItems.Values.Count; valueIndex++)
                                    {
                                        // The bit position is the position in ValueItems, which is
                                        // not necessarily the Item's Index attribute.
                                        string bitValue = propValueBitItems.Values[valueIndex];

                                        // Padding entries and Items without a name produce no bit
                                        // setting.
                                        if (!string.IsNullOrEmpty(bitValue))
                                        {
                                            // For example, Column "C7" at position 3 gives
                                            // "C7_BIT3", stored as "/C7_BIT3".
                                            string bitSettingId = string.Format(
                                                "{0}_BIT{1}", columnName, valueIndex);

                                            // Create setting identifier
                                            IItemId bitSettingIdentifier = CreateSettingIdentifier(bitSettingId);

                                            // Check if setting already exists
                                            Setting bitSetting;
                                            // Unlike the main setting, an existing visible bit
                                            // setting is not skipped: the assignments below run
                                            // for it as well.
                                            if (this.settings.TryGetValue(
                                                bitSettingIdentifier.ItemFullName,
                                                out bitSetting))
                                            {
                                                // Check if this is a bit and if it was visited previously
                                                if (bitSetting.Hidden == true)
                                                {
                                                    bitSetting.Clear(); // It can be added back to the file
                                                }
                                            }
                                            else
                                            {
                                                // Create setting
                                                bitSetting =
                                                    new Setting(bitSettingIdentifier, FilePrefix, bitValue, true);

                                                // Add setting to file
                                                this.settings.Add(bitSetting.Id.ItemFullName, bitSetting);

                                                // Add setting to parent group
                                                group.AddSetting(bitSetting);
                                            }


                                            // The names are refreshed on every visit, including
                                            // for a reused bit setting.
                                            bitSetting.Name = bitValue;
                                            bitSetting.DisplayName = bitValue;
                                            bitSetting.BaseDisplayName = group.FullDisplayName;
                                            bitSetting.ValueType = SettingValueType.Bit;
                                            // A bit setting is hidden exactly when its flags
                                            // setting is hidden.
                                            bitSetting.Hidden = setting.Hidden;

                                            string valueIndexString = valueIndex.ToString(Globals.InternalFormatProvider);
                                            // The bit Value is 1 when the position text appears
                                            // among the ValueItem indexes. For example, ValueItem
                                            // Index "3" makes bit 3 equal to 1, and every other
                                            // bit 0.
                                            int bitState = propValueBits.Contains(valueIndexString) ? 1 : 0;
                                            SettingScalarProperty bitStatePropValue = new SettingScalarProperty(
                                                bitSetting, "Value", bitState, true);

                                            // Add properties to settings
                                            bitSetting.AddProperty(bitStatePropValue);
                                        }
                                    }

                                    // Each bit setting is keyed by Column and position and added
                                    // to the sub-group, not to the parent.
                                    break;
                            }
                        }

                        // Process common settings
                        string valuePresentationStr = element?.Element("ValuePresentation")?.Value;
                        // ValuePresentation is added for every type, with a null value when the
                        // element is absent.
                        setting.AddProperty(new SettingScalarProperty(setting, "ValuePresentation", valuePresentationStr, true));

                        string unitStr = element?.Element("Unit")?.Value;
                        // The Unit property is added, and the parsed unit applied, only when the
                        // Unit text is non-empty.
                        if (string.IsNullOrEmpty(unitStr) == false)
                        {
                            setting.AddProperty(new SettingScalarProperty(setting, "Unit", unitStr, true));
                            Unit unit = UnitParser.Parse(unitStr);
                            setting.SetUnit(unit);
                        }
                    }
                    else
                    {
                        // The first visible definition with this Column stays. This element is
                        // ignored apart from the log entry.
                        Loggers.Debug("Setting Id '{0}' already exists.", setting.Id.ToString());
                    }
                }
            }

            // Parameters never set result to false, so only an exception stops the load from here.
            return result;
        }

        // Create setting identifier
        private IItemId CreateSettingIdentifier(string itemAddress)
        {
            // Returns null for a null or empty address.
            IItemId result = null;

            if (!string.IsNullOrEmpty(itemAddress))
            {
                // For example, address "C12" gives "/C12".
                string itemFullName = $"/{itemAddress}";

                result = new ItemId(FileType, itemFullName);
            }

            return result;
        }

        // Create setting identifier
        protected IItemId CreateSettingIdentifier(string itemGroup, string itemParameter)
        {
            // Both parts must be non-empty, or the result is null.
            IItemId result = null;

            if (!string.IsNullOrEmpty(itemGroup) && !string.IsNullOrEmpty(itemParameter))
            {
                // For example, group "Device" and parameter "ModelNumber" give
                // "/Device/ModelNumber".
                string itemFullName = $"/{itemGroup}/{itemParameter}";

                result = new ItemId(FileType, itemFullName);
            }

            return result;
        }

        #endregion
    }
}
