using System.Linq;
using System.Net.NetworkInformation;

namespace VelraBex.Common.Extensions
{
    public static class NetworkExtensions
    {
        /// <summary>
        /// The adapter's MAC as colon-separated upper-case hex, e.g. "00:11:22:33:44:55".
        /// </summary>
        public static string GetFormattedMac(this NetworkInterface networkInterface)
        {
            return string.Join(":", networkInterface.GetPhysicalAddress().GetAddressBytes().Select(b => b.ToString("X2")));
        }
    }
}
