using System.Collections.Generic;
using RestSharp;
using SR.Client.Contracts.Data;
using SR.Client.Contracts.Utils;
using SR.Services.WebAPI.Contracts;
using SR.Services.WebAPI.Data;

namespace SR.ClientAPI.Services
{
    /// <summary>
    /// A rest client for BookMarkController
    /// </summary>
    [ControllerName("BookMark")]
    public class BookMarkClient : BaseClient, IBookMarkController
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="BookMarkClient"/> class.
        /// </summary>
        /// <param name="client">The client.</param>
        public BookMarkClient(SafeRepositoryRestClient client)
        : base(client)
        {
        }

        /// <summary>
        /// Deletes the bookmark with matching reference and serial numbers
        /// </summary>
        /// <param name="reference">The reference.</param>
        /// <param name="serialNumber">The serial number.</param>
        public void Delete(string reference, string serialNumber)
        {
            // Values are interpolated unescaped, so an ampersand or equals sign in either argument
            // changes the query.
            var uri = $"?reference={reference}&serialNumber={serialNumber}";
            // Delete, Post and Put discard the response; failures surface only as exceptions from
            // ExecuteRequest.
            this.Client.ExecuteRequest(this.GetServiceUrl(uri), null, Method.DELETE);
        }

        /// <summary>
        /// Lists all the bookmarks associated with the user
        /// </summary>
        /// <returns>Collection of bookmarks</returns>
        public BookMarkListResult List()
        {
            // An empty path targets the controller root, which lists the current user's bookmarks.
            var response = this.Client.ExecuteRequest(this.GetServiceUrl(string.Empty));
            return this.Client.GetResult<BookMarkListResult>(response);
        }

        /// <summary>
        /// Adds a new bookmark for the user based on the parameters
        /// </summary>
        /// <param name="bookMark">The book mark.</param>
        public void Post(BookMark bookMark)
        {
            this.Client.ExecuteRequest(this.GetServiceUrl(string.Empty), bookMark, Method.POST);
        }

        /// <summary>
        /// Updates an existing bookmark for the user based on the parameters
        /// </summary>
        /// <param name="bookMark">The book mark.</param>
        public void Put(BookMark bookMark)
        {
            this.Client.ExecuteRequest(this.GetServiceUrl(string.Empty), bookMark, Method.PUT);
        }
    }
}
