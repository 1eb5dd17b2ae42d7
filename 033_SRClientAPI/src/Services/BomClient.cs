using RestSharp;
using SR.Client.Contracts.Utils;
using SR.Client.Contracts.Data;
using SR.Services.WebAPI.Contracts;
using SR.Services.WebAPI.Contracts.Data;
using SR.Services.WebAPI.Data;

namespace SR.ClientAPI.Services
{
    /// <summary>
    /// Rest client for BomController
    /// </summary>
    [ControllerName("Bom")]
    public class BOMClient : BaseClient, IBomController
    {
        /// <summary>
        /// Path segment between the BOM id and the item id in every item route, as in
        /// "Bom/42/ITEM/7".
        /// </summary>
        private const string ItemPath = "ITEM";

        /// <summary>
        /// Initializes a new instance of the <see cref="BOMClient"/> class.
        /// </summary>
        /// <param name="client">The client.</param>
        public BOMClient(SafeRepositoryRestClient client) : base(client)
        {
        }

        /// <summary>
        /// Deletes the bom with specified identifier.
        /// </summary>
        /// <param name="bomId">The bom identifier.</param>
        /// <returns><see cref="BomResult" /></returns>
        public bool Delete(string bomId)
        {
            // Uses BaseUrl directly rather than GetServiceUrl, so the id becomes a path segment,
            // as in "Bom/42".
            var response = this.Client.ExecuteRequest(BaseUrl + "/" + bomId, null, Method.DELETE);
            return this.Client.GetResult<bool>(response);
        }

        /// <summary>
        /// Gets the bom with specified identifier.
        /// </summary>
        /// <param name="bomId">The bom identifier.</param>
        /// <returns><see cref="BomResult" /></returns>
        public BomResult Get(string bomId)
        {
            var response = this.Client.ExecuteRequest(BaseUrl + "/" + bomId);
            return this.Client.GetResult<BomResult>(response);
        }

        /// <summary>
        /// Gets the specified product reference.
        /// </summary>
        /// <param name="productRef">The product reference.</param>
        /// <param name="productSerialNumber">The product serial number.</param>
        /// <returns>
        /// BomResult
        /// </returns>
        public BomResult Get(string productRef, string productSerialNumber)
        {
            // The trailing slash is part of the route sent for this overload.
            var response = this.Client.ExecuteRequest(BaseUrl + "/" + productRef + "/" + productSerialNumber + "/");
            return this.Client.GetResult<BomResult>(response);
        }

        /// <summary>
        /// Gets the specified product reference.
        /// </summary>
        /// <param name="productRef">The product reference.</param>
        /// <param name="productSerialNumber">The product serial number.</param>
        /// <param name="locale">The locale.</param>
        /// <returns>
        /// BomResult
        /// </returns>
        public BomResult GetLocalized(string productRef, string productSerialNumber, string locale)
        {
            // "GetLocalized" is a fixed path segment, giving "Bom/GetLocalized/ref/sn/en-US" for
            // reference "ref", serial "sn", locale "en-US".
            var response = this.Client.ExecuteRequest(BaseUrl + "/GetLocalized/" + productRef + "/" + productSerialNumber + "/" + locale);
            return this.Client.GetResult<BomResult>(response);
        }

        /// <summary>
        /// Gets the specified product reference.
        /// </summary>
        /// <param name="bomId">The bom identifier.</param>
        /// <param name="locale">The locale.</param>
        /// <returns>
        /// BomResult
        /// </returns>
        public BomResult GetLocalized(string bomId, string locale)
        {
            // Shares the GetLocalized segment with the three-part overload; the server tells them
            // apart by segment count.
            var response = this.Client.ExecuteRequest(BaseUrl + "/GetLocalized/" + bomId + "/" + locale);
            return this.Client.GetResult<BomResult>(response);
        }

        /// <summary>
        /// Deletes the item with Id itemId from the BOM with Id bomId.
        /// </summary>
        /// <param name="bomId">The bom identifier.</param>
        /// <param name="itemId">The item identifier.</param>
        /// <returns>boolean</returns>
        public bool ItemDelete(string bomId, string itemId)
        {
            var response = this.Client.ExecuteRequest(BaseUrl + "/" + bomId + "/" + ItemPath + "/" + itemId, null, Method.DELETE);
            return this.Client.GetResult<bool>(response);
        }

        /// <summary>
        /// Gets the item with Id itemId belonging to the BOM with Id bomId.
        /// </summary>
        /// <param name="bomId">The bom identifier.</param>
        /// <param name="itemId">The item identifier.</param>
        /// <returns>
        /// BomItemResult
        /// </returns>
        public BomItemResult ItemGet(string bomId, string itemId)
        {
            var response = this.Client.ExecuteRequest(BaseUrl + "/" + bomId + "/" + ItemPath + "/" + itemId);
            return this.Client.GetResult<BomItemResult>(response);
        }

        /// <summary>
        /// Inserts an item into the BOM with Id bomId; this is basically children of the root node.
        /// </summary>
        /// <param name="bomId">The bom identifier.</param>
        /// <param name="bomItemData">The bom item data.</param>
        /// <returns>
        /// new item Id
        /// </returns>
        public string ItemPost(string bomId, BomItemParameter bomItemData)
        {
            // A null parent places the item directly under the root node.
            return this.ItemPost(bomId, null, bomItemData);
        }

        /// <summary>
        /// Inserts an item into the BOM with Id bomId; this is basically children of the parent.
        /// </summary>
        /// <param name="bomId">The bom identifier.</param>
        /// <param name="parentItemId">The parent item identifier.</param>
        /// <param name="bomItemData">The bom item data.</param>
        /// <returns>
        /// new bom item id
        /// </returns>
        public string ItemPost(string bomId, string parentItemId, BomItemParameter bomItemData)
        {
            // With a null parent the URL ends in "ITEM/", which posts to the BOM's root.
            var response = this.Client.ExecuteRequest(BaseUrl + "/" + bomId + "/" + ItemPath + "/" + parentItemId, bomItemData, Method.POST);
            return this.Client.GetResult<string>(response);
        }

        /// <summary>
        /// Inserts an item into the BOM with Id bomId; this is basically children of the root node.
        /// </summary>
        /// <param name="bomId">The bom identifier.</param>
        /// <param name="itemId">The item identifier.</param>
        /// <param name="bomItemData">The bom item data.</param>
        /// <returns>boolean</returns>
        public bool ItemPut(string bomId, string itemId, BomItemParameter bomItemData)
        {
            // Replaces the item's data with bomItemData at the same item id.
            var response = this.Client.ExecuteRequest(BaseUrl + "/" + bomId + "/" + ItemPath + "/" + itemId, bomItemData, Method.PUT);
            return this.Client.GetResult<bool>(response);
        }

        /// <summary>
        /// Posts the specified product reference; Inserts the BOM into the product definition data and returns the Id.
        /// </summary>
        /// <param name="productRef">The product reference.</param>
        /// <param name="productSerialNumber">The product serial number.</param>
        /// <param name="bomData">The bom data.</param>
        /// <returns>
        /// new bom Id
        /// </returns>
        public string Post(string productRef, string productSerialNumber, BomParameter bomData)
        {
            // Returns the id the server assigns to the new BOM.
            var response = this.Client.ExecuteRequest(BaseUrl + "/" + productRef + "/" + productSerialNumber, bomData, Method.POST);
            return this.Client.GetResult<string>(response);
        }

        /// <summary>
        /// Puts the specified bom identifier;  This method would override the existing BOM which has same Id ( = bomId)
        /// </summary>
        /// <param name="bomId">The bom identifier.</param>
        /// <param name="bomData">The bom data.</param>
        /// <returns>boolean</returns>
        public bool Put(string bomId, BomParameter bomData)
        {
            var response = this.Client.ExecuteRequest(BaseUrl + "/" + bomId, bomData, Method.PUT);
            return this.Client.GetResult<bool>(response);
        }

        /// <summary>
        /// Swaps the specified source reference.
        /// </summary>
        /// <param name="sourceRef">The source reference.</param>
        /// <param name="sourceSerialNumber">The source serial number.</param>
        /// <param name="destinationRef">The destination reference.</param>
        /// <param name="destinationSerialNumber">The destination serial number.</param>
        /// <param name="comments">The comments.</param>
        /// <returns>
        /// boolean
        /// </returns>
        public bool Swap(string sourceRef, string sourceSerialNumber, string destinationRef, string destinationSerialNumber, string comments = null)
        {
            // Values are concatenated unescaped into the query string.
            var uri = "?sourceRef=" + sourceRef + "&sourceSerialNumber=" + sourceSerialNumber + "&destinationRef=" + destinationRef + "&destinationSerialNumber=" + destinationSerialNumber;
            if (!string.IsNullOrEmpty(comments))
            {
                // The comments parameter is left off entirely when null or empty.
                uri = uri + "&comments=" + System.Net.WebUtility.UrlEncode(comments);
            }

            // An empty string is sent as the body even though all data travels in the query.
            var response = this.Client.ExecuteRequest(this.GetServiceUrl(uri), string.Empty, Method.PUT);
            return this.Client.GetResult<bool>(response);
        }
    }
}
