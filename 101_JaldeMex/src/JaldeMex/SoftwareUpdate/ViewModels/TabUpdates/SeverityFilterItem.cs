using JaldeMex.SesuBrick;

namespace JaldeMex.SoftwareUpdate.ViewModels.TabUpdates
{
    public class SeverityFilterItem : FilterItem
    {
        public SeverityType Severity { get; set; }
    }
}
