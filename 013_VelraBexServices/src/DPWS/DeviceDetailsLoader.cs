/*
 * Fetches a device's metadata document over HTTP. The constructor loads an embedded SOAP request
 * template once, and Query posts a filled copy to the device's metadata endpoint. Each attempt
 * goes through SafeExecuteQuery, which turns any exception into null so that Query can retry up to
 * three times. If all three fail, Query returns an empty XML document. The identity given at
 * construction supplies both the device ID written into the request and the endpoint address.
 */
using System;
using System.IO;
using System.Net;
using System.Reflection;
using System.Text;

using VelraBex.Infrastructure.Domain.DPWS;
using VelraBex.Infrastructure.Exceptions;
using VelraBex.Services.DPWS.Domain;

namespace VelraBex.Services.DPWS
{
    internal sealed class DeviceDetailsLoader
    {
        private const string DeviceId = "***DEVICE_ID***";
        private const string MessageId = "***ID***";
        private const string MetadataPath = "metadata";
        private const string TemplatePath = "VelraBex.Services.DPWS.Messages.DeviceDetailsTemplate.xml";

        private readonly IDiscoveredDeviceIdentity identity;
        private readonly string messageTemplate;

        public DeviceDetailsLoader(IDiscoveredDeviceIdentity identity)
        {
            this.identity = identity;
            using (Stream stream = Assembly.GetAssembly(typeof(DeviceDetailsLoader)).GetManifestResourceStream(TemplatePath))
            {
                // GetManifestResourceStream returns null for a missing embedded resource, so the
                // constructor fails here rather than creating a loader that has no template.
                if (stream == null)
                {
                    throw new DpwsException("Cannot load template from path:VelraBex.Services.DPWS.Messages.DeviceDetailsTemplate.xml");
                }

                using (TextReader reader = new StreamReader(stream))
                {
                    messageTemplate = reader.ReadToEnd();
                }
            }
        }

        private string CreateMessage()
        {
            // Each call stamps a fresh message ID, so a retry never reuses one. The "D" format
            // writes both GUIDs as hyphenated groups of hex digits.
            return messageTemplate.Replace(MessageId, Guid.NewGuid().ToString("D")).Replace(DeviceId, identity.DeviceId.ToString("D"));
        }

        public DiscoveredDeviceDetails Query()
        {
            for (int attempt = 0; attempt < 3; attempt++)
            {
                DiscoveredDeviceDetails deviceDetails = SafeExecuteQuery();
                if (deviceDetails != null)
                {
                    return deviceDetails;
                }
            }

            // After three failed attempts the caller still gets a details object, built from a
            // document with only an empty root element, rather than null or an exception.
            return new DiscoveredDeviceDetails(identity, "<?xml version=\"1.0\" encoding=\"utf-8\"?><root/>");
        }

        private DiscoveredDeviceDetails ExecuteQuery()
        {
            byte[] messageBytes = Encoding.UTF8.GetBytes(CreateMessage());

            // The request goes to the identity's endpoint with "/metadata" appended. Turning
            // KeepAlive off closes the connection after this single exchange.
            HttpWebRequest httpRequest = (HttpWebRequest)WebRequest.Create($"{identity.EndPoint}/{MetadataPath}");
            httpRequest.KeepAlive = false;
            httpRequest.Method = "POST";
            httpRequest.ContentType = "application/soap+xml; charset=utf-8";
            // ContentLength is the UTF-8 byte count, not the string length, so multibyte
            // characters in the message are counted correctly.
            httpRequest.ContentLength = messageBytes.Length;

            Stream outStream = httpRequest.GetRequestStream();
            outStream.Write(messageBytes, 0, messageBytes.Length);
            outStream.Close();

            WebResponse webResponse = httpRequest.GetResponse();
            Stream inStream = webResponse.GetResponseStream();
            string messageText;
            using (var sr = new StreamReader(inStream))
            {
                messageText = sr.ReadToEnd();
            }

            inStream.Close();
            webResponse.Close();

            return new DiscoveredDeviceDetails(identity, messageText);
        }

        private DiscoveredDeviceDetails SafeExecuteQuery()
        {
            try
            {
                // Any exception from ExecuteQuery, including one thrown while building the details
                // object from the reply, is swallowed and reported as null so that Query moves on
                // to its next attempt.
                return ExecuteQuery();
            }
            catch (Exception)
            {
            }

            return null;
        }
    }
}
