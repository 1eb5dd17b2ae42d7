/*
 * Aggregate product record that combines details, hierarchy, install-base data and swap
 * information with three permission flags. It is also the payload of ProductUpdateParameter.
 */
using SR.Services.WebAPI.Data;

namespace SR.Services.WebAPI.Contracts.Data
{
    public class Product
    {
        public bool CanReadDetails { get; set; }

        public bool CanRegisterAsset { get; set; }

        public bool CanUpdateDetails { get; set; }

        public ProductDetails Details { get; set; }

        public ProductHierarchy Hierarchy { get; set; }

        public ProductInstallBaseTracked InstallBaseTrackedData { get; set; }

        public ProductSwapInfo SwapInfo { get; set; }
    }
}
