using System.ComponentModel;
using System.Globalization;
using System.Linq;
using System.Windows;
using System.Windows.Controls;
using JaldeMex.SoftwareUpdate.ViewModels.MainBody;
using JaldeMex.SoftwareUpdate.ViewModels.TabUpdates;

namespace JaldeMex.SoftwareUpdate
{
    /// <summary>
    /// The agent's window: the updates tab, the settings tab and a hidden test tab. Closing it
    /// only hides it; the agent goes on in the tray.
    /// </summary>
    public sealed class MainWindow : Window, ISesuMainWindow
    {
        private static MainWindow instance;
        private bool forceHide;

        /// <summary>
        /// The updates tab.
        /// </summary>
        public readonly TabItem UpdatesTab;

        private readonly TabItem testTab;

        private MainWindow()
        {
            Title = global::Constants.kSesuProductName;
            Width = 800;
            Height = 600;
            UpdatesTab = new TabItem { Header = LocalizedText.General_Updates(), DataContext = TabUpdatesViewModel.GetInstance() };
            TabItem settingsTab = new TabItem { Header = LocalizedText.NotifySystrayShowNotificationsSettings, DataContext = global::SettingsViewModel.GetInstance() };
            testTab = new TabItem { Header = "Test", Visibility = Visibility.Collapsed };
            TabControl tabs = new TabControl();
            tabs.Items.Add(UpdatesTab);
            tabs.Items.Add(settingsTab);
            tabs.Items.Add(testTab);
            Content = tabs;
            Closing += Window_Closing;
        }

        public static MainWindow GetInstance()
        {
            return instance ?? (instance = new MainWindow());
        }

        public static ISesuMainWindow GetSesuMainWindow()
        {
            return GetInstance();
        }

        public static bool IsRunning()
        {
            return instance != null;
        }

        /// <summary>
        /// True while the agent works in the background, with its window not shown.
        /// </summary>
        public static bool IsWorkingInBackground()
        {
            return instance == null || !instance.IsVisible;
        }

        /// <summary>
        /// Hides the window instead of closing it; with the setting on, the allowed downloads start.
        /// </summary>
        public void Window_Closing(object sender, CancelEventArgs e)
        {
            e.Cancel = true;
            Hide();
            if (new ActivationSetting().IsActivated)
            {
                StartAllImplicitAllowedDownloads();
            }
        }

        public bool IsBackgroundCheckForUpdatesAllowed()
        {
            return !DownloadManager.IsDownloading();
        }

        public bool StartAllImplicitAllowedDownloads()
        {
            UpdatesAvailableViewModel available = TabUpdatesViewModel.GetInstance().UpdatesAvailable;
            available.Refresh();
            UpdateViewModel[] allowed = available.AvailableUpdates
                .Where(vm => UpdateManagerPersistent.IsAllowedForImplicitDownload(vm.UpdateInfo[0]) && !UpdateManagerPersistent.IsFullyDownloaded(vm.UpdateInfo[0]))
                .ToArray();
            if (allowed.Length == 0)
            {
                return false;
            }
            TabUpdatesViewModel.GetInstance().StartDownloads(allowed, true);
            return true;
        }

        public CultureInfo GetPreferredGuiCulture()
        {
            return new LanguageSetting().Language;
        }

        public void UnhideTestTab()
        {
            testTab.Visibility = Visibility.Visible;
        }

        public void SetForceHide(bool forceHide)
        {
            this.forceHide = forceHide;
            if (forceHide)
            {
                Hide();
            }
        }

        public void ShowAbout()
        {
            global::SettingsViewModel.GetInstance().SelectAboutSettingsView();
            ShowWindow(true);
        }

        public void CheckAgainForUpdates()
        {
            UpdateManager.ForceCyclicCheck();
            ShowWindow(true);
        }

        public void ShowWindow(bool show)
        {
            if (show && !forceHide)
            {
                Show();
                Activate();
            }
            else
            {
                Hide();
            }
        }
    }
}
