/*
 * Wraps one ProductDescription as a settings row whose managed flag is kept in
 * UpdateManagerPersistent rather than in the object itself. Each read of IsManaged checks the
 * persistent unmanaged list again. Each write adds the description to that list or removes it,
 * then saves straight away, so toggling the checkbox is stored immediately. Through ISettingValue
 * the object returns itself as its own value, so the settings base works with the product object
 * rather than a scalar.
 */
using App.Resources;

namespace JaldeMex.SoftwareUpdate.ViewModels.TabSettings
{
    /// <summary>
    ///     A product whose updates can be managed.
    /// </summary>
    public sealed class ManagedProduct : SettingsBase, ISettingValue
    {
        private readonly ProductDescription _description;
        private object _storedDefault;

        public ManagedProduct(ProductDescription description)
        {
            _description = description;
        }

        public string ProductDisplayName => _description.DisplayName;

        public string ProductVersion
        {
            get
            {
                if (!_description.VersionNotFoundInRegistry)
                {
                    return _description.Version;
                }
                return LocalizedText.General_NotAvailable();
            }
        }

        public bool IsManaged
        {
            get
            {
                // A product whose version is missing from the registry always reads as unmanaged,
                // even if it is not in the unmanaged list.
                return !_description.VersionNotFoundInRegistry && !UpdateManagerPersistent.IsProductVersionUnmanaged(_description);
            }
            set
            {
                if (value)
                {
                    UpdateManagerPersistent.RemoveUnmanagedProductVersion(_description);
                }
                else
                {
                    UpdateManagerPersistent.AddUnmanagedProductVersion(_description);
                }
                // Saved on every toggle, so this setting has no separate commit step.
                UpdateManagerPersistent.Save();
                OnPropertyChanged(StringDecoder.GetEntry699());
            }
        }

        public bool IsEnabled => !_description.VersionNotFoundInRegistry;

        public string SettingsName => ((ISettingValue)this).SettingsName;

        public ManagedProduct SettingsValue => ((ISettingValue)this).Value;

        object ISettingValue.ValueInFile
        {
            get => this;
            set { }
        }

        string ISettingValue.SettingsName
        {
            get => StringDecoder.GetEntry700();
            set { }
        }

        object ISettingValue.Value
        {
            get => this;
            set { }
        }

        object ISettingValue.StoredDefault
        {
            get => _storedDefault;
            set => _storedDefault = value;
        }
    }
}
