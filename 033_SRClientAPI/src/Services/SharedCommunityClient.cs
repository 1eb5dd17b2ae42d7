using System.Reflection;
using System.Collections.Generic;
using System.Net;
using System.Net.Http;
using RestSharp;
using SR.Client.Contracts.Data;
using SR.Client.Contracts.Utils;
using SR.Services.WebAPI.Contracts;
using SR.Services.WebAPI.Contracts.Data;

namespace SR.ClientAPI.Services
{

    /// <summary>
    /// Controller for managing shared community.
    /// </summary>
    [ControllerName("SharedCommunity")]
    public class SharedCommunityClient : BaseClient, ISharedCommunityController
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="SharedCommunityClient"/> class.
        /// </summary>
        /// <param name="client">The client.</param>
        public SharedCommunityClient(SafeRepositoryRestClient client) : base(client)
        {
        }

        /// <summary>
        /// Add community in to shared community.
        /// </summary>
        /// <param name="sharedCommunityId">Id of the shared community</param>
        /// <param name="communityId">Community id which to be added</param>
        public void AddCommunity(string sharedCommunityId, string communityId)
        {
            // The method's own name, "AddCommunity", becomes the path segment, so renaming the
            // method changes the route.
            this.Client.ExecuteRequest(BaseUrl + "/" + sharedCommunityId + "/" + MethodBase.GetCurrentMethod().Name + "/" + communityId,
                                       null,
                                       Method.PUT);
        }

        /// <summary>
        /// Create a new blank shared community
        /// </summary>
        /// <param name="name">Name of the new shared community</param>
        /// <param name="communityId">ctc Id</param>
        /// <returns>Just created Shared Community object</returns>
        public CommunityResult Create(string name, string communityId)
        {
            // The name takes the shared community id slot, so the URL is ".../name/communityId".
            var response = this.Client.ExecuteRequest(this.GetSharedCommunityUrlWithId(name, communityId), null, Method.POST);
            return this.Client.GetResult<CommunityResult>(response);
        }

        /// <summary>
        /// Delete the Shared community.
        /// </summary>
        /// <param name="id">Shared Community Id</param>
        public void Delete(string id)
        {
            // NotFound is accepted, so deleting an already-missing shared community does not
            // throw.
            this.Client.ExecuteRequest(this.GetSharedCommunityUrlWithId(id), null, Method.DELETE,
                expectedResults: new List<HttpStatusCode>() { HttpStatusCode.OK, HttpStatusCode.NotFound, HttpStatusCode.NoContent });
        }

        /// <summary>
        /// Remove community in shared community.
        /// </summary>
        /// <param name="sharedCommunityId">Shared community id</param>
        /// <param name="communityId">Community id which should be removed</param>
        public void RemoveCommunity(string sharedCommunityId, string communityId)
        {
            // The route segment "RemoveCommunity" comes from the method name; renaming it changes
            // the URL.
            this.Client.ExecuteRequest(BaseUrl + "/" + sharedCommunityId + "/" + MethodBase.GetCurrentMethod().Name + "/" + communityId, null, Method.DELETE);
        }

        /// <summary>
        /// Gets the users associated with all the communities for a shared community that the user has access to.
        /// </summary>
        /// <param name="id">The identifier.</param>
        /// <returns>
        /// A collection of communities that includes a collection of the users for each community.
        /// </returns>
        public CommunityWithUsersResult Users(string id)
        {
            // "Users" is written literally here instead of taken from the method name.
            var response = this.Client.ExecuteRequest(BaseUrl + "/" + id + "/Users"); 
            return this.Client.GetResult<CommunityWithUsersResult>(response);
        }

        /// <summary>
        /// Gets the shared community URL with identifier.
        /// </summary>
        /// <param name="sharedCommunityId">The shared community identifier.</param>
        /// <param name="communityId">The community identifier.</param>
        /// <returns>url</returns>
        private string GetSharedCommunityUrlWithId(string sharedCommunityId, string communityId = "")
        {
            // Whitespace-only or empty community ids are dropped, giving just
            // ".../sharedCommunityId".
            if (!string.IsNullOrWhiteSpace(communityId))
            {
                return $"{this.GetServiceUrl(string.Empty, string.Empty)}/{sharedCommunityId}/{communityId}";
            }
            return $"{this.GetServiceUrl(string.Empty, string.Empty)}/{sharedCommunityId}";
        }
    }
}
