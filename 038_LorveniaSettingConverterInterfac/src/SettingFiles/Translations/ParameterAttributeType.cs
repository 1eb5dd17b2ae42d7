/*
 * Parameter attributes that ITranslationExclusions.Contains checks, plus None.
 */
namespace Lorvenia.SettingConverter.Interface.SettingFiles.Translations
{
    public enum ParameterAttributeType
    {
        None,
        Label,
        Description,
        Enumeration,
        Value,
        Event
    }
}
