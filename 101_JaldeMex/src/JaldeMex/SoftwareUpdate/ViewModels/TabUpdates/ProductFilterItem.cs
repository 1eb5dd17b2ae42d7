namespace JaldeMex.SoftwareUpdate.ViewModels.TabUpdates
{
    public class ProductFilterItem : FilterItem
    {
        public string ProductCode { get; set; }
    }
}
