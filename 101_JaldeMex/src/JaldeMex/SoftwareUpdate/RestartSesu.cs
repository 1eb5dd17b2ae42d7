using System.Diagnostics;
using System.Reflection;
using System.Windows;

namespace JaldeMex.SoftwareUpdate
{
    public static class RestartSesu
    {
        /// <summary>
        /// Ends the agent and starts it again with the given command line.
        /// </summary>
        public static void RestartSesuWithArguments(string arguments)
        {
            Global.Log.Info("Restart with arguments: " + arguments);
            LaunchManager.StopServiceHost();
            Process.Start(Assembly.GetEntryAssembly().Location, arguments);
            Application.Current?.Shutdown();
        }
    }
}
