/*
 * Device- and language-specific translation table loaded from a file path with a reference flag.
 * It translates labels, descriptions, enumeration texts and channel texts by item name, and
 * resolves link names to their targets.
 */
namespace Lorvenia.SettingConverter.Interface.SettingFiles.Translations
{
    public interface ITranslationDictionary
    {
        IDevice Device { get; }

        string Language { get; }

        bool Load(string filePath, bool reference);
        string TranslateLabel(string name, string text);
        string TranslateDescription(string name, string text);
        string TranslateEnum(string name, string text);
        string TranslateChannel(string name, string text, string channelDescription, string channelLabel);
        string TranslateChannelLabel(string text, string description);
        string TranslateChannelDescription(string text, string label);
        string GetLinkTarget(string linkName);
    }
}
