using System.Collections.ObjectModel;

namespace JaldeMex.SoftwareUpdate.ViewModels.TabUpdates
{
    /// <summary>
    /// A group of filter checkboxes.
    /// </summary>
    public class FilterCategory
    {
        public string Category { get; set; }

        public ObservableCollection<FilterItem> CategoryItems { get; set; }
    }
}
