/*
 * Calls the web API's authentication endpoints through the shared REST client and keeps the
 * session token in the shared parameter provider. Login and LoginSso write the returned token
 * there, Logout clears it, and the provider's LogOutInProgress flag stops Logout from running
 * inside itself.
 */
using RestSharp;
using SR.Client.Contracts.Utils;
using SR.ClientAPI.Utils;
using SR.Services.WebAPI.Contracts;
using SR.Services.WebAPI.Contracts.Data;
using System.Net;
using System.Net.Http;

namespace SR.ClientAPI.Services
{
    [ControllerName("Auth")]
    public class AuthClient : BaseClient, IAuthController
    {
        private readonly RequestParameterProviderDirect parameterProvider;

        public AuthClient(SafeRepositoryRestClient client, RequestParameterProviderDirect parameterProvider)
            : base(client)
        {
            this.parameterProvider = parameterProvider;
        }

        public string Get(string authorizationCode)
        {
            // Builds the URL from BaseUrl with the code as a raw path segment, not through
            // GetServiceUrl.
            var qry = BaseUrl + "/" + authorizationCode;
            var response = Client.ExecuteRequest(qry, null, Method.GET);
            return Client.GetResult<string>(response);
        }

        public bool IsTokenActive()
        {
            var response = Client.ExecuteRequest(GetServiceUrl(""), null, Method.GET);
            return Client.GetResult<bool>(response);
        }

        public string Login(UserLoginParameter parameter)
        {
            var response = Client.ExecuteRequest(GetServiceUrl(""), parameter, Method.POST, new[] { HttpStatusCode.OK });
            var token = Client.GetResult<string>(response);
            // Written into the shared provider, so every client created by SRClientDirect sees the
            // new token.
            parameterProvider.TokenId = token;

            return token;
        }

        public string LoginSso()
        {
            var response = Client.ExecuteRequest(GetServiceUrl(""), null, Method.POST, new[] { HttpStatusCode.OK });
            var token = Client.GetResult<string>(response);
            parameterProvider.TokenId = token;

            return token;
        }

        public object Logout()
        {
            // Reentry guard: while a logout is running, a nested call returns null and sends
            // nothing.
            if (parameterProvider.LogOutInProgress)
                return null;

            try
            {
                parameterProvider.LogOutInProgress = true;
                // TokenId is cleared only after ExecuteRequest returns; if it throws, the token
                // stays set while finally still resets the flag.
                var response = Client.ExecuteRequest(GetServiceUrl(""), null, Method.POST, new[] { HttpStatusCode.OK, HttpStatusCode.BadRequest });
                parameterProvider.TokenId = null;

                // Only the status code is carried over; the response body is not copied.
                var responseMessage = new HttpResponseMessage(response.StatusCode);
                return responseMessage;
            }
            finally
            {
                // Reset in finally so an exception cannot leave later Logout calls permanently
                // skipped.
                parameterProvider.LogOutInProgress = false;
            }
        }
    }
}
