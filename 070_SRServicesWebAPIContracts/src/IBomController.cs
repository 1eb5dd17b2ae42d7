using SR.Services.WebAPI.Contracts.Data;

namespace SR.Services.WebAPI.Contracts
{
    /// <summary>
    ///     Manages the products bills of materials (BOM).
    /// </summary>
    public interface IBomController
    {
        /// <summary>
        ///     Deletes the Bill of material associated to the product.
        /// </summary>
        /// <param name="bomId">The id of the bom to delete</param>
        /// <returns>True when the deletion is done.</returns>
        bool Delete(string bomId);

        /// <summary>
        ///     Gets the Bill of materials of the product.
        /// </summary>
        /// <param name="bomId">Id of the Bom to get</param>
        /// <returns>An instance of <see cref="BomResult">Bom</see>.</returns>
        BomResult Get(string bomId);

        /// <summary>
        ///     Gets the Bill of materials of the product and of all its children.
        /// </summary>
        /// <param name="productRef">Reference of the product.</param>
        /// <param name="productSerialNumber">Serial number of the product</param>
        /// <returns>An instance of <see cref="BomResult">Bom</see>.</returns>
        BomResult Get(string productRef, string productSerialNumber);

        /// <summary>
        ///     Gets the Bill of materials of the product and of all its children.
        /// </summary>
        /// <param name="productRef">Reference of the product.</param>
        /// <param name="productSerialNumber">Serial number of the product</param>
        /// <param name="locale">ISO Locale used to read description</param>
        /// <returns>An instance of <see cref="BomResult">Bom</see>.</returns>
        BomResult GetLocalized(string productRef, string productSerialNumber, string locale);

        /// <summary>
        ///     Gets the Bill of materials of the product and of all its children.
        /// </summary>
        /// <param name="bomId">Id of the Bom to get</param>
        /// <param name="locale">ISO Locale used to read description</param>
        /// <returns>An instance of <see cref="BomResult">Bom</see>.</returns>
        BomResult GetLocalized(string bomId, string locale);

        /// <summary>
        ///     Delete an item from the <see cref="BomResult">Bom</see>.
        /// </summary>
        /// <param name="bomId">Bom id.</param>
        /// <param name="itemId">Item id.</param>
        /// <returns>True when the deletion is done.</returns>
        bool ItemDelete(string bomId, string itemId);

        /// <summary>
        ///     Gets an item.
        /// </summary>
        /// <returns>An instance of <see cref="BomItemResult">bom item</see>.</returns>
        BomItemResult ItemGet(string bomId, string itemId);

        /// <summary>
        ///     Creates a new <see cref="BomItemResult">bom item</see> without parent in the <see cref="BomResult">bom</see>.
        /// </summary>
        /// <param name="bomId">Bom id.</param>
        /// <param name="bomItemData">Bom item to add in the bom.</param>
        /// <returns>Id of the <see cref="BomItemResult">bom item</see>.</returns>
        string ItemPost(string bomId, BomItemParameter bomItemData);

        /// <summary>
        ///     Creates a new <see cref="BomItemResult">bom item</see> with a parent in the <see cref="BomResult">bom</see>.
        /// </summary>
        /// <param name="bomId">Bom id.</param>
        /// <param name="parentItemId">Parent item id.</param>
        /// <param name="bomItemData">Bom item to add in the bom.</param>
        /// <returns>Id of the <see cref="BomItemResult">bom item</see>.</returns>
        string ItemPost(string bomId, string parentItemId, BomItemParameter bomItemData);

        /// <summary>
        ///     Modifies an <see cref="BomItemResult">bom item</see>.
        /// </summary>
        /// <param name="bomId">Bom id.</param>
        /// <param name="itemId">Item id.</param>
        /// <param name="bomItemData">New values for the bom item.</param>
        /// <returns>True when the modification is done.</returns>
        bool ItemPut(string bomId, string itemId, BomItemParameter bomItemData);

        /// <summary>
        ///     Creates a new <see cref="BomResult">bill of materials.</see>
        /// </summary>
        /// <param name="productRef">Reference of the product.</param>
        /// <param name="productSerialNumber">Serial number of the product</param>
        /// <param name="bomData">Data of the new Bill of materials</param>
        /// <returns>
        ///     Id the of the newly created bill of materials.
        /// </returns>
        string Post(string productRef, string productSerialNumber, BomParameter bomData);

        /// <summary>
        ///     Modifies an existing <see cref="BomResult">bill of materials.</see>
        /// </summary>
        /// <param name="bomId">Bom id.</param>
        /// <param name="bomData">Data of the new Bill of materials</param>
        /// <returns>
        ///     True in case of success
        /// </returns>
        bool Put(string bomId, BomParameter bomData);

        /// <summary>
        ///     Creates the swap linking between the source and the destination.
        ///     SR will automatically swap the destination by the source.
        /// </summary>
        /// <param name="sourceRef">Source reference product.</param>
        /// <param name="sourceSerialNumber">Source product serial number.</param>
        /// <param name="destinationRef">Destination reference product.</param>
        /// <param name="destinationSerialNumber">Destination product serial number.</param>
        /// <param name="comments">The comments of the swap.</param>
        /// <returns>True in case of success.</returns>
        bool Swap(string sourceRef, string sourceSerialNumber, string destinationRef, string destinationSerialNumber, string comments = null);
    }
}
