/*
 * Keeps a list of ManagedProduct rows, one per entry of UpdateManager.CheckedProducts, sorted by
 * display name, as this view model's settings. The list is built once in the constructor and
 * rebuilt whenever UpdateManager raises ConfiguredProductsUpdated. Each rebuild replaces Settings
 * with a new collection rather than editing the old one.
 */
using System.Collections.ObjectModel;
using App.Resources;
using JaldeMex.SoftwareUpdate.ViewModels.Abstracts;
using System.Collections.Generic;
using System.Linq;
using System;    
namespace JaldeMex.SoftwareUpdate.ViewModels.TabSettings
{
    /// <summary>
    ///     The managed products view model.
    /// </summary>
    public sealed class ManagedProductsViewModel : IViewModelBase
    {
        public ManagedProductsViewModel() : base(LocalizedText.General_ManagedProducts())
        {
            RebuildProductList();
            UpdateManager.ConfiguredProductsUpdated += RebuildProductList;
        }

        /// <summary>
        /// Remove unmanaged states stored in settings.
        /// </summary>
        public override void CopySettingOverwritingOriginal()
        {
            // Resetting marks every product as managed again. Each assignment saves the persistent
            // store, and products without a registry version still read as unmanaged afterwards.
            foreach (var setting in Settings.Where(x => x is ManagedProduct))
            {
                var managed = setting as ManagedProduct;

                if (managed != null)
                    managed.IsManaged = true;

                OnPropertyChanged(StringDecoder.GetEntry699());
            }
        }

        private void RebuildProductList(object sender, EventArgs e)
        {
            RebuildProductList();
        }
        /// <summary>
        ///     Setup the settings with the details and managed details from the database
        /// </summary>
        public void RebuildProductList()
        {
            ObservableCollection<ManagedProduct> colSettingTemp = new ObservableCollection<ManagedProduct>();
            var managedDetailsFromDb = new List<ManagedProduct>();
            // A null CheckedProducts gives an empty product list.
            if(UpdateManager.CheckedProducts != null)
                managedDetailsFromDb.AddRange(UpdateManager.CheckedProducts.Select(description => new ManagedProduct(description)));
            // Sorted by display name using the comparison rules of the current culture.
            managedDetailsFromDb.Sort((s, x) => string.Compare(s.ProductDisplayName, x.ProductDisplayName, StringComparison.CurrentCulture));

            foreach (var managedDetailsOne in managedDetailsFromDb)
            {
                colSettingTemp.Add(managedDetailsOne);
            }
            // A new collection is assigned, so bindings pick it up only through the
            // property-changed notification below.
            Settings = new ObservableCollection<ISettingValue>(colSettingTemp);

            OnPropertyChanged(StringDecoder.GetEntry742());
        }
    }
}
