/*
 * Sets up one REST client for the repository web API from the configured API URL and proxy, and
 * hands that same client to every controller client exposed as a property. Request-wide state
 * lives in a single RequestParameterProviderDirect: its GetParameters method is given to the REST
 * client, Originator reads and writes through to it, and Login, LoginSso and SetAccessToken feed
 * its TokenId. AuthClient receives the same provider so tokens it obtains are stored there too.
 * One SrAttachment is shared between the Attachment property and DocumentClient, which reads
 * upload content from it.
 */
using SR.Client.Contracts.Data;
using SR.Client.Contracts.Services;
using SR.Client.Contracts.Utils;
using SR.ClientAPI.Services;
using SR.Services.WebAPI.Contracts;
using SR.Services.WebAPI.Data;

namespace SR.ClientAPI.Core
{
    public class SRClientDirect : ISRClient
    {
        /// <summary>
        /// Single shared state object for all controllers; replacing it after construction would
        /// detach the REST client and AuthClient, which were both given this instance.
        /// </summary>
        readonly ClientAPI.Utils.RequestParameterProviderDirect requestParameterProvider = new ClientAPI.Utils.RequestParameterProviderDirect();        

        public SrAttachment Attachment { get; }

        public IBomController BomController { get; }

        public IBookMarkController BookMarkController { get; }

        public ICommunityController CommunityController { get; }

        public IDocumentController DocumentController { get; }

        public SRApplicationEnum Originator
        {
            get
            {
                return requestParameterProvider.Originator;
            }
            set
            {
                requestParameterProvider.Originator = value;
            }
        }

        public IProductController ProductController { get; }

        public IProductHierarchyController ProductHierarchyController { get; }

        public ISharedCommunityController SharedCommunityController { get; }

        public ISRController SrController { get; }

        public IUserController UserController { get; }

        public IAuthController AuthController { get; }

        public IPreferenceController PreferenceController { get; }

        public SRClientDirect()
        {
            // GetParameters is passed as a method reference rather than as a computed value, so
            // the client holds the provider's method, not a snapshot of Originator or TokenId.
            var client = new SafeRepositoryRestClient(Framework.SR.Services.WebAPI.SafeRepositoryConfiguration.SafeRepositoryConfiguration.Configuration.SafeRepositoryWebApiUrl, requestParameterProvider.GetParameters, Framework.SR.Services.WebAPI.SafeRepositoryConfiguration.SafeRepositoryConfiguration.Configuration.ProxyUrl);

            // Created before DocumentClient so the same instance can be passed to it; files
            // callers put here are the ones DocumentClient's upload methods read.
            Attachment = new SrAttachment();

            BomController = new BOMClient(client);
            BookMarkController = new BookMarkClient(client);
            CommunityController = new CommunityClient(client);
            DocumentController = new DocumentClient(client, Attachment);
            ProductController = new ProductClient(client);
            ProductHierarchyController = new ProductHierarchyClient(client);
            SharedCommunityController = new SharedCommunityClient(client);
            SrController = new SRClient(client);
            UserController = new UserClient(client);

            // Only AuthClient gets the provider directly, so it can write the token it receives
            // from the server.
            AuthController = new AuthClient(client, requestParameterProvider);
            PreferenceController = new PreferenceClient(client);
        }

        public APILoginScope Login(string login , string password)
        {
            // Credentials and AuthController go to APILoginScope; this method sets no token
            // itself.
            return new APILoginScope(AuthController, login, password);
        }

        public APILoginScope LoginSso(string token)
        {
            // The token is stored before the scope is constructed, so it is already in the
            // provider when APILoginScope runs.
            requestParameterProvider.TokenId = token;
            return new APILoginScope(AuthController);
        }

        public void SetAccessToken(string token){
            // Replaces the token for later requests without any server call.
            requestParameterProvider.TokenId = token;
        }
    }
}
