/*
 * Translates parameter texts using two loaded files: a reference file that defines the items with
 * their original label and description, and a translation file that attaches translated text to
 * those same items. Lookups go by item name, by the name with its trailing digits replaced by 0,
 * or through reverse indexes from original label or description text to item name. Translated text
 * containing an asterisk is treated as a template and filled in by GetTranslationWithPattern.
 * Every public method returns its input text unchanged when the parameter is excluded or no usable
 * translation is found.
 */
using Lorvenia.SettingConverter.Consts;
using Lorvenia.SettingConverter.Interface;
using Lorvenia.SettingConverter.Interface.SettingFiles.Translations;
using Lorvenia.SettingConverter.Properties;
using Lorvenia.SettingConverter.Tools;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text.RegularExpressions;
using System.Xml.Linq;

namespace Lorvenia.SettingConverter.SettingFiles.Translations
{
    public class VampsetDictionaryV1 : VampsetDictionary
    {
        private const char AsteriskChar = '*';
        private readonly static string AsteriskString = AsteriskChar.ToString();

        /// <summary>
        /// The lazy first group and greedy digit group split a name into its prefix and trailing
        /// digits; the pattern matches any string, with or without digits.
        /// </summary>
        private readonly Regex masterTranslationRegex = new Regex("^(.*?)([0-9]*)$", RegexOptions.Compiled);
        /// <summary>
        /// Items exist only if created by the reference pass, keyed by item name; each gets its
        /// Reference in that same pass, so later code reads Reference without null checks.
        /// </summary>
        private readonly Dictionary<string, VampsetDictionaryV1Item> items = new Dictionary<string, VampsetDictionaryV1Item>();
        /// <summary>
        /// Holds the same item objects as items for names starting with "Stage_", so translations
        /// attached later are visible through both.
        /// </summary>
        private readonly Dictionary<string, VampsetDictionaryV1Item> itemsWithStagePrefix = new Dictionary<string, VampsetDictionaryV1Item>();
        /// <summary>
        /// Reverse indexes from original reference text to item name; when several items share a
        /// text, the first one loaded keeps it.
        /// </summary>
        private readonly Dictionary<string, string> labels = new Dictionary<string, string>();
        private readonly Dictionary<string, string> descriptions = new Dictionary<string, string>();

        public VampsetDictionaryV1(IDevice device, string language)
            : base(device, language)
        {
        }

        #region VampsetDictionary

        /// <summary>
        /// Must be called with reference true before any call with reference false: a translation
        /// pass only fills items a reference pass created, and entries with unknown names are
        /// skipped.
        /// </summary>
        public override bool Load(string filePath, bool reference)
        {
            bool success = true;
            try
            {
                foreach (XElement element in XDocument.Load(filePath).Descendants("DeviceLanData"))
                {
                    // Missing elements read as empty strings, so label and description are never
                    // null, and an entry with an empty name is never added.
                    string name = element.Element("DBItem")?.Value ?? string.Empty;
                    string label = element.Element("Label")?.Value ?? string.Empty;
                    string description = element.Element("Description")?.Value ?? string.Empty;

                    if ((!string.IsNullOrEmpty(name) && !this.items.ContainsKey(name)) && reference)
                    {
                        // Add item
                        VampsetDictionaryV1Item newItem = new VampsetDictionaryV1Item(name);
                        this.items.Add(name, newItem);

                        // Stage items
                        if (name.StartsWith("Stage_"))
                        {
                            this.itemsWithStagePrefix.Add(name, newItem);
                        }
                    }

                    if (this.items.ContainsKey(name))
                    {
                        VampsetDictionaryV1Item currentItem = this.items[name];
                        VampsetDictionaryV1ItemTranslation translation = new VampsetDictionaryV1ItemTranslation(label, description);
                        if (reference)
                        {
                            // Reference
                            currentItem.Reference = translation;

                            // A repeated reference entry for a known name replaces Reference but
                            // leaves index entries that already exist for this or another item.
                            if (!string.IsNullOrEmpty(currentItem.Reference.Label) && !this.labels.ContainsKey(currentItem.Reference.Label))
                            {
                                this.labels.Add(currentItem.Reference.Label, name);
                            }
                            if (!string.IsNullOrEmpty(currentItem.Reference.Description) && !this.descriptions.ContainsKey(currentItem.Reference.Description))
                            {
                                this.descriptions.Add(currentItem.Reference.Description, name);
                            }
                        }
                        else
                        {
                            // Translation
                            currentItem.Translation = translation;
                        }
                    }
                }
            }
            catch (Exception e)
            {
                // Any failure, including a missing or malformed file, is logged and reported as
                // false; entries read before the failure remain loaded.
                Loggers.Error(e, "An exception occurred while reading the file '{0}'.", filePath);
                success = false;
            }

            return success;
        }

        /// <summary>
        /// name must not be null, because it is used as a dictionary key before any fallback; the
        /// item is found by name, else by text as a reference label.
        /// </summary>
        public override string TranslateLabel(string name, string text)
        {
            // Check if the parameter is excluded
            if (IsExcluded(name, ParameterAttributeType.Label))
            {
                return text;
            }

            // Get dictionary item
            VampsetDictionaryV1Item item = (GetDictionaryItem(name) ?? GetDictionaryItemByLabel(text));

            // Get translation
            string translation = item?.Translation?.Label;
            // A template is filled from text using the asterisk position in the reference label;
            // if the reference label has no asterisk, the result is text itself.
            if (!string.IsNullOrEmpty(translation))
            {
                if (translation.Contains(AsteriskChar))
                {
                    translation = GetTranslationWithPattern(text, item.Reference.Label, item.Translation.Label);
                }
            }

            // Only a found translation is trimmed; the fallback text is returned as given.
            return string.IsNullOrEmpty(translation) ? text : translation.Trim();
        }

        /// <summary>
        /// Lookup order: exact name, then the master item for the name with its trailing digits
        /// replaced by 0 (for example "Stage12" tries "Stage0"), then text as a reference
        /// description.
        /// </summary>
        public override string TranslateDescription(string name, string text)
        {
            // Check if the parameter is excluded
            if (IsExcluded(name, ParameterAttributeType.Description))
            {
                return text;
            }

            // Get dictionary item
            VampsetDictionaryV1Item item = (GetDictionaryItem(name) ?? GetMasterDictionaryItem(name) ?? GetDictionaryItemByDescription(text));

            // Get translation
            string translation = item?.Translation?.Description;
            if (!string.IsNullOrEmpty(translation))
            {
                if (translation.Contains(AsteriskChar))
                {
                    // Passing the translated label makes every asterisk in the translated
                    // description become that label; the substring extraction from text applies
                    // only when that label is empty.
                    translation = GetTranslationWithPattern(text, item.Reference.Description, item.Translation.Description, item.Translation.Label);
                }
            }

            // With no description translation, the item's translated label is used, else text
            // unchanged.
            return string.IsNullOrEmpty(translation) ? GetTranslatedLabel(text, item) : translation.Trim();
        }

        public override string TranslateEnum(string name, string text)
        {
            // Check if the parameter is excluded
            if (IsExcluded(name, ParameterAttributeType.Enumeration))
            {
                return text;
            }

            // Don't translate if text is a number!!!
            if (decimal.TryParse(text, out _))
            {
                return text;
            }

            // Get dictionary item
            VampsetDictionaryV1Item item = GetDictionaryItemByLabel(text);

            // Get translation
            string translation = item?.Translation?.Label;
            // Enumeration texts are matched only by reference label, never by name.
            if (!string.IsNullOrEmpty(translation))
            {
                if (translation.Contains(AsteriskChar))
                {
                    translation = GetTranslationWithPattern(text, item.Reference.Label, item.Translation.Label);
                }
            }

            return string.IsNullOrEmpty(translation) ? text : translation.Trim();
        }

        public override string TranslateChannel(string name, string text, string channelDescription, string channelLabel)
        {
            // Translation is attempted only when text equals channelDescription and is not "-";
            // otherwise text is returned untouched, without space normalisation.
            if ((string.Compare(text, "-") != 0) && (string.Compare(text, channelDescription) == 0))
            {
                string translation = null;
                string translatedLabel = StringHelper.RemoveRedundantSpaces(text);
                // Example: channelLabel "I>" turns "I> start" into "* start", the form a templated
                // reference description would take.
                string textWithAsterisk = translatedLabel.Replace(channelLabel, AsteriskString);

                // Template attempt: the item needs this asterisk form as its reference description
                // and a reference label equal to the trimmed channel label; asterisks in its
                // translation become the translated label when that is non-empty.
                if (textWithAsterisk.Contains(AsteriskChar))
                {
                    VampsetDictionaryV1Item item = GetDictionaryItemByChannelDescriptionAndLabel(textWithAsterisk, channelLabel);
                    translation = item?.Translation?.Description;
                    if (!string.IsNullOrEmpty(translation))
                    {
                        if (translation.Contains(AsteriskChar))
                        {
                            translation = GetTranslationWithPattern(textWithAsterisk, item.Reference.Description, item.Translation.Description, item.Translation.Label);
                        }
                    }
                }

                // Each later attempt runs only while translation is still null; an item whose
                // translation text is empty gives "" and ends the chain, and that empty string is
                // returned.
                if (translation == null)
                {
                    // Second attempt: the normalised text as a whole reference description.
                    VampsetDictionaryV1Item item = GetDictionaryItemByDescription(translatedLabel);
                    translation = item?.Translation?.Description;
                    if (!string.IsNullOrEmpty(translation))
                    {
                        if (translation.Contains(AsteriskChar))
                        {
                            translation = GetTranslationWithPattern(translatedLabel, item.Reference.Description, item.Translation.Description, item.Translation.Label);
                        }
                    }
                }

                if (translation == null)
                {
                    // Last attempt: the normalised text as a reference label, filled by substring
                    // extraction rather than by the translated label.
                    VampsetDictionaryV1Item item = GetDictionaryItemByLabel(translatedLabel);
                    translation = item?.Translation?.Label;
                    if (!string.IsNullOrEmpty(translation))
                    {
                        if (translation.Contains(AsteriskChar))
                        {
                            translation = GetTranslationWithPattern(translatedLabel, item.Reference.Label, item.Translation.Label);
                        }
                    }
                }

                // Unlike TranslateLabel, results here are not trimmed, and the fallback is the
                // space-normalised text.
                return translation ?? translatedLabel;
            }

            return text;
        }

        public override string TranslateChannelLabel(string text, string description)
        {
            // name is the device application only for the special channel text, else null, which
            // is never excluded; a found item with a translation object returns its label as is,
            // even if empty.
            string name = this.GetParameterName(text);

            // Check if the parameter is excluded
            if (IsExcluded(name, ParameterAttributeType.Label))
            {
                return text;
            }

            // Get dictionary item
            VampsetDictionaryV1Item item = GetDictionaryItemByChannelLabel(text, description);

            // Get translation
            return (item?.Translation == null) ? text : item.Translation.Label;
        }

        public override string TranslateChannelDescription(string text, string label)
        {
            // The exclusion name comes from label, not text; a found item is then passed through
            // TranslateDescription under its own name, so that method's name, master-item and
            // template rules apply.
            string name = this.GetParameterName(label);

            // Check if the parameter is excluded
            if (IsExcluded(name, ParameterAttributeType.Description))
            {
                return text;
            }

            // Get dictionary item
            VampsetDictionaryV1Item item = GetDictionaryItemByChannelLabel(label, text);

            // Get translation
            return (item == null) ? text : this.TranslateDescription(item.Name, text);
        }
        #endregion VampsetDictionary

        private VampsetDictionaryV1Item GetDictionaryItem(string name)
        {
            // Unknown names give null; a null name throws, since it is used as a key.
            return this.items.ContainsKey(name) ? this.items[name] : null;
        }

        private VampsetDictionaryV1Item GetMasterDictionaryItem(string name)
        {
            Match nameMatch = this.masterTranslationRegex.Match(name);
            // Whenever the match succeeds there are three groups, so this takes the prefix before
            // the trailing digits and appends "0".
            string nameWithoutIndex = (nameMatch.Groups.Count == 3) ? nameMatch.Groups[1].Value : nameMatch.Groups[0].Value;
            nameWithoutIndex += "0";
            return this.items.ContainsKey(nameWithoutIndex) ? this.items[nameWithoutIndex] : null;
        }

        private VampsetDictionaryV1Item GetDictionaryItemByChannelLabel(string label, string description)
        {
            VampsetDictionaryV1Item item = null;
            label = label.Trim();
            if (string.Compare(label, ParameterDescriptionStart) == 0)
            {
                // Context
                if (description?.Length > 0)
                {
                    // Context item: the first character of description is appended to "D_TO1" to
                    // form an item name.
                    string suffix = description.Substring(0, 1);
                    item = this.GetDictionaryItem("D_TO1" + suffix);
                }
                // Component
                string linkName = this.GetLinkTarget(this.Device.Application);
                if (linkName != null)
                {
                    // A link found for the device application overrides the context item, even
                    // when the linked item is not loaded; in that case the item is null and the
                    // stage search below runs.
                    item = this.GetDictionaryItem(linkName);
                }
            }
            // Default
            if (item == null)
            {
                // Fallback for every other label too: the first Stage_ item whose trimmed
                // reference label equals the trimmed label.
                item = this.itemsWithStagePrefix.Values.FirstOrDefault(x => x.Reference.Label.Trim() == label);
            }

            return item;
        }

        private VampsetDictionaryV1Item GetDictionaryItemByChannelDescriptionAndLabel(string description, string label)
        {
            label = label.Trim();
            // Linear scan over every item: the description must match exactly, and labels are
            // compared after trimming both sides.
            return this.items.Where(x => (x.Value.Reference.Description == description) && (x.Value.Reference.Label.Trim() == label)).Select(x => x.Value).FirstOrDefault();
        }

        private VampsetDictionaryV1Item GetDictionaryItemByLabel(string label)
        {
            VampsetDictionaryV1Item item = null;
            // Null or empty text gives null without consulting the index.
            if (!string.IsNullOrEmpty(label) && this.labels.TryGetValue(label, out string name))
            {
                // The index only holds names of loaded items, so this indexer cannot miss.
                item = this.items[name];
            }

            return item;
        }

        private VampsetDictionaryV1Item GetDictionaryItemByDescription(string description)
        {
            VampsetDictionaryV1Item item = null;
            if (!string.IsNullOrEmpty(description) && this.descriptions.TryGetValue(description, out string name))
            {
                item = this.items[name];
            }

            return item;
        }

        /// <summary>
        /// With a translated label, every asterisk in translation becomes that label. Otherwise the
        /// part of input that stands in for the reference's first asterisk is copied: it starts at
        /// the asterisk's index and its length is input length minus reference length plus one.
        /// Example: reference "I*&gt;" and input "I12&gt;" give index 1 and length 4 - 3 + 1 = 2,
        /// so "12", and translation "X*&gt;" becomes "X12&gt;". If the reference has no asterisk,
        /// or input is shorter than the reference, input is returned unchanged.
        /// </summary>
        private string GetTranslationWithPattern(string input, string reference, string translation, string translationLabel = null)
        {
            string translationWithPattern = input;
            if (!string.IsNullOrEmpty(translationLabel))
            {
                translationWithPattern = translation.Replace(AsteriskString, translationLabel);
            }
            else
            {
                int index = reference.IndexOf(AsteriskChar);
                if ((index != -1) && (input.Length >= reference.Length))
                {
                    string asteriskValue = input.Substring(index, input.Length - reference.Length + 1);
                    translationWithPattern = translation.Replace(AsteriskString, asteriskValue);
                }
            }

            return translationWithPattern;
        }

        private string GetTranslatedLabel(string translation, VampsetDictionaryV1Item dictionaryItem)
        {
            // Falls back to translation, which callers pass as the original text, when there is no
            // item or no translated label.
            return ((dictionaryItem != null) && !string.IsNullOrEmpty(dictionaryItem.Translation?.Label)) ? dictionaryItem.Translation?.Label : translation;
        }
    }
}
