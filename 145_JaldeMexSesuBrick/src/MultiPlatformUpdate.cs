using SesuContracts;

namespace JaldeMex.SesuBrick
{
    /// <summary>
    /// An update that serves several platforms of a product; its product name comes from the
    /// local product configuration rather than from the server.
    /// </summary>
    public class MultiPlatformUpdate : BaseUpdate
    {
        public MultiPlatformUpdate(UpdateDescription description) : base(description)
        {
        }

        public string ProductNameFromLuSettingsFile { get; set; }

        public override string ProductName => string.IsNullOrEmpty(ProductNameFromLuSettingsFile) ? base.ProductName : ProductNameFromLuSettingsFile;
    }
}
