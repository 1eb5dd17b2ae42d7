using System.Collections.Generic;
using System.Net.Http;
using System.Net.Http.Headers;
using RestSharp;
using SR.Client.Contracts.Utils;
using SR.Client.Contracts.Data;
using SR.Services.WebAPI.Contracts;
using SR.Services.WebAPI.Contracts.Data;
using SR.Services.WebAPI.Data;

namespace SR.ClientAPI.Services
{
    /// <summary>
    /// The Product client
    /// </summary>
    [ControllerName("Product")]
    public class ProductClient : BaseClient, IProductController
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="ProductClient"/> class.
        /// </summary>
        /// <param name="client">The client.</param>
        public ProductClient(SafeRepositoryRestClient client) : base(client)
        {
        }

        /// <summary>
        /// Gets the communities for product.
        /// </summary>
        /// <param name="productRef">The Product ref.</param>
        /// <param name="productSerialNumber">The Product serial no.</param>
        /// <returns>List of communities</returns>
        public IEnumerable<string> Communities(string productRef, string productSerialNumber)
        {
            // The second argument to GetServiceUrl names the action; the query values are not
            // escaped.
            var response = this.Client.ExecuteRequest(this.GetServiceUrl($"?productRef={productRef}&productSerialNumber={productSerialNumber}", "Communities"));
            return this.Client.GetResult<IEnumerable<string>>(response);
        }

        /// <summary>
        /// Gets the product.
        /// </summary>
        /// <param name="productRef">The Product reference.</param>
        /// <param name="productSerialNumber">The Product serial number.</param>
        /// <param name="locale">The locale.</param>
        /// <returns>Product</returns>
        public Product Get(string productRef, string productSerialNumber, string locale)
        {
            // A null locale is sent as an empty "locale=" value.
            var response = this.Client.ExecuteRequest(this.GetServiceUrl($"?productRef={productRef}&productSerialNumber={productSerialNumber}&locale={locale}", "Get"));
            return this.Client.GetResult<Product>(response);
        }

        /// <summary>
        /// Gets the product swap information.
        /// </summary>
        /// <param name="productRef">The Product reference.</param>
        /// <param name="productSerialNumber">The Product serial number.</param>
        /// <returns>product swap info object</returns>
        public ProductSwapInfo GetProductSwapInfo(string productRef, string productSerialNumber)
        {
            var response = this.Client.ExecuteRequest(this.GetServiceUrl($"?productRef={productRef}&productSerialNumber={productSerialNumber}", "GetProductSwapInfo"));
            return this.Client.GetResult<ProductSwapInfo>(response);
        }

        /// <summary>
        /// Pictures the specified product reference.
        /// </summary>
        /// <param name="productRef">The product reference.</param>
        /// <returns>
        /// Task HttpResponseMessage
        /// </returns>
        public HttpResponseMessage Picture(string productRef)
        {
            // The raw response is wrapped rather than deserialized, since the body is image bytes.
            var response = this.Client.ExecuteRequest(this.GetServiceUrl($"?productRef={productRef}", "Picture"));
            var result = new HttpResponseMessage(response.StatusCode);
            // RawBytes holds the whole body; a missing or empty body becomes empty content.
            result.Content = new ByteArrayContent(response.RawBytes);
            // A null or empty ContentType from the response makes this header constructor throw.
            result.Content.Headers.ContentType = new MediaTypeHeaderValue(response.ContentType);

            return result;
        }

        /// <summary>
        /// Posts the specified product definition.
        /// </summary>
        /// <param name="productRef">The product reference.</param>
        /// <param name="productSerialNumber">The Product serial number.</param>
        /// <param name="parameter">The parameter.</param>
        /// <param name="communityId">The community identifier.</param>
        /// <returns>bool</returns>
        public bool Post(string productRef, string productSerialNumber, ProductUpdateParameter parameter, string communityId)
        {
            // Post, RegisterAsset and RegisterExternalAsset send the same query and body and
            // differ only in action name.
            var response = this.Client.ExecuteRequest(this.GetServiceUrl($"?productRef={productRef}&productSerialNumber={productSerialNumber}&communityId={communityId}", "Post"), parameter, Method.POST);
            return this.Client.GetResult<bool>(response);
        }

        /// <summary>
        /// Registers the asset.
        /// </summary>
        /// <param name="productRef">The Asset reference.</param>
        /// <param name="productSerialNumber">The Asset serial no.</param>
        /// <param name="parameter">The parameter.</param>
        /// <param name="communityId">The community identifier.</param>
        /// <returns>bool</returns>
        public bool RegisterAsset(string productRef, string productSerialNumber, ProductUpdateParameter parameter, string communityId)
        {
            var response = this.Client.ExecuteRequest(this.GetServiceUrl($"?productRef={productRef}&productSerialNumber={productSerialNumber}&communityId={communityId}", "RegisterAsset"), parameter, Method.POST);
            return this.Client.GetResult<bool>(response);
        }

        /// <summary>
        /// Registers the external asset.
        /// </summary>
        /// <param name="productRef">The Product reference.</param>
        /// <param name="productSerialNumber">The Product serial number.</param>
        /// <param name="parameter">The parameter.</param>
        /// <param name="communityId">The community identifier.</param>
        /// <returns>bool</returns>
        public bool RegisterExternalAsset(string productRef, string productSerialNumber, ProductUpdateParameter parameter, string communityId)
        {
            var response = this.Client.ExecuteRequest(this.GetServiceUrl($"?productRef={productRef}&productSerialNumber={productSerialNumber}&communityId={communityId}", "RegisterExternalAsset"), parameter, Method.POST);
            return this.Client.GetResult<bool>(response);
        }

        /// <summary>
        /// Searches the product.
        /// </summary>
        /// <param name="query">The query.</param>
        /// <param name="pageSize">Size of the page.</param>
        /// <param name="pageNo">The page no.</param>
        /// <param name="locale">The locale.</param>
        /// <param name="fullProductCatalog">The full product catalog.</param>
        /// <returns>
        /// Product List result
        /// </returns>
        public ProductListResult Search(string query, int pageSize, int pageNo, string locale, bool fullProductCatalog)
        {
            // The boolean appears as "True" or "False", the default text form in .NET.
            var response = this.Client.ExecuteRequest(this.GetServiceUrl($"?query={System.Uri.EscapeDataString(query ?? string.Empty)}&pageSize={pageSize}&pageNo={pageNo}&locale={locale}&fullProductCatalog={fullProductCatalog}", "Search"));
            return this.Client.GetResult<ProductListResult>(response);
        }

        /// <summary>
        /// Swaps the source and destination.
        /// </summary>
        /// <param name="srcRef">The SRC reference.</param>
        /// <param name="srcSn">The SRC sn.</param>
        /// <param name="dstRef">The DST reference.</param>
        /// <param name="dstSn">The DST sn.</param>
        /// <param name="swapDate">The swap date.</param>
        public void Swap(string srcRef, string srcSn, string dstRef, string dstSn, System.DateTime? swapDate = null)
        {
            // Query names here are srcSN and dstSN, unlike the sourceRef-style names in the BOM
            // swap.
            var uri = $"?srcRef={srcRef}&srcSN={srcSn}&dstRef={dstRef}&dstSN={dstSn}";
            if (swapDate.HasValue)
            {
                // The "s" format gives a sortable timestamp without offset, e.g.
                // 2020-01-02T03:04:05.
                uri = uri + $"&swapDate={swapDate.Value.ToString("s")}";
            }

            // The result is discarded; only a non-success status raises an error.
            this.Client.ExecuteRequest(this.GetServiceUrl(uri, "Swap"), null, Method.POST);
        }
    }
}
