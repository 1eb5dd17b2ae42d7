using System.Net.Http;
using RestSharp;
using SR.Client.Contracts.Utils;
using SR.Client.Contracts.Data;
using SR.Services.WebAPI.Contracts;

namespace SR.ClientAPI.Services
{
    /// <summary>
    /// A rest client for SRController
    /// </summary>
    [ControllerName("SR")]
    public class SRClient : BaseClient, ISRController
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="SRClient"/> class.
        /// </summary>
        /// <param name="client">The client.</param>
        public SRClient(SafeRepositoryRestClient client) : base(client)
        {
        }

        /// <summary>
        /// Posts the specified product reference.
        /// </summary>
        /// <param name="productRef">The product reference.</param>
        /// <param name="productSerialNumber">The product serial number.</param>
        /// <returns>Task</returns>
        public HttpResponseMessage Post(string productRef, string productSerialNumber)
        {
            // Only the status code is kept; the response body and headers are dropped.
            var response = this.Client.ExecuteRequest(this.GetServiceUrl($"?productRef={productRef}&productSerialNumber={productSerialNumber}", "Post"), null, Method.POST);
            // A status outside the expected list throws earlier inside ExecuteRequest, so this
            // normally carries a success code.
            return new HttpResponseMessage(response.StatusCode);
        }
    }
}
