/*
 * Translates texts through a dictionary keyed by the exact original text, where each key can hold
 * several alternative translations restricted to specific parameter names and attribute types.
 * Load appends entries from a file, so for the same text, files loaded later add alternatives
 * after those of earlier files. Every public Translate method funnels into Translate. Translate
 * picks the first alternative matching the parameter name and attribute, then the first
 * unrestricted one, and otherwise returns the text unchanged.
 */
using Lorvenia.SettingConverter.Consts;
using Lorvenia.SettingConverter.Interface;
using Lorvenia.SettingConverter.Interface.SettingFiles.Translations;
using Lorvenia.SettingConverter.Properties;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Xml.Linq;

namespace Lorvenia.SettingConverter.SettingFiles.Translations
{
    public class VampsetDictionaryV2 : VampsetDictionary
    {
        private readonly Dictionary<string, List<VampsetDictionaryV2Translation>> items = new Dictionary<string, List<VampsetDictionaryV2Translation>>();

        public VampsetDictionaryV2(IDevice device, string language)
            : base(device, language)
        {
        }

        #region VampsetDictionary

        /// <summary>
        /// The reference flag is not used; every file is loaded the same way.
        /// </summary>
        public override bool Load(string filePath, bool reference)
        {
            bool success = true;
            try
            {
                IEnumerable<XElement> elements = XDocument.Load(filePath)?.Element("DeviceLanguageData")?.Element("Dictionary")?.Elements("I");
                if (elements != null)
                {
                    foreach (XElement element in elements)
                    {
                        // A missing D, T, N or A attribute throws a NullReferenceException, which
                        // the catch below turns into a false result; entries read before it stay
                        // loaded.
                        string original = element.Attribute("D").Value;
                        VampsetDictionaryV2Translation translation = new VampsetDictionaryV2Translation(element.Attribute("T").Value);
                        foreach (XElement attribute in element.Elements("P"))
                        {
                            string name = attribute.Attribute("N").Value;
                            string value = attribute.Attribute("A").Value;
                            translation.AddPattern(name, value);
                        }
                        if (!this.items.TryGetValue(original, out List<VampsetDictionaryV2Translation> translations))
                        {
                            translations = new List<VampsetDictionaryV2Translation>();
                            this.items.Add(original, translations);
                        }
                        translations.Add(translation);
                    }
                }
                else
                {
                    Loggers.Error(string.Format(Globals.ErrorMessageFormatProvider, Resources.FileHasUnsupportedFileFormat, filePath));
                    success = false;
                }
            }
            catch (Exception e)
            {
                Loggers.Error(e, "An exception occurred while reading the file '{0}'.", filePath);
                success = false;
            }

            return success;
        }

        public override string TranslateLabel(string name, string text)
        {
            return Translate(name, text, ParameterAttributeType.Label);
        }

        public override string TranslateDescription(string name, string text)
        {
            return Translate(name, text, ParameterAttributeType.Description);
        }

        public override string TranslateEnum(string name, string text)
        {
            return Translate(name, text, ParameterAttributeType.Enumeration);
        }

        public override string TranslateChannel(string name, string text, string channelDescription, string channelLabel)
        {
            // Channel texts are looked up under the Value attribute; the channel description and
            // label arguments are not used, and only trailing whitespace is removed before lookup.
            return Translate(name, text.TrimEnd(), ParameterAttributeType.Value);
        }

        public override string TranslateChannelLabel(string text, string description)
        {
            // name is the device application only when text is exactly ParameterDescriptionStart;
            // otherwise it is null and the lookup ignores names.
            string name = this.GetParameterName(text);
            return Translate(name, text.TrimEnd(), ParameterAttributeType.Label);
        }

        public override string TranslateChannelDescription(string text, string label)
        {
            string name = this.GetParameterName(label);
            return Translate(name, text.TrimEnd(), ParameterAttributeType.Description);
        }
        #endregion VampsetDictionary

        private string Translate(string name, string text, ParameterAttributeType attribute)
        {
            string translation = text;
            // Without a name, or with attribute None, the first alternative for the text is used
            // whatever its patterns, and the exclusion list is not consulted.
            if (string.IsNullOrEmpty(name) || (attribute == ParameterAttributeType.None))
            {
                // Ignore name
                if (this.items.TryGetValue(text, out List<VampsetDictionaryV2Translation> translations))
                {
                    VampsetDictionaryV2Translation item = translations.FirstOrDefault();
                    if (item != null)
                    {
                        translation = item.Translation;
                    }
                }
            }
            else
            {
                // Take name into account and check exclusion list
                if (!this.IsExcluded(name, attribute) && this.items.TryGetValue(text, out List<VampsetDictionaryV2Translation> translations))
                {
                    // Example: if "Mode" holds "A" restricted to "X|L" and an unrestricted "B",
                    // name "X" as Label gives "A" and as Description gives "B".
                    VampsetDictionaryV2Translation item = translations.FirstOrDefault(x => x.Contains(name, attribute));
                    if (item == null)
                    {
                        item = translations.FirstOrDefault(x => x.IsEmpty());
                    }
                    if (item != null)
                    {
                        translation = item.Translation;
                    }
                }
            }

            // Text comes back unchanged when nothing matches or the name is excluded for this
            // attribute.
            return translation;
        }
    }
}
