/*
 * Acts as one checkbox in the update filter: whenever Checked is set, it gathers every unchecked
 * product and severity item across the parent view model's filter categories, makes all available
 * updates visible, then collapses each update whose first UpdateInfo entry matches an unchecked
 * product code or severity, and finally asks the parent to refresh its availability summary. An
 * update therefore stays shown only when no unchecked item matches it. Nothing is filtered until
 * ParentViewModel and its FilterSettings are set.
 */
using System.Collections.Generic;
using System.Linq;

namespace JaldeMex.SoftwareUpdate.ViewModels.TabUpdates
{
    public class FilterItem
        : SettingsBase
    {
        private bool actualChecked;
        private string displayName;
        private UpdatesAvailableViewModel parentViewModel;

        public FilterItem()
        {
        }

        public bool Checked
        {
            get { return actualChecked; }
            set
            {
                actualChecked = value;
                // The filter runs on every set, even when the value is unchanged, and only after
                // the property change has been raised.
                OnPropertyChanged();
                OnCheckedChanged();
            }
        }

        public string DisplayName
        {
            get { return displayName; }
            set { displayName = value; }
        }

        public UpdatesAvailableViewModel ParentViewModel
        {
            get { return parentViewModel; }
            set { parentViewModel = value; }
        }

        private void OnCheckedChanged()
        {
            if (ParentViewModel != null && null != ParentViewModel.FilterSettings)
            {
                // Unchecked items of each kind are collected from all categories; for example,
                // unchecking one product item while every severity stays checked gives a products
                // list with one entry and an empty severities list.
                var products = ParentViewModel.FilterSettings.SelectMany(category => category.CategoryItems, (category, item) => new { Category = category, Item = item }).Where(t => t.Item.Checked == false && t.Item is ProductFilterItem).Select(t => t.Item).ToList();
                var severities = ParentViewModel.FilterSettings.SelectMany(category => category.CategoryItems, (category, item) => new { Category = category, Item = item }).Where(t => t.Item.Checked == false && t.Item is SeverityFilterItem).Select(t => t.Item).ToList();

                FilterUpdates(products, severities);
                ParentViewModel.UpdateAvailablitySummary();
            }
        }

        /// <summary>
        /// Updates the visibility of the available updates with the new filter
        /// </summary>
        private void FilterUpdates(List<FilterItem> products, List<FilterItem> severities)
        {
            // Resetting everything first is needed so that updates hidden by an item unchecked
            // earlier reappear once that item is checked again.
            foreach (var item in ParentViewModel.AvailableUpdates)
            {
                item.UpdateVisibility = System.Windows.Visibility.Visible;
            }

            foreach (var productItem in products)
            {
                var fip = productItem as ProductFilterItem;
                if (fip != null)
                {
                    foreach (var item in ParentViewModel.AvailableUpdates)
                    {
                        // Only the first UpdateInfo entry of an update is compared, so its other
                        // entries never affect filtering.
                        if (item.UpdateInfo[0].ProductCode == fip.ProductCode)
                        {
                            item.UpdateVisibility = System.Windows.Visibility.Collapsed;
                        }
                    }
                }
            }

            foreach (var severityItem in severities)
            {
                var fis = severityItem as SeverityFilterItem;
                if (fis != null)
                {
                    foreach (var item in ParentViewModel.AvailableUpdates)
                    {
                        if (item.UpdateInfo[0].Severity == fis.Severity)
                        {
                            item.UpdateVisibility = System.Windows.Visibility.Collapsed;
                        }
                    }
                }
            }
        }
    }
}
