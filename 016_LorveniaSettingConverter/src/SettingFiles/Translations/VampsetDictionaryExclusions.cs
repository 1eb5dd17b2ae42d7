/*
 * Per-device-family table of parameter names whose label, description or enumeration text must
 * stay untranslated, queried by name and attribute type.
 */
using Lorvenia.SettingConverter.Interface.SettingFiles.Translations;
using System.Collections.Generic;

namespace Lorvenia.SettingConverter.SettingFiles.Translations
{
    public class VampsetDictionaryExclusions : ITranslationExclusions
    {
        private readonly Dictionary<string, VampsetDictionaryExclusionsItem> items = new Dictionary<string, VampsetDictionaryExclusionsItem>();

        public string DeviceFamily { get; }

        public VampsetDictionaryExclusions(string deviceFamily)
        {
            this.DeviceFamily = deviceFamily;
        }

        public void Add(string name, bool label, bool description, bool enumeration)
        {
            // The first Add for a name wins; later calls with the same name are ignored and their
            // flags are not merged.
            if (!this.items.ContainsKey(name))
            {
                this.items.Add(name, new VampsetDictionaryExclusionsItem(label, description, enumeration));
            }
        }

        public bool Contains(string name, ParameterAttributeType attribute)
        {
            // Unknown names are never excluded.
            return this.items.TryGetValue(name, out VampsetDictionaryExclusionsItem item) ? item.IsExcluded(attribute) : false;
        }
    }
}
