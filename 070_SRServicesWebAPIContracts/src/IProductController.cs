using SR.Services.WebAPI.Contracts.Data;
using SR.Services.WebAPI.Data;
using System;
using System.Collections.Generic;
using System.Net.Http;

namespace SR.Services.WebAPI.Contracts
{
    /// <summary>
    /// Product endpoints keyed by product reference and serial number. Post and the asset
    /// registration methods take a ProductUpdateParameter whose Product is required, and they
    /// return whether the call succeeded. Post makes communityId optional, while RegisterAsset and
    /// RegisterExternalAsset require it to be passed. Search pages its results: pageSize sets how
    /// many items a page holds and pageNo picks the page, so a pageSize of 20 with pageNo 2 asks
    /// for the second block of 20. fullProductCatalog widens the search scope. Swap links an
    /// end-of-life product to its replacement. A null swapDate leaves the effective date for the
    /// service to decide.
    /// </summary>
    public interface IProductController
    {
        /// <summary>
        ///     Gets the list of community the connected user uses(and have read access) to attach its
        ///     <see cref="CommunityResult">documents</see> to a
        ///     <paramref name="productRef">product</paramref> or its
        ///     <paramref name="productSerialNumber">serialNumber</paramref>.
        /// </summary>
        /// <param name="productRef">Reference of the product.</param>
        /// <param name="productSerialNumber">Serial number of the product.</param>
        /// <returns>List of <see cref="CommunityResult">community</see> names.</returns>
        IEnumerable<string> Communities(string productRef, string productSerialNumber);

        /// <summary>
        ///     Gets a <see cref="Product">product</see> details.
        /// </summary>
        /// <param name="productRef">Reference of the product.</param>
        /// <param name="productSerialNumber">Serial number of the product.</param>
        /// <param name="locale">ISO Locale</param>
        /// <returns>A <see cref="Product">product</see> details.</returns>
        Product Get(string productRef, string productSerialNumber, string locale);

        /// <summary>
        ///     Gets the swap information of the product.
        /// </summary>
        /// <param name="productRef">Reference of the product.</param>
        /// <param name="productSerialNumber">Serial number of the product.</param>
        /// <returns>Swap information of the product.</returns>
        ProductSwapInfo GetProductSwapInfo(string productRef, string productSerialNumber);

        /// <summary>
        ///     Gets the picture of a <paramref name="productRef">product</paramref>.
        /// </summary>
        /// <param name="productRef">Reference of the product.</param>
        /// <returns>The picture link of <see cref="HttpResponseMessage">product</see>.</returns>
        HttpResponseMessage Picture(string productRef);

        /// <summary>
        ///     Adds a new Product.
        /// </summary>
        /// <param name="productRef">The product reference.</param>
        /// <param name="productSerialNumber">The Product serial number.</param>
        /// <param name="communityId">Community identifier.</param>
        /// <param name="parameter">Product parameters.</param>
        /// <returns>
        ///        boolean is response status success
        /// </returns>
        bool Post(string productRef, string productSerialNumber, ProductUpdateParameter parameter,
         string communityId = null);

        /// <summary>
        ///     Registers an asset.
        /// </summary>
        /// <param name="productRef">The product reference.</param>
        /// <param name="productSerialNumber">The Product serial number.</param>
        /// <param name="parameter">Product parameters.</param>
        /// <param name="communityId">Community identifier.</param>
        /// <returns>
        ///        boolean is response status success
        /// </returns>
        bool RegisterAsset(string productRef, string productSerialNumber, ProductUpdateParameter parameter,
            string communityId);

        /// <summary>
        ///     Registers an external asset.
        /// </summary>
        /// <param name="productRef">The product reference.</param>
        /// <param name="productSerialNumber">The Product serial number.</param>
        /// <param name="parameter">Product parameters.</param>
        /// <param name="communityId">Community identifier.</param>
        /// <returns>
        ///        boolean is response status success
        /// </returns>
        bool RegisterExternalAsset(string productRef, string productSerialNumber, ProductUpdateParameter parameter, string communityId);

        /// <summary>
        ///     Filters a list of products using a <paramref name="query">filter</paramref>.
        /// </summary>
        /// <param name="query">filter query criteria</param>
        /// <param name="pageSize">number of items per page</param>
        /// <param name="pageNo">page number required</param>
        /// <param name="locale">ISO locale</param>
        /// <param name="fullProductCatalog">search in full product catalog</param>
        /// <returns>List of <see cref="ProductSearchInfo">products</see></returns>
        ProductListResult Search(string query, int pageSize, int pageNo, string locale, bool fullProductCatalog);

        /// <summary>
        ///     Swap a <paramref name="srcRef">end of life product</paramref> to a
        ///     <paramref name="dstRef">new version product</paramref>.
        /// </summary>
        /// <param name="srcRef">Reference of the end of life product.</param>
        /// <param name="srcSn">Serial number of the end of life product.</param>
        /// <param name="dstRef">Reference of the new version product.</param>
        /// <param name="dstSn">Serial number of the new version product.</param>
        /// <param name="swapDate">Effective swap date.</param>
        void Swap(string srcRef, string srcSn, string dstRef, string dstSn, DateTime? swapDate = null);
    }
}
