using System.ComponentModel.DataAnnotations;

namespace SR.Services.WebAPI.Contracts.Data
{
    /// <summary>
    /// Tracking data used when registering an asset: where it is installed and who it is registered
    /// for.
    /// </summary>
    public class ProductInstallBaseTracked
    {
        /// <summary>
        /// Gets or sets the location of the product.
        /// </summary>
        public ProductInstallBaseAddress Address { get; set; }

        /// <summary>
        /// Gets or sets a value indicating if asset is to be registered for self or someone else.
        /// </summary>
        [Required]
        public RegisterFor For { get; set; }

        /// <summary>
        /// Gets or sets site name.
        /// </summary>
        public string Site { get; set; }
    }

    /// <summary>
    /// ForMe is 0 and ForSomeoneElse is 1. An unset For reads as ForMe, and [Required] still
    /// accepts it because an enum always has a value.
    /// </summary>
    public enum RegisterFor
    {
        ForMe,

        ForSomeoneElse
    }
}
