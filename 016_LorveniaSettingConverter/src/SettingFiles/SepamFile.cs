/*
 * Parses Sepam INI-style text into groups, one per bracketed header, each holding Setting objects
 * built from name=value lines. Each Setting is stored both in its group and in the inherited
 * settings dictionary, keyed by its full item name. After a template loads, group names are
 * replaced by names looked up through setting values. Check-typed settings gain a tri-state value
 * map, and settings with a UnitId gain Unit text taken from another setting's current value. The
 * CreateSettingIdentifier overloads build the "/group/parameter" identifiers that these steps
 * share.
 */
using Lorvenia.SettingConverter.Consts;
using Lorvenia.SettingConverter.Interface.SettingFiles;
using Lorvenia.SettingConverter.Properties;
using System;
using System.IO;
using System.Text;
using System.Text.RegularExpressions;

namespace Lorvenia.SettingConverter.SettingFiles
{
    public class SepamFile : SettingFile
    {
        public SettingGroup DeviceGroup { get; protected set; }

        public SepamFile(string filePath)
            : base(filePath, SettingFileType.Sepam, "S", "Sepam")
        {
            // DeviceGroup starts with an empty name and acts as the root; each parsed header is
            // added directly under it, so parsed nesting is one level deep.
            DeviceGroup = new SettingGroup(string.Empty);
        }

        protected override bool LoadSettingsInternally()
        {
            var result = true;

            SettingGroup groupItem = null;
            using (var streamReader = new StreamReader(FilePath, Encoding.UTF8))
            {
                // Progress is counted in bytes. BaseStream.Position moves in whole buffer reads,
                // so progress advances in jumps rather than once per line.
                SetStepCount(streamReader.BaseStream.Length);

                while (streamReader.Peek() != -1)
                {
                    var line = streamReader.ReadLine();
                    SetStep(streamReader.BaseStream.Position);

                    if (string.IsNullOrEmpty(line.Trim()))
                    {
                        continue;
                    }

                    var matchGroup = Regex.Match(line, @"^\[(.*)\]$", RegexOptions.CultureInvariant);
                    if (matchGroup.Groups.Count > 1)
                    {
                        // groupItem stays the current group for every following parameter line
                        // until the next header replaces it.
                        groupItem = new SettingGroup(matchGroup.Groups[1].Value.Trim());
                        DeviceGroup.AddGroup(groupItem);
                    }
                    else
                    {
                        // The first group is greedy, so the split falls at the last '='. For
                        // example, "a=b=c" gives name "a=b" and value "c", both trimmed.
                        var matchParameter = Regex.Match(line, @"^(.*)=(.*)$", RegexOptions.CultureInvariant);
                        if (matchParameter.Groups.Count > 2)
                        {
                            var name = matchParameter.Groups[1].Value.Trim();
                            var value = matchParameter.Groups[2].Value.Trim();

                            // The identifier is "/" + group + "/" + name, so group "Logic" with
                            // parameter "Mode" gives "/Logic/Mode".
                            var item = new Setting(
                                CreateSettingIdentifier(groupItem.Name, name),
                                FilePrefix,
                                name,
                                true)
                            {
                                DisplayName = name,
                                BaseDisplayName = groupItem.FullDisplayName,
                            };

                            // The raw text is kept as the scalar "Value". No type parsing happens
                            // here, and ValueType stays Unknown from the Setting constructor.
                            item.AddProperty(new SettingScalarProperty(item, "Value", value, true));

                            groupItem.AddSetting(item);

                            // A duplicate Id still joins its group, but the dictionary keeps the
                            // first instance and later ones are only logged.
                            if (!settings.ContainsKey(item.Id.ItemFullName))
                            {
                                settings.Add(item.Id.ItemFullName, item);
                            }
                            else
                            {
                                Loggers.Debug("Setting Id '{0}' already exists.", item.Id.ToString());
                            }
                        }
                    }
                }
            }

            // result is never set to false here; read failures surface as exceptions from
            // StreamReader.
            return result;
        }

        protected override bool LoadSettingsTemplateInternally(string filePath, string schemaFilePath)
        {
            var result = base.LoadSettingsTemplateInternally(filePath, schemaFilePath);

            if (result)
            {
                // Renaming runs only after the base template load succeeds, because it reads
                // values from the loaded settings.
                SetGroupName(Root);
            }

            if (result)
            {
                foreach (var setting in settings.Values)
                {
                    if (setting.ValueType == SettingValueType.Check)
                    {
                        // AddProperty ignores a duplicate name, so a setting that already has a
                        // ValueItems property keeps it and this map is dropped.
                        var mapProperty = new SettingMapProperty(setting, "ValueItems", false);
                        mapProperty.Values.Add("-1", "Indeterminate");
                        mapProperty.Values.Add("0", "Unchecked");
                        mapProperty.Values.Add("1", "Checked");
                        setting.AddProperty(mapProperty);
                    }

                    // UnitId names another setting. That setting's current Value is passed through
                    // its ValueItems map to get the unit text. A break anywhere in this chain (no
                    // id, setting, Value or ValueItems) adds no Unit.
                    var unitIdScalarProperty = setting.GetScalarProperty("UnitId");
                    if (unitIdScalarProperty != null)
                    {
                        var unitSettingId = CreateSettingIdentifier(unitIdScalarProperty.GetValue());
                        var unitSetting = GetSetting(unitSettingId);
                        if (unitSetting != null)
                        {
                            var unitValueScalarProperty = unitSetting.GetScalarProperty("Value");
                            if (unitValueScalarProperty != null)
                            {
                                var unitValue = unitValueScalarProperty.GetValue();
                                var unitValueItemsMapProperty = unitSetting.GetMapProperty("ValueItems");
                                if (unitValueItemsMapProperty != null)
                                {
                                    var unitName = unitValueItemsMapProperty.GetValue(unitValue);
                                    setting.AddProperty(new SettingScalarProperty(setting, "Unit", unitName, false));
                                }
                            }
                        }
                    }
                }
            }

            return result;
        }

        /// <summary>
        /// Works depth-first, renaming a parent before its subgroups. The group's NameIdentifier is
        /// used as a setting full name, and that setting's Value is the key for SetName. Parameter
        /// BaseDisplayName values are then refreshed from the group's FullDisplayName, even when
        /// SetName found no matching key.
        /// </summary>
        protected void SetGroupName(SettingGroup group)
        {
            var settingIdentifier = CreateSettingIdentifier(group.NameIdentifier);
            if (settingIdentifier != null)
            {
                var settingItem = GetSetting(settingIdentifier);
                if (settingItem != null)
                {
                    var scalarProperty = settingItem.GetScalarProperty("Value");
                    if (scalarProperty != null)
                    {
                        var name = scalarProperty.GetValue();
                        group.SetName(name);

                        foreach (var item in group.Parameters)
                        {
                            item.BaseDisplayName = group.FullDisplayName;
                        }
                    }
                }
            }

            foreach (var subGroup in group.Groups)
            {
                SetGroupName(subGroup);
            }
        }

        /// <summary>
        /// Both the full name and the name get the same "/group/parameter" fragment plus the
        /// property part. Returns null if any of the three parts is null or empty.
        /// </summary>
        protected IItemId CreateSettingIdentifier(string itemGroup, string itemParameter, string itemProperty)
        {
            IItemId itemId = null;
            if (!string.IsNullOrEmpty(itemGroup) && !string.IsNullOrEmpty(itemParameter) && !string.IsNullOrEmpty(itemProperty))
            {
                var fragment = '/' + itemGroup + '/' + itemParameter;
                itemId = new ItemId(FileType, fragment, fragment, itemProperty);
            }

            return itemId;
        }

        /// <summary>
        /// Returns null if either part is null or empty. Otherwise gives "/group/parameter" with no
        /// property part.
        /// </summary>
        protected IItemId CreateSettingIdentifier(string itemGroup, string itemParameter)
        {
            IItemId itemId = null;
            if (!string.IsNullOrEmpty(itemGroup) && !string.IsNullOrEmpty(itemParameter))
            {
                var fragment = '/' + itemGroup + '/' + itemParameter;
                itemId = new ItemId(FileType, fragment);
            }

            return itemId;
        }

        /// <summary>
        /// The full name is passed through unchanged; a null or empty name gives null.
        /// </summary>
        protected IItemId CreateSettingIdentifier(string itemFullName)
        {
            IItemId itemId = null;
            if (!string.IsNullOrEmpty(itemFullName))
            {
                itemId = new ItemId(FileType, itemFullName);
            }

            return itemId;
        }

        /// <summary>
        /// Prefixes a single "/", so "M" gives "/M"; a null or empty name gives null.
        /// </summary>
        protected IItemId CreateMatrixIdentifier(string itemMatrix)
        {
            IItemId itemId = null;
            if (!string.IsNullOrEmpty(itemMatrix))
            {
                var fragment = '/' + itemMatrix;
                itemId = new ItemId(FileType, fragment);
            }

            return itemId;
        }
    }
}
