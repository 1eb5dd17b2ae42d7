using System.Collections.ObjectModel;

namespace Lorvenia.Data.Models
{
    /// <summary>
    /// A setting mapped in a project: the setting it affects and its rules (Details), each rule
    /// holding the conditions added to the setting.
    /// </summary>
    public abstract class SettingModel<T>
    {
        public string AffectedSetting { get; set; }

        public ObservableCollection<T> Details { get; set; }

        public abstract void AddCondition(ConditionModel conditionModel);
    }
}
