/*
 * Immutable label and description pair, used both for an item's reference text and for its
 * translated text.
 */
namespace Lorvenia.SettingConverter.SettingFiles.Translations
{
    public class VampsetDictionaryV1ItemTranslation
    {
        public string Label { get; }

        public string Description { get; }

        public VampsetDictionaryV1ItemTranslation(string label, string description)
        {
            this.Label = label;
            this.Description = description;
        }
    }
}
