using Studio.Data.Model;

namespace Studio.View.Module.Device.TLV.Elements.Device.TemplateWizardFilterItems
{
    /// <summary>
    /// Device types the template wizard filters on, as the numbers DataDevice.DeviceType gives.
    /// </summary>
    public static class DeviceTypesEnum
    {
        public const int P30 = (int)DeviceTypeEnum.PX30;
    }
}
