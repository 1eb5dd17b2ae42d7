using RestSharp;
using SR.Client.Contracts.Utils;
using SR.Client.Contracts.Data;
using SR.Services.WebAPI.Contracts;
using SR.Services.WebAPI.Data;

namespace SR.ClientAPI.Services
{  /// <summary>
   /// A rest client for PreferenceController
   /// </summary>
    [ControllerName("Preference")]
    public class PreferenceClient : BaseClient, IPreferenceController
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="PreferenceClient"/> class.
        /// </summary>
        /// <param name="client">The client.</param>
        public PreferenceClient(SafeRepositoryRestClient client) : base(client)
        {
        }

        /// <summary>
        /// Deletes the preferences associated with the user.
        /// </summary>
        public void Delete()
        {
            // An empty path targets the current user's preferences, so no user id is passed.
            this.Client.ExecuteRequest(this.GetServiceUrl(string.Empty), null, Method.DELETE);
        }

        /// <summary>
        /// Gets the current preferences for the user.
        /// </summary>
        /// <returns>Searched Preferences</returns>
        public UserPreferenceResult Get()
        {
            var response = this.Client.ExecuteRequest(this.GetServiceUrl(string.Empty));
            return this.Client.GetResult<UserPreferenceResult>(response);
        }

        /// <summary>
        /// Adds a new set of preferences for the user.
        /// </summary>
        /// <param name="preference">The preference.</param>
        public void Post(UserPreferenceResult preference)
        {
            // A UserPreferenceResult serves as the posted body as well as the Get result.
            this.Client.ExecuteRequest(this.GetServiceUrl(string.Empty), preference, Method.POST);
        }
    }
}
