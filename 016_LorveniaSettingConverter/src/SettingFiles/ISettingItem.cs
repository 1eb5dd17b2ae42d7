/*
 * Naming of a setting item: a read-only Name, settable display and base display names each paired
 * with a read-only hash, and a read-only full display name.
 */
#region ========================================================================= USING =====================================
#endregion

namespace Lorvenia.SettingConverter.SettingFiles
{
    public interface ISettingItem
    {
        string Name { get; }

        string DisplayName { get; set; }
        string DisplayNameHash { get; }

        string BaseDisplayName { get; set; }
        string BaseDisplayNameHash { get; }

        string FullDisplayName { get; }
    }
}
