/*
 * Maps community operations to HTTP calls on the shared REST client. Each method builds a URL from
 * the service path, optionally an id and a query string, and sends it with the matching verb.
 * Create and Users deserialize the reply into a result type. The other methods return nothing.
 */
using RestSharp;
using SR.Client.Contracts.Data;
using SR.Client.Contracts.Utils;
using SR.Services.WebAPI.Contracts;
using SR.Services.WebAPI.Contracts.Data;
using System.Collections.Generic;
using System.Net;

namespace SR.ClientAPI.Services
{
    [ControllerName("Community")]
    public class CommunityClient : BaseClient, ICommunityController
    {
        public CommunityClient(SafeRepositoryRestClient client)
            : base(client)
        {
        }

        public CommunityResult Create(string name)
        {
            // The name is URL-encoded before it is added to the query.
            var qry = GetServiceUrl("?name=" + WebUtility.UrlEncode(name));
            var response = Client.ExecuteRequest(qry, null, Method.POST);
            return Client.GetResult<CommunityResult>(response);
        }

        public void Delete(string id)
        {
            var qry = GetServiceUrlWithId(id, "");
            // Delete is the only call here that lists status codes (OK, NotFound, NoContent) for
            // ExecuteRequest; the others pass none.
            Client.ExecuteRequest(qry, null, Method.DELETE, new[] { HttpStatusCode.OK, HttpStatusCode.NotFound, HttpStatusCode.NoContent });
        }

        public void GrantAccess(string id, CommunityAssociationParameter parameter)
        {
            var qry = GetServiceUrlWithId(id, "");
            Client.ExecuteRequest(qry, parameter, Method.POST);
        }

        public void GrantAccessForMultipleUsers(string id, IEnumerable<CommunityAssociationParameter> parameters)
        {
            var qry = GetServiceUrlWithId(id, "");
            // The whole collection goes as one request body in a single POST, rather than one call
            // per user as with GrantAccess.
            Client.ExecuteRequest(qry, parameters, Method.POST);
        }

        public void Leave(string id)
        {
            var qry = GetServiceUrlWithId(id, "");
            Client.ExecuteRequest(qry, null, Method.DELETE);
        }

        public void RemoveUser(string id, string login)
        {
            // Unlike the name in Create, login is appended without URL encoding; Transfer builds
            // the same query but uses POST.
            var qry = GetServiceUrlWithId(id, "?login=" +login);
            Client.ExecuteRequest(qry, null, Method.DELETE);
        }

        public void Transfer(string id, string login)
        {
            var qry = GetServiceUrlWithId(id, "?login=" + login);
            Client.ExecuteRequest(qry, null, Method.POST);
        }

        public CommunityWithUsersResult Users(string id)
        {
            // The id goes in the query string through GetServiceUrl here, not into the path
            // through GetServiceUrlWithId.
            var qry = GetServiceUrl("?id=" + id);
            var response = Client.ExecuteRequest(qry, null, Method.GET);
            return Client.GetResult<CommunityWithUsersResult>(response);
        }
    }
}
