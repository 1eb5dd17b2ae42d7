using System;
using System.Collections.ObjectModel;
using System.Globalization;
using System.IO;
using System.Net;
using Microsoft.Win32;
using SesuContracts;
using SesuUtilities;

namespace JaldeMex.SesuBrick
{
    /// <summary>
    /// Client of the update server: asks it for the updates of one product version.
    /// </summary>
    public class SesuConnect
    {
        /// <summary>
        /// Registry value (below Constants.RegistryPath) holding the update server's address.
        /// </summary>
        public const string ServerUrlValueName = "ServerUrl";

        public ProxyDescription SesuProxyDescription { get; set; }

        /// <summary>
        /// The address of the update server; with UseConfigurationDetails it is read from the
        /// agent's registry settings.
        /// </summary>
        public static string GetServerUrl(NotificationServer server)
        {
            using (RegistryKey key = Registry.CurrentUser.OpenSubKey(Constants.RegistryPath))
            {
                return key?.GetValue(ServerUrlValueName) as string ?? string.Empty;
            }
        }

        public Collection<ISesuUpdate> GetUpdates(Guid productCode, string productVersion, NotificationServer server, CultureInfo culture)
        {
            string serverUrl = GetServerUrl(server);
            Uri baseUri;
            if (!Uri.TryCreate(serverUrl, UriKind.Absolute, out baseUri))
            {
                throw new WrongServerUrlException("No valid update server address: '" + serverUrl + "'");
            }

            Uri query = new Uri(baseUri, "updates?code=" + productCode.ToString("D") + "&version=" + Uri.EscapeDataString(productVersion ?? string.Empty)
                + "&lcid=" + culture.LCID.ToString(CultureInfo.InvariantCulture));
            WebRequest request = WebRequest.Create(query);
            if (SesuProxyDescription != null)
            {
                request.Proxy = SesuProxyDescription.CreateWebProxy();
            }

            UpdateDescriptionList list;
            try
            {
                using (WebResponse response = request.GetResponse())
                using (Stream stream = response.GetResponseStream())
                {
                    list = ContractSerializer.Read(stream);
                }
            }
            catch (WebException ex)
            {
                HttpWebResponse response = ex.Response as HttpWebResponse;
                if (response == null)
                {
                    throw new NoConnectionException("The update server cannot be reached: " + baseUri, ex);
                }
                string reason;
                using (StreamReader reader = new StreamReader(response.GetResponseStream()))
                {
                    reason = reader.ReadToEnd();
                }
                if (response.StatusCode == HttpStatusCode.NotFound)
                {
                    throw new WrongServerUrlException("Not an update server: " + baseUri, ex);
                }
                if (reason == "InvalidProductCode")
                {
                    throw new InvalidProductCodeException("Unknown product code " + productCode, ex);
                }
                if (reason == "InvalidProductVersion")
                {
                    throw new InvalidProductVersionException("Unknown product version " + productVersion, ex);
                }
                throw new UnknownSesuException(reason, ex);
            }
            catch (InvalidOperationException ex)
            {
                throw new UnknownSesuException("The update server's answer cannot be read", ex);
            }

            Collection<ISesuUpdate> updates = new Collection<ISesuUpdate>();
            foreach (UpdateDescription description in list.Updates)
            {
                updates.Add(description.IsMultiPlatform ? new MultiPlatformUpdate(description) : new BaseUpdate(description));
            }
            return updates;
        }
    }
}
