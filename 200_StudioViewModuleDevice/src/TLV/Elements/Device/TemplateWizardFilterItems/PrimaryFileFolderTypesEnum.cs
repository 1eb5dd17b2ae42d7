using Studio.Data.Model.Configuration;

namespace Studio.View.Module.Device.TLV.Elements.Device.TemplateWizardFilterItems
{
    /// <summary>
    /// Primary file folders the template wizard filters on, numbered as DataFileFolder.FolderTypeId.
    /// </summary>
    public enum PrimaryFileFolderTypesEnum
    {
        SettingFiles = FileFolderEnum.Settings
    }
}
