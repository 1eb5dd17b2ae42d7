using SR.Services.WebAPI.Data;
using RestSharp;
using SR.Client.Contracts.Services;
using System.Collections.Generic;

namespace SR.ClientAPI.Utils
{
    /// <summary>
    /// Request parameter provider direct
    /// </summary>
    /// <seealso cref="SR.Client.Contracts.Services.IRequestParameterProvider" />
    public class RequestParameterProviderDirect : IRequestParameterProvider
    {
        /// <summary>
        /// Gets or sets a value indicating whether [log out in progress].
        /// </summary>
        /// <value>
        /// <c>true</c> if [log out in progress]; otherwise, <c>false</c>.
        /// </value>
        public bool LogOutInProgress { get; set; }
        /// <summary>
        /// Gets or sets the originator.
        /// </summary>
        /// <value>
        /// The originator.
        /// </value>
        public SRApplicationEnum Originator { get; set; }
        /// <summary>
        /// Gets or sets the token identifier.
        /// </summary>
        /// <value>
        /// The token identifier.
        /// </value>
        public string TokenId { get; set; }

        /// <summary>
        /// Initializes a new instance of the <see cref="RequestParameterProviderDirect"/> class.
        /// </summary>
        public RequestParameterProviderDirect()
        {
            // Every request identifies itself as coming from the client API unless the caller
            // changes this.
            this.Originator = SRApplicationEnum.ClientApi;
        }

        /// <summary>
        /// Gets the parameters.
        /// </summary>
        /// <returns>
        /// list of parameters
        /// </returns>
        public IEnumerable<Parameter> GetParameters()
        {
            // build a new list every time as there could be some local objects
            var parameters = new List<Parameter>()
                             {
                                 new Parameter("request-app-id", this.Originator.ToString(), ParameterType.HttpHeader),
                             };

            // The Authorization header is sent only once a token is set; an empty string is still
            // sent.
            if (this.TokenId != null)
            {
                // The token is sent as the whole header value, with no scheme prefix added here.
                parameters.Add(new Parameter("Authorization", this.TokenId, ParameterType.HttpHeader));
            }

            return parameters;
        }
    }
}
