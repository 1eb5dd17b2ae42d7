using System;
using System.Threading;
using System.Windows;
using JaldeMex.SoftwareUpdate;
using Microsoft.Win32;

namespace App
{
    /// <summary>
    /// Start of the update agent: one agent per user session. A later start hands its command line
    /// to the running agent and ends; the agent itself lives in the tray and checks for updates
    /// cyclically.
    /// </summary>
    public sealed class App : Application
    {
        [STAThread]
        public static int Main(string[] args)
        {
            UpdateManagerPersistent.Load();
            LaunchResult launch = LaunchManager.LaunchOrConnect();
            Global.Log.Info("Launch: " + launch);
            if (launch != LaunchResult.NewServerCreated)
            {
                return launch == LaunchResult.Succeeded ? 0 : 1;
            }

            App app = new App { ShutdownMode = ShutdownMode.OnExplicitShutdown };
            JaldeMex.SoftwareUpdate.MainWindow window = JaldeMex.SoftwareUpdate.MainWindow.GetInstance();
            LaunchManager.SetMainWindow(window);
            UpdateManager.MainWindow = window;
            TrayIconManager.SetMainWindow(window);
            TrayIconManager.SubscribeDownloadEvents();
            UpdateManager.InformOnUpdate += (sender, e) => app.Dispatcher.Invoke(() => UpdateHost.GetInstance().Inform(e.Kind, true));
            SystemEvents.PowerModeChanged += (sender, e) => DownloadManager.OnPowerModeChanged(e.Mode);

            SettingsViewModel settings = SettingsViewModel.GetInstance();
            UpdateManager.StartCyclicCheckForUpdates(settings.NotificationSettings, settings.DownloadBehaviour);
            TrayIconManager.ApplyTrayIconSetting();

            DataCollector collector = new DataCollector();
            new Thread(collector.SendProfileDataAndMonitorRuntimeQueue) { IsBackground = true }.Start();
            AppServices.RecordProductUsage();

            LaunchManager.HandleCommandLine(args);
            int exitCode = app.Run();
            LaunchManager.StopServiceHost();
            return exitCode;
        }
    }
}
