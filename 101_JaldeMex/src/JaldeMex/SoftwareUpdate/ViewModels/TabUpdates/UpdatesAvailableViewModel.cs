using System.Collections.ObjectModel;
using System.Linq;
using System.Windows;

namespace JaldeMex.SoftwareUpdate.ViewModels.TabUpdates
{
    /// <summary>
    /// The list of available updates and its filter.
    /// </summary>
    public sealed class UpdatesAvailableViewModel : SettingsBase
    {
        private int visibleUpdateCount;

        public ObservableCollection<UpdateViewModel> AvailableUpdates { get; } = new ObservableCollection<UpdateViewModel>();

        public ObservableCollection<FilterCategory> FilterSettings => Filter.FilterSettings;

        public int VisibleUpdateCount
        {
            get { return visibleUpdateCount; }
            private set { visibleUpdateCount = value; OnPropertyChanged(); }
        }

        /// <summary>
        /// Takes the updates of the last check, keeping the view models of updates already shown.
        /// </summary>
        public void Refresh()
        {
            ObservableCollection<UpdateViewModel> old = new ObservableCollection<UpdateViewModel>(AvailableUpdates);
            AvailableUpdates.Clear();
            foreach (JaldeMex.SesuBrick.ISesuUpdate update in UpdateManager.AvailableUpdates)
            {
                AvailableUpdates.Add(old.FirstOrDefault(vm => vm.UpdateInfo[0].Id == update.Id) ?? new UpdateViewModel(update));
            }
            Filter.ApplyFilters(this, false);
            OnPropertyChanged(nameof(FilterSettings));
            UpdateAvailablitySummary();
        }

        public void UpdateAvailablitySummary()
        {
            VisibleUpdateCount = AvailableUpdates.Count(vm => vm.UpdateVisibility == Visibility.Visible);
        }
    }
}
