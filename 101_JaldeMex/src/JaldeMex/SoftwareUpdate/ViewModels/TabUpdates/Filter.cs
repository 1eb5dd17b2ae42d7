/*
 * Holds the shared filter state for the list of available updates: one category of product filters
 * and one of severity filters. ApplyFilters rebuilds both categories from
 * UpdateManager.AvailableUpdates. Unless told the application was reset, it carries each item's
 * Checked state over from the previous set, matching first by category name and then by product
 * code or severity. Items with no earlier match start checked. The collection is replaced rather
 * than cleared, so callers must read FilterSettings again after each rebuild.
 */
using System.Linq;
using System.Collections.ObjectModel;

namespace JaldeMex.SoftwareUpdate.ViewModels.TabUpdates
{

    public static class Filter 
    {
        private static ObservableCollection<FilterCategory> _filterSettings = new ObservableCollection<FilterCategory>();

        /// <summary>
        /// Gets the FilterItemCollection.
        /// </summary>
        public static ObservableCollection<FilterCategory> FilterSettings => _filterSettings;

        /// <summary>
        /// Resets the filter settings.
        /// </summary>
        public static void ResetFilters()
        {
            // Swaps in an empty collection. A later ApplyFilters call with appReset false then has
            // nothing to copy, so every item starts checked.
            _filterSettings = new ObservableCollection<FilterCategory>();
        }
        /// <summary>
        /// Build a new Observable collection for the UI.
        /// </summary>
        public static void ApplyFilters(UpdatesAvailableViewModel vm, bool appReset)
        {
            // The previous set is kept only long enough to copy its Checked states onto the new
            // items.
            ObservableCollection<FilterCategory> oldFilterItems = _filterSettings;
            _filterSettings = new ObservableCollection<FilterCategory>();

            FilterCategory productCategory = new FilterCategory
            {
                Category = LocalizedText.General_Products,
                CategoryItems = GetProductFilterItems(vm)
            };

            FilterCategory severityCategory = new FilterCategory
            {
                Category = LocalizedText.General_Impact(),
                CategoryItems = GetSeverityFilterItems(vm)
            };

            _filterSettings.Add(productCategory);

            _filterSettings.Add(severityCategory);

            // Example: in the old set, product A is unchecked and B is checked, and the new
            // updates list A and C. A comes back unchecked, C is checked by default, and B
            // disappears.
            if (!appReset)
            {
                foreach (var oldFilterCategories in oldFilterItems)
                {
                    foreach (var newFilterCategory in _filterSettings)
                    {
                        // Categories are paired by their Category text. An old category with no
                        // match is dropped along with its states.
                        if (newFilterCategory.Category == oldFilterCategories.Category)
                        {
                            foreach (var oldFilterItem in oldFilterCategories.CategoryItems)
                            {
                                if (oldFilterItem is ProductFilterItem)
                                {
                                    foreach (var newFilterItem in newFilterCategory.CategoryItems)
                                    {
                                        // Products match on ProductCode, not on display name, so a
                                        // product whose display name changes keeps its state as
                                        // long as its code is the same.
                                        if (newFilterItem is ProductFilterItem &&
                                            (newFilterItem as ProductFilterItem).ProductCode == (oldFilterItem as ProductFilterItem).ProductCode)
                                        {
                                            newFilterItem.Checked = oldFilterItem.Checked;
                                        }
                                    }
                                }

                                if (oldFilterItem is SeverityFilterItem)
                                {
                                    foreach (var newFilterItem in newFilterCategory.CategoryItems)
                                    {
                                        // Severity items match on their SeverityType value.
                                        if (newFilterItem is SeverityFilterItem &&
                                            (newFilterItem as SeverityFilterItem).Severity == (oldFilterItem as SeverityFilterItem).Severity)
                                        {
                                            newFilterItem.Checked = oldFilterItem.Checked;
                                        }
                                    }
                                }
                            }
                        }
                    }
                }
            }
        }
        private static ObservableCollection<FilterItem> GetProductFilterItems(UpdatesAvailableViewModel vm)
        {
            // Grouping by ProductName keeps one filter per name. When several updates share a
            // name, the filter takes the ProductCode of the first such update in AvailableUpdates
            // order.
            ObservableCollection<FilterItem> filterProduct = new ObservableCollection<FilterItem>();

            //For every distinct Product in the UpdateCache
            foreach (var sesuUpdate in UpdateManager.AvailableUpdates.GroupBy(dd => dd.ProductName).Select(gg => gg.First()))
            {
                // create a new filter
                var filter = new ProductFilterItem
                {
                    ParentViewModel = vm,
                    Checked = true,
                    DisplayName = sesuUpdate.ProductName,
                    ProductCode = sesuUpdate.ProductCode
                };
                //add it to the collection
                filterProduct.Add(filter);
            }

            return filterProduct;

        }

        private static ObservableCollection<FilterItem> GetSeverityFilterItems(UpdatesAvailableViewModel vm)
        {
            ObservableCollection<FilterItem> filterSeverity = new ObservableCollection<FilterItem>();

            // There are two fixed severity filters, both checked: Important updates under the
            // security label and Optional updates under the general updates label.
            var filterSecurity = new SeverityFilterItem { ParentViewModel = vm, DisplayName = LocalizedText.Settings_UpdateFilterSecurity, Checked = true, Severity = SesuBrick.SeverityType.Important };
            var filterUpdates = new SeverityFilterItem { ParentViewModel = vm, DisplayName = LocalizedText.General_Updates(), Checked = true, Severity = SesuBrick.SeverityType.Optional };
            
            filterSeverity.Add(filterSecurity);
            filterSeverity.Add(filterUpdates);

            return filterSeverity;
        }
    }
}
