using System.Collections.Generic;
using System.Collections.ObjectModel;

namespace JaldeMex.SoftwareUpdate.ViewModels.Abstracts
{
    /// <summary>
    /// A panel of the settings tab: its title and its settings.
    /// </summary>
    public abstract class IViewModelBase : SettingsBase
    {
        private ObservableCollection<ISettingValue> settings;

        protected IViewModelBase(string title) : this(title, new Collection<ISettingValue>())
        {
        }

        protected IViewModelBase(string title, IEnumerable<ISettingValue> settings)
        {
            Title = title;
            this.settings = new ObservableCollection<ISettingValue>(settings);
        }

        public string Title { get; }

        public ObservableCollection<ISettingValue> Settings
        {
            get { return settings; }
            set
            {
                settings = value;
                OnPropertyChanged();
            }
        }

        /// <summary>
        /// Puts every setting of the panel back to its default.
        /// </summary>
        public void ResetSetting()
        {
            CopySettingOverwritingOriginal();
        }

        /// <summary>
        /// Overwrites each stored value with its default.
        /// </summary>
        public virtual void CopySettingOverwritingOriginal()
        {
            foreach (ISettingValue setting in Settings)
            {
                setting.Value = setting.StoredDefault;
            }
        }
    }
}
