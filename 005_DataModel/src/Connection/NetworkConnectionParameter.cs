/*
 * Network connection settings for IConnectionParameter: address, TCP port, login, a SecureString
 * password and a flag that forces a secured link.
 */
using VelraBex.Infrastructure.Domain.Connection;
using System.Net.NetworkInformation;
using System.Security;

namespace DataModel.Connection
{
    public class NetworkConnectionParameter : IConnectionParameter
    {
        
        /// <summary>
        /// Presets a default address and port and leaves the secured link off; UserLogin and
        /// UserPassword stay null until a caller sets them.
        /// </summary>
        public NetworkConnectionParameter()
        {
            IpAddress = "192.168.0.1";
            TcpPort = 23;
            ForceSecuredConnection = false;
        }

        public string IpAddress { get; set; }
        public int TcpPort { get; set; }
        public string UserLogin { get; set; }
        public SecureString UserPassword { get; set; }
        public bool ForceSecuredConnection { get; set; }

    }
}
