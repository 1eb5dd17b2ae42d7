/*
 * Descriptive product fields: a text description, the device type, an image link and the range.
 */
namespace SR.Services.WebAPI.Contracts.Data
{
    public class ProductDetails
    {
        public string Description { get; set; }

        public string DeviceType { get; set; }

        public string ImageUrl { get; set; }

        public string Range { get; set; }
    }
}
