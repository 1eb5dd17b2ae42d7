namespace Lorvenia.Data.Models
{
    /// <summary>
    /// A condition of a setting rule: the setting it tests, by id.
    /// </summary>
    public class ConditionModel
    {
        public string Id { get; set; }
    }
}
