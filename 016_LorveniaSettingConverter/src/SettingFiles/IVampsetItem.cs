/*
 * Label and description of an item, each available as raw text and as translated text.
 */
#region ========================================================================= USING =====================================
#endregion

namespace Lorvenia.SettingConverter.SettingFiles
{
    public interface IVampsetItem
    {
        string Label { get; }
        string TranslatedLabel { get; }

        string Description { get; }
        string TranslatedDescription { get; }
    }
}
