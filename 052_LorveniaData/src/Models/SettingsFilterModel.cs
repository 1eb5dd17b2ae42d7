namespace Lorvenia.Data.Models
{
    /// <summary>
    /// The texts the setting rules are filtered by; an empty text filters nothing.
    /// </summary>
    public class SettingsFilterModel
    {
        public string AffectedSetting { get; set; }

        public string Description { get; set; }

        public string FileType { get; set; }

        public string HitRule { get; set; }

        public string Notes { get; set; }

        public string Condition { get; set; }

        public string Result { get; set; }

        public string ReportMessage { get; set; }

        public bool IsEmpty()
        {
            return string.IsNullOrEmpty(AffectedSetting) && string.IsNullOrEmpty(Description) && string.IsNullOrEmpty(FileType)
                && string.IsNullOrEmpty(HitRule) && string.IsNullOrEmpty(Notes) && string.IsNullOrEmpty(Condition)
                && string.IsNullOrEmpty(Result) && string.IsNullOrEmpty(ReportMessage);
        }
    }
}
