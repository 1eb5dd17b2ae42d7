namespace Lorvenia.Data.Models
{
    /// <summary>
    /// The name of a setting as a setting-name file gives it: id, name and full path of names.
    /// </summary>
    public class SettingName
    {
        public string Id { get; set; }

        public string Name { get; set; }

        public string FullDisplayName { get; set; }
    }
}
