/*
 * Set of item name and attribute pairs for one device family, queried with Contains.
 */
namespace Lorvenia.SettingConverter.Interface.SettingFiles.Translations
{
    public interface ITranslationExclusions
    {
        string DeviceFamily { get; }

        bool Contains(string name, ParameterAttributeType attribute);
    }
}
