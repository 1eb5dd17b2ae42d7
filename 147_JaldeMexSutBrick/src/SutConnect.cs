using System;
using System.Globalization;
using System.IO;
using System.Net;
using System.Text;
using JaldeMex.SutContracts;
using Microsoft.Win32;

namespace JaldeMex.SutBrick
{
    /// <summary>
    /// Client of the usage server: product counters and usage profiles.
    /// </summary>
    public class SutConnect
    {
        public IWebProxy Proxy { get; set; }

        public static string GetServerUrl()
        {
            using (RegistryKey key = Registry.CurrentUser.OpenSubKey(SutGlobals.RegistryPath))
            {
                return key?.GetValue(SutGlobals.ServerUrlValueName) as string ?? string.Empty;
            }
        }

        /// <summary>
        /// Adds value to the counter of the group for this profile key; false when the server
        /// could not be told.
        /// </summary>
        public bool IncreaseProductCounter(GroupSelector group, string profileKey, double value)
        {
            return Send("counter", "code=" + group.ProductCode.ToString("D") + "&version=" + Uri.EscapeDataString(group.ProductVersion ?? string.Empty)
                + "&group=" + Uri.EscapeDataString(group.GroupName ?? string.Empty) + "&key=" + Uri.EscapeDataString(profileKey ?? string.Empty)
                + "&value=" + value.ToString(CultureInfo.InvariantCulture));
        }

        /// <summary>
        /// Sends a usage profile (one "section/name=value" line per entry); false when the server
        /// could not be told.
        /// </summary>
        public bool UploadProfile(Guid productCode, string productVersion, string clientId, string profile)
        {
            return Send("profile", "code=" + productCode.ToString("D") + "&version=" + Uri.EscapeDataString(productVersion ?? string.Empty)
                + "&client=" + Uri.EscapeDataString(clientId) + Environment.NewLine + profile);
        }

        private bool Send(string kind, string body)
        {
            Uri baseUri;
            if (!Uri.TryCreate(GetServerUrl(), UriKind.Absolute, out baseUri))
            {
                Logger.Error("No usage server address set");
                return false;
            }
            try
            {
                WebRequest request = WebRequest.Create(new Uri(baseUri, "usage/" + kind));
                request.Method = "POST";
                if (Proxy != null)
                {
                    request.Proxy = Proxy;
                }
                byte[] content = Encoding.UTF8.GetBytes(body);
                request.ContentLength = content.Length;
                using (Stream stream = request.GetRequestStream())
                {
                    stream.Write(content, 0, content.Length);
                }
                using (request.GetResponse())
                {
                }
                Logger.Info("Usage " + kind + " sent");
                return true;
            }
            catch (WebException ex)
            {
                Logger.Error("Sending usage " + kind + " failed: " + ex.Message);
                return false;
            }
        }
    }
}
