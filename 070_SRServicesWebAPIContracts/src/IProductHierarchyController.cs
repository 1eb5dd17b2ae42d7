using SR.Services.WebAPI.Data;
using System.Collections.Generic;

namespace SR.Services.WebAPI.Contracts
{
    /// <summary>
    /// Parent-child links between product instances, each identified by a reference and serial
    /// number pair. The plural methods take a collection of nodes, so several children can be added
    /// or removed in one call. Get returns the parent and the direct children of the given product.
    /// </summary>
    public interface IProductHierarchyController
    {
        /// <summary>
        ///     Adds a child product to a <paramref name="parentRef">parent product</paramref> or its
        ///     <paramref name="parentSn">serial number</paramref>.
        /// </summary>
        /// <param name="parentRef">Reference of the parent product.</param>
        /// <param name="parentSn">Serial number of the parent product.</param>
        /// <param name="childRef">Reference of the product child.</param>
        /// <param name="childSn">Serial number product child.</param>
        void AddChild(string parentRef, string parentSn, string childRef, string childSn);

        /// <summary>
        ///     Adds a collection of child products to a <paramref name="parentRef">parent product</paramref> or its
        ///     <paramref name="parentSn">serial number</paramref>.
        /// </summary>
        /// <param name="parentRef">Reference of the parent product.</param>
        /// <param name="parentSn">Serial number of the parent product.</param>
        /// <param name="children">Collection of children.</param>
        void AddChildren(string parentRef, string parentSn, IEnumerable<ProductHierarchyNode> children);

        /// <summary>
        ///     Gets the hierarchy of a <paramref name="productRef">product</paramref>.
        /// </summary>
        /// <param name="productRef">Product reference</param>
        /// <param name="productSerialNumber">Product serialnumber</param>
        /// <returns>A <see cref="ProductHierarchy">product hierarchy</see>.</returns>
        ProductHierarchy Get(string productRef, string productSerialNumber);

        /// <summary>
        ///     Removes a child product to a <paramref name="parentRef">parent product</paramref> or its
        ///     <paramref name="parentSn">serial number</paramref>.
        /// </summary>
        /// <param name="parentRef">Reference of the parent product.</param>
        /// <param name="parentSn">Serial number of the parent product.</param>
        /// <param name="childRef">Reference of the product child.</param>
        /// <param name="childSn">Serial number product child.</param>
        void RemoveChild(string parentRef, string parentSn, string childRef, string childSn);

        /// <summary>
        ///     Removes child products to a <paramref name="parentRef">parent product</paramref> or its
        ///     <paramref name="parentSn">serial number</paramref>.
        /// </summary>
        /// <param name="parentRef">Reference of the parent product.</param>
        /// <param name="parentSn">Serial number of the parent product.</param>
        /// <param name="children">Collection of children.</param>
        void RemoveChildren(string parentRef, string parentSn, IEnumerable<ProductHierarchyNode> children);
    }
}
