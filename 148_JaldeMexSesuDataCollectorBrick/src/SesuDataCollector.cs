using System;
using System.IO;
using System.Management;
using System.Net;

namespace JaldeMex.SesuDataCollectorBrick
{
    /// <summary>
    /// Collects the usage profile of one product installation and sends it to the usage server.
    /// </summary>
    public class SesuDataCollector
    {
        public SesuDataCollector(DirectoryInfo storage, Guid productCode, string productVersion, string proxyAddress, NetworkCredential proxyCredential)
        {
            IWebProxy proxy = null;
            if (!string.IsNullOrEmpty(proxyAddress))
            {
                proxy = new WebProxy(proxyAddress) { Credentials = proxyCredential };
            }
            Profile = new ProfileData(storage, productCode, productVersion, proxy);
        }

        public ProfileData Profile { get; }

        /// <summary>
        /// True when the machine reports a virtual machine's maker or model.
        /// </summary>
        public bool IsVirtualMachine
        {
            get
            {
                try
                {
                    using (ManagementObjectSearcher searcher = new ManagementObjectSearcher("SELECT Manufacturer, Model FROM Win32_ComputerSystem"))
                    {
                        foreach (ManagementBaseObject item in searcher.Get())
                        {
                            string text = (Convert.ToString(item["Manufacturer"]) + " " + Convert.ToString(item["Model"])).ToUpperInvariant();
                            if (text.Contains("VIRTUAL"))
                            {
                                return true;
                            }
                        }
                    }
                }
                catch (Exception ex)
                {
                    JaldeMex.SutBrick.Logger.InfoLogger?.Invoke("Machine kind unknown: " + ex.Message);
                }
                return false;
            }
        }
    }
}
