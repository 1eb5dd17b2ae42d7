using JaldeMex.SoftwareUpdate;
using JaldeMex.SoftwareUpdate.ViewModels.Abstracts;

namespace JaldeMex.SoftwareUpdate.ViewModels.Settings
{
    /// <summary>
    /// Settings panel: proxy use and its credentials.
    /// </summary>
    public sealed class ProxySettingsView : IViewModelBase
    {
        /// <summary>
        /// Whether the proxy is used.
        /// </summary>
        public static readonly ProxyEnabledSetting ProxyEnabled = new ProxyEnabledSetting();

        private static readonly ProxyCredentialsSetting credentials = new ProxyCredentialsSetting();

        public ProxySettingsView() : base(LocalizedText.General_Proxy(), new ISettingValue[] { ProxyEnabled, credentials })
        {
        }
    }
}
