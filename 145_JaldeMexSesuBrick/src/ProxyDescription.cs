using System.Net;

namespace JaldeMex.SesuBrick
{
    /// <summary>
    /// The proxy to use for server requests; an empty address means a direct connection.
    /// </summary>
    public class ProxyDescription
    {
        public string ProxyAddress { get; set; } = string.Empty;

        public NetworkCredential ProxyCredential { get; set; }

        internal IWebProxy CreateWebProxy()
        {
            if (string.IsNullOrEmpty(ProxyAddress))
            {
                return null;
            }
            WebProxy proxy = new WebProxy(ProxyAddress);
            if (ProxyCredential != null)
            {
                proxy.Credentials = ProxyCredential;
            }
            return proxy;
        }
    }
}
