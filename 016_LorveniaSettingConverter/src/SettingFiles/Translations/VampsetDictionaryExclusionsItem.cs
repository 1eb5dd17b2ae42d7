/*
 * Records, for one excluded parameter, which of its label, description and enumeration texts must
 * stay untranslated, and answers that for each attribute type.
 */
using Lorvenia.SettingConverter.Interface.SettingFiles.Translations;

namespace Lorvenia.SettingConverter.SettingFiles.Translations
{
    public class VampsetDictionaryExclusionsItem
    {
        public bool Label { get; }

        public bool Description { get; }

        public bool Enumeration { get; }

        public VampsetDictionaryExclusionsItem(bool label, bool description, bool enumeration)
        {
            this.Label = label;
            this.Description = description;
            this.Enumeration = enumeration;
        }

        public bool IsExcluded(ParameterAttributeType attribute)
        {
            switch (attribute)
            {
                case ParameterAttributeType.Label: return this.Label;
                case ParameterAttributeType.Description: return this.Description;
                case ParameterAttributeType.Enumeration: return this.Enumeration;
                // Any other attribute type, such as Value, is never excluded by this item.
                default: return false;
            }
        }
    }
}
