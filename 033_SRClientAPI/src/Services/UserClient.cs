/*
 * Calls the user endpoints of the web API for the signed-in session. Each method passes an empty
 * suffix to GetServiceUrl, so it sends no id or query, and deserializes the reply into its own
 * result type.
 */
using RestSharp;
using SR.Client.Contracts.Data;
using SR.Client.Contracts.Utils;
using SR.Services.WebAPI.Contracts;
using SR.Services.WebAPI.Contracts.Data;
using System.Net.Http;

namespace SR.ClientAPI.Services
{
    [ControllerName("User")]
    public class UserClient : BaseClient, IUserController
    {
        public UserClient(SafeRepositoryRestClient client)
            : base(client)
        {            
        }

        public string AcceptSla()
        {
            var qry = GetServiceUrl("");
            // AcceptSla is the only POST here; it sends no body and returns the server's string
            // reply.
            var response = Client.ExecuteRequest(qry, null, Method.POST);
            return Client.GetResult<string>(response);
        }

        public UserWithCommunitiesResult Communities()
        {
            var qry = GetServiceUrl("");
            var response = Client.ExecuteRequest(qry, null, Method.GET);
            // Communities, Get and GetIncentiveInformation make the same kind of bodiless GET and
            // differ only in the type the reply is parsed into.
            return Client.GetResult<UserWithCommunitiesResult>(response);
        }

        public UserResult Get()
        {
            var qry = GetServiceUrl("");
            var response = Client.ExecuteRequest(qry, null, Method.GET);
            return Client.GetResult<UserResult>(response);
        }

        public UserRegistrationDetails GetIncentiveInformation()
        {
            var qry = GetServiceUrl("");
            var response = Client.ExecuteRequest(qry, null, Method.GET);
            return Client.GetResult<UserRegistrationDetails>(response);
        }
    }
}
