/*
 * Runs a single sign-on login in a WPF browser window and returns the resulting token.
 * GetAccessToken starts a new Application with an SsoLogin window. It captures that window when
 * the application activates and copies its SsoToken when the application exits. SsoLogin opens the
 * configured IdmsURL. When the browser is about to go to a localhost address, the Navigating
 * handler exchanges the "code" query value for a token at the web API's Auth endpoint, stores it
 * and closes the window, which ends Application.Run.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Net;
using System.Web;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Navigation;
using Framework.SR.Services.WebAPI.SafeRepositoryConfiguration;
using RestSharp;
using RestSharp.Serialization.Json;
using SR.Client.Contracts.Exceptions;

namespace SR.ClientAPI
{
    public class LoginSsoWindow
    {
        /// <summary>
        /// Gets the access token.
        /// </summary>
        /// <returns>a token</returns>
        public static string GetAccessToken()
        {
            // Stays empty if the window closes before a token is stored.
            var accessToken = string.Empty;

            Application app = new Application();
            SsoLogin sso = null;

            EventHandler h1 = (e, h) =>
            {
                var window = app.Windows[0];
                // Activated runs before Exit, so sso is set by the time the Exit handler reads it.
                sso = window as SsoLogin;
            };
            app.Activated += h1;

            ExitEventHandler h2 = (e, h) =>
            {
                // If the user closes the window without finishing the login, SsoToken is still
                // null and the method returns null.
                accessToken = sso.SsoToken;
            };
            app.Exit += h2;

            // Run blocks the calling thread until the application shuts down, which by default
            // happens when its last window closes.
            app.Run(new SsoLogin());

            return accessToken;
        }
    }

    /// <summary>
    /// Interaction logic for SsoLogin.xaml
    /// </summary>
    public partial class SsoLogin : Window
    {

        private const string IDMSLocalHostName = "localhost";

        public SsoLogin()
        {
            InitializeComponent();

            webBrs.LoadCompleted += WebBrsOnLoadCompleted;

            // A missing IdmsURL key gives null, so the browser is sent to an empty string instead.
            var idms = System.Configuration.ConfigurationManager.AppSettings["IdmsURL"];
            webBrs.Navigate(idms ?? "");
        }

        /// <summary>
        /// Gets or sets the sso token.
        /// </summary>
        /// <value>
        /// The sso token.
        /// </value>
        public string SsoToken { get; set; }

        /// <summary>
        /// Gets the sso token.
        /// </summary>
        public void GetSsoToken()
        {
            this.Activate();
            this.Show();
        }

        #region Private methods

        /// <summary>
        /// Webbrses the on load completed.
        /// </summary>
        /// <param name="sender">The sender.</param>
        /// <param name="navigationEventArgs">The <see cref="NavigationEventArgs" /> instance containing the event data.</param>
        private void WebBrsOnLoadCompleted(object sender, NavigationEventArgs navigationEventArgs)
        {
            var uri = navigationEventArgs.Uri;
        }

        /// <summary>
        /// Webbrs the navigating.
        /// </summary>
        /// <param name="sender">The sender.</param>
        /// <param name="e">The <see cref="NavigatingCancelEventArgs" /> instance containing the event data.</param>
        private void WebBrs_Navigating(object sender, NavigatingCancelEventArgs e)
        {
            var uri = e.Uri;

            if (e.Uri != null && IDMSLocalHostName.Equals(e.Uri.Authority))
            { 
                var query = HttpUtility.ParseQueryString(e.Uri.Query);
                var code = query.Get("code");

                var client = new RestClient(SafeRepositoryConfiguration.Configuration.SafeRepositoryWebApiUrl);
                // With code "abc" the request path is "Auth/abc", relative to the configured web
                // API URL.
                var request = new RestRequest("Auth/" + code);
                var response = client.Execute(request);
                // Throws ClientApiException for any status outside the accepted list, so the
                // content is never read after a failed call.
                this.HandleResponse(request, response);

                if (!string.IsNullOrWhiteSpace(response.Content))
                {
                    JsonDeserializer deserializer = new JsonDeserializer();
                    // The body is a JSON string, so content "\"tok\"" yields tok.
                    this.SsoToken = deserializer.Deserialize<string>(response);
                }
                else
                {
                    // Reached on a success status with an empty body, such as 204 NoContent.
                    throw new ClientApiException(ClientApiReason.NotFound, response.Content, response.StatusCode);
                }

                this.Close();
            }
        }

        /// <summary>
        /// When expectedResults is null, any of the listed 2xx statuses counts as success. Callers
        /// can pass a narrower or wider set.
        /// </summary>
        private IRestResponse HandleResponse(RestRequest request, IRestResponse response, IEnumerable<HttpStatusCode> expectedResults = null)
        {
            // defaults to all responses considered OK
            expectedResults = expectedResults ?? new List<HttpStatusCode>()
                              {
                                  HttpStatusCode.OK,
                                  HttpStatusCode.Created,
                                  HttpStatusCode.Accepted,
                                  HttpStatusCode.NonAuthoritativeInformation,
                                  HttpStatusCode.NoContent,
                                  HttpStatusCode.ResetContent,
                                  HttpStatusCode.PartialContent
                              };

            // Uses the collection directly when it is already an array, so it is not enumerated
            // twice.
            if (!(expectedResults as HttpStatusCode[] ?? expectedResults.ToArray()).Contains(response.StatusCode))
            {
                throw new ClientApiException(ClientApiReason.NotFound, response.Content, response.StatusCode);
            }

            return response;
        }
        #endregion
    }
}
