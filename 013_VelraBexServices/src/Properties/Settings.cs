using System.Configuration;

namespace VelraBex.Services.Properties
{
    /// <summary>
    /// Settings of the services, read from the host program's configuration file
    /// (applicationSettings/VelraBex.Services.Properties.Settings).
    /// </summary>
    public sealed class Settings : ApplicationSettingsBase
    {
        public static Settings Default { get; } = (Settings)Synchronized(new Settings());

        /// <summary>
        /// Where device discovery sends its IPv4 probes. The WS-Discovery group is
        /// 239.255.255.250; this build points it at this machine.
        /// </summary>
        [ApplicationScopedSetting]
        [DefaultSettingValue("127.0.0.1")]
        public string DiscoveryMulticastAddressV4 => (string)this[nameof(DiscoveryMulticastAddressV4)];

        /// <summary>
        /// Where device discovery sends its IPv6 probes. The WS-Discovery group is FF05::C; this
        /// build points it at this machine.
        /// </summary>
        [ApplicationScopedSetting]
        [DefaultSettingValue("::1")]
        public string DiscoveryMulticastAddressV6 => (string)this[nameof(DiscoveryMulticastAddressV6)];
    }
}
