using System.Net.Http;

namespace SR.Services.WebAPI.Contracts
{
    /// <summary>
    /// Returns the raw HTTP response, so the generated link is read from that response.
    /// </summary>
    public interface ISRController
    {
        /// <summary>
        ///     Generates the SR link.
        /// </summary>
        /// <param name="productRef">Reference of the product.</param>
        /// <param name="productSerialNumber">Serial number of the product.</param>
        /// <returns>A link.</returns>
        HttpResponseMessage Post(string productRef, string productSerialNumber);
    }
}
