using System.Collections.Generic;
using System.Reflection;
using RestSharp;
using SR.Client.Contracts.Utils;
using SR.Client.Contracts.Data;
using SR.Services.WebAPI.Contracts;
using SR.Services.WebAPI.Data;

namespace SR.ClientAPI.Services
{
    /// <summary>
    /// ProductHierarchy http provider
    /// </summary>
    [ControllerName("ProductHierarchy")]
    public class ProductHierarchyClient : BaseClient, IProductHierarchyController
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="ProductHierarchyClient" /> class.
        /// </summary>
        /// <param name="client">The client.</param>
        public ProductHierarchyClient(SafeRepositoryRestClient client) : base(client)
        {
        }

        /// <summary>
        /// Add child product for specific product
        /// </summary>
        /// <param name="parentRef">The parent reference.</param>
        /// <param name="parentSn">The parent serialnumber.</param>
        /// <param name="childRef">The child reference.</param>
        /// <param name="childSn">The child serialnumber.</param>
        public void AddChild(string parentRef, string parentSn, string childRef, string childSn)
        {
            // The segment "AddChild" is taken from the method name, so the method name is part of
            // the route.
            this.Client.ExecuteRequest($"{this.BaseUrl}/{parentRef}/{parentSn}/{MethodBase.GetCurrentMethod().Name}/{childRef}/{childSn}", null, Method.PUT);
        }

        /// <summary>
        /// Adds the children nodes
        /// </summary>
        /// <param name="parentRef">The parent reference.</param>
        /// <param name="parentSn">The parent serialnumber.</param>
        /// <param name="children">The children.</param>
        public void AddChildren(string parentRef, string parentSn, IEnumerable<ProductHierarchyNode> children)
        {
            // The children collection is serialized as the request body of the PUT.
            this.Client.ExecuteRequest($"{this.BaseUrl}/{parentRef}/{parentSn}/{MethodBase.GetCurrentMethod().Name}", children, Method.PUT);
        }

        /// <summary>
        /// Get child products for specific product
        /// </summary>
        /// <param name="productRef">The product ref.</param>
        /// <param name="productSerialNumber">The product serial number.</param>
        /// <returns>
        /// Product hierachy
        /// </returns>
        public ProductHierarchy Get(string productRef, string productSerialNumber)
        {
            // Produces ".../ref/sn/Get", so the route depends on this method's name.
            var response = this.Client.ExecuteRequest($"{this.BaseUrl}/{productRef}/{productSerialNumber}/{MethodBase.GetCurrentMethod().Name}");
            return this.Client.GetResult<ProductHierarchy>(response);
        }

        /// <summary>
        /// Remove child product for specific product
        /// </summary>
        /// <param name="parentRef">The parent reference.</param>
        /// <param name="parentSn">The parent serialnumber.</param>
        /// <param name="childRef">The child reference.</param>
        /// <param name="childSn">The child serialnumber.</param>
        public void RemoveChild(string parentRef, string parentSn, string childRef, string childSn)
        {
            // Route segment "RemoveChild" comes from the method name, matching AddChild's layout.
            this.Client.ExecuteRequest($"{this.BaseUrl}/{parentRef}/{parentSn}/{MethodBase.GetCurrentMethod().Name}/{childRef}/{childSn}", null, Method.DELETE);
        }

        /// <summary>
        /// Removes the children specific hierarchal node.
        /// </summary>
        /// <param name="parentRef">The parent reference.</param>
        /// <param name="parentSn">The parent serialnumber.</param>
        /// <param name="children">The children.</param>
        public void RemoveChildren(string parentRef, string parentSn, IEnumerable<ProductHierarchyNode> children)
        {
            // Sends the children as the body of a DELETE request.
            this.Client.ExecuteRequest($"{this.BaseUrl}/{parentRef}/{parentSn}/{MethodBase.GetCurrentMethod().Name}", children, Method.DELETE);
        }
       
    }
}
