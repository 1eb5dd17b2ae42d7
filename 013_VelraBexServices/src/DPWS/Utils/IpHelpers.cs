using System.Collections.Generic;
using System.Linq;
using System.Net;
using System.Net.NetworkInformation;
using System.Net.Sockets;

namespace VelraBex.Services.DPWS.Utils
{
    internal static class IpHelpers
    {
        public static IEnumerable<IPAddress> ExtractIpAddresses(NetworkInterface networkInterface)
        {
            // Drops IPv6 loopback addresses only; IPv4 loopback and all other addresses are kept.
            return networkInterface.GetIPProperties().UnicastAddresses.Select(address => address.Address).Where(address => !IPAddress.IsLoopback(address) || address.AddressFamily != AddressFamily.InterNetworkV6);
        }

        /// <summary>
        /// IPv4 addresses use the DiscoveryMulticastAddressV4 setting (the WS-Discovery group
        /// 239.255.255.250 on a network). Any other family uses DiscoveryMulticastAddressV6 (the
        /// site-local IPv6 group FF05::C).
        /// </summary>
        public static IPAddress GetMulticastAddressFromLocalIpAddress(IPAddress localIpAddress)
        {
            if (localIpAddress.AddressFamily != AddressFamily.InterNetwork)
            {
                return IPAddress.Parse(Properties.Settings.Default.DiscoveryMulticastAddressV6);
            }

            return IPAddress.Parse(Properties.Settings.Default.DiscoveryMulticastAddressV4);
        }

        public static IEnumerable<NetworkInterface> GetNetworkInterfaces()
        {
            return RetrieveInterfaces().Where(ShouldUse);
        }

        private static IEnumerable<NetworkInterface> RetrieveInterfaces()
        {
            return NetworkInterface.GetAllNetworkInterfaces();
        }

        /// <summary>
        /// An interface is used only if it is up, supports multicast, has multicast addresses, and
        /// has IPv4 or IPv6 properties.
        /// </summary>
        private static bool ShouldUse(NetworkInterface networkInterface)
        {
            // When the settings point discovery at a machine rather than a multicast group, the
            // probes need no multicast support: every interface that is up, and the loopback, is
            // used.
            if (!IsMulticastTarget)
            {
                return networkInterface.OperationalStatus == OperationalStatus.Up || networkInterface.NetworkInterfaceType == NetworkInterfaceType.Loopback;
            }

            return networkInterface.SupportsMulticast && networkInterface.GetIPProperties().MulticastAddresses.Any() && networkInterface.OperationalStatus == OperationalStatus.Up && (networkInterface.Supports(NetworkInterfaceComponent.IPv4) || networkInterface.Supports(NetworkInterfaceComponent.IPv6));
        }

        private static bool IsMulticastTarget => (IPAddress.Parse(Properties.Settings.Default.DiscoveryMulticastAddressV4).GetAddressBytes()[0] & 0xF0) == 0xE0;
    }
}
