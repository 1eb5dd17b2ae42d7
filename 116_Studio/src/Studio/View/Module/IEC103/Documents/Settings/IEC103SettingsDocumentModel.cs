namespace Studio.View.Module.IEC103.Documents.Settings
{
    using Studio.Data.Driver;
    using Studio.View.Module.Document;
    using Studio.View.Module.Documents.SettingsDocumentFormatters;
    using Studio.View.Module.IEC103.Documents.Settings.Model;

    /// <summary>
    /// Settings tree model for IEC 103 files; its setting items are IEC 103 items, which refresh
    /// their values from the file and copy multi-line values.
    /// </summary>
    public class IEC103SettingsDocumentModel : SettingsDocumentModel
    {
        public IEC103SettingsDocumentModel(SettingsDocumentFormatter formatter)
            : base(formatter)
        {
        }

        protected override SettingsDocumentItem CreateSettingItem(SettingsDocumentBaseItem parent, ISetting setting)
        {
            return new IEC103SettingsDocumentItem(parent, setting, mCellAddressFormatter);
        }
    }
}
