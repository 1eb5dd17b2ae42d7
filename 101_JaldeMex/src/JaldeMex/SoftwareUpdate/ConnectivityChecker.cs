using System.Net.NetworkInformation;
using System.Windows;

namespace JaldeMex.SoftwareUpdate
{
    public static class ConnectivityChecker
    {
        public static bool IsConnected()
        {
            return NetworkInterface.GetIsNetworkAvailable();
        }

        /// <summary>
        /// Asks the user to confirm resetting the settings (which restarts the agent).
        /// </summary>
        public static bool WaitUserConfirmation()
        {
            return System.Windows.MessageBox.Show(LocalizedText.ConfirmResetAll, global::Constants.kSesuProductName, MessageBoxButton.YesNo, MessageBoxImage.Question) == MessageBoxResult.Yes;
        }
    }
}
