/*
 * A tree node that holds child groups and settings in insertion order, plus a key-to-name table
 * used to rename the group. Adding never rejects duplicates. Trim prunes empty branches from the
 * bottom up.
 */
using System.Collections.Generic;

namespace Lorvenia.SettingConverter.SettingFiles
{
    public class SettingGroup : SettingItem
    {
        public string NameIdentifier { get; set; }
        public List<SettingGroup> Groups { get { return groups; } }
        public ICollection<Setting> Parameters { get { return settings; } }

        /// <summary>
        /// Filled through AddName, where the first name stored for a key wins. SetName reads it by
        /// key.
        /// </summary>
        protected readonly Dictionary<string, string> names = new Dictionary<string, string>();

        protected readonly List<SettingGroup> groups = new List<SettingGroup>();
        protected readonly List<Setting> settings = new List<Setting>();

        public SettingGroup(string name)
            : base(name)
        {
        }

        public void Clear()
        {
            names.Clear();
            groups.Clear();
            settings.Clear();
        }

        public void AddName(string key, string name)
        {
            if (!names.ContainsKey(key))
            {
                names.Add(key, name);
            }
        }

        /// <summary>
        /// An unknown key leaves both Name and DisplayName unchanged.
        /// </summary>
        public void SetName(string key)
        {
            if (names.TryGetValue(key, out var name))
            {
                Name = name;
                DisplayName = name;
            }
        }

        public virtual bool AddGroup(SettingGroup group)
        {
            groups.Add(group);
            return true;
        }

        public virtual bool AddSetting(Setting setting)
        {
            settings.Add(setting);
            return true;
        }

        /// <summary>
        /// Children are trimmed before RemoveAll, so a group whose only content was empty subgroups
        /// is removed too. The group Trim is called on is never removed itself.
        /// </summary>
        public void Trim()
        {
            foreach (var item in groups)
            {
                item.Trim();
            }

            groups.RemoveAll(x => x.Groups.Count == 0 && x.Parameters.Count == 0);
        }
    }
}
