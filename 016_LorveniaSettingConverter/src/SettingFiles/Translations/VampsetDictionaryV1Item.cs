/*
 * Holds an entry whose name is fixed at construction; its reference and translation stay null
 * until assigned.
 */
namespace Lorvenia.SettingConverter.SettingFiles.Translations {
    public class VampsetDictionaryV1Item {
        public string Name { get; }

        public VampsetDictionaryV1ItemTranslation Reference { get; set; }

        public VampsetDictionaryV1ItemTranslation Translation { get; set; }

        public VampsetDictionaryV1Item( string name ) {
            Name = name;
        }
    }
}
