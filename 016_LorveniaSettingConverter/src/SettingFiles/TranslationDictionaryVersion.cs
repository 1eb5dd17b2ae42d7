/*
 * Translation dictionary versions: None is the 0 default, followed by Version1 and Version2.
 */
#region ========================================================================= USING =====================================
#endregion

namespace Lorvenia.SettingConverter.SettingFiles
{
    public enum TranslationDictionaryVersion
    {
        None,
        Version1,
        Version2
    }
}
