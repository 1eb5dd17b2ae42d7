/*
 * Splash window that shows the product name, version and description, then hands over to the main
 * window. On load it builds the Unity container and resolves the main window and the IO store
 * service. It starts the service's asynchronous initialization. A one-shot timer and the service's
 * TemplatesReady event both call OnTimerElapsed. Whichever call finds the main window initialized
 * and the service initialized swaps in the main window and closes the splash.
 */
using Lorvenia.MVVM.Services;
using Lorvenia.UI.Interfaces;
using System;
using System.Reflection;
using System.Threading;
using System.Windows;
using Unity;

namespace Lorvenia.UI.Windows
{
    /// <summary>
    /// Interaction logic for SplashScreenWindow.xaml
    /// </summary>
    public partial class SplashScreenWindow : Window
    {
        private const string WhiteSpace = " ";
        private const int MinimumSplashTime = 1000;
        private Window _main;
        private Timer _timeout;
        private IOStoreService _ioStoreService;
        private IUnityContainer _unityContainer;

        public SplashScreenWindow()
        {
            InitializeComponent();
            var appName = Properties.Settings.Default.AppName;

            // Splits at the first space, e.g. "Lorvenia Studio" gives "Lorvenia" and "Studio". A
            // trailing space gives an empty second part. A name without a space leaves both labels
            // unchanged.
            if (appName.IndexOf(WhiteSpace) != -1 && (appName.IndexOf(WhiteSpace) + 1) <= appName.Length)
            {
                lblProductMainPart.Content = appName.Substring(0, appName.IndexOf(WhiteSpace));
                lblProductSecondPart.Content = appName.Substring(appName.IndexOf(WhiteSpace) + 1);
            }
            var version = Assembly.GetExecutingAssembly().GetName().Version;
            var restrictedVersion = new Version(version.Major, version.Minor, version.Build);
            lblVersion.Content = restrictedVersion.ToString();
            lblDescription.Content = Properties.Settings.Default.AppDescription;
        }

        private void WindowLoaded(object sender, RoutedEventArgs e)
        {
            _unityContainer = UnityConfiguration.Configure();
            // Due time 1000 ms with period -1 fires once. If the service is not ready then, only
            // TemplatesReady can finish the handover.
            _timeout = new Timer(OnTimerElapsed, null, MinimumSplashTime, -1);

            _main = _unityContainer.Resolve<IMainWindow>() as Window;
            _ioStoreService = _unityContainer.Resolve<IOStoreService>();
            _ioStoreService.TemplatesReady += (o, args) => OnTimerElapsed(null);

            _ioStoreService.InitializeAsync();
        }

        private void OnTimerElapsed(object state)
        {
            // Timer callbacks run on a thread-pool thread, so the window work is queued to the UI
            // dispatcher at ContextIdle priority.
            Dispatcher.BeginInvoke(new Action(() =>
            {
                if (_main is null || !_main.IsInitialized || !_ioStoreService.Initialized) return;

                // Stops the timer so a late tick cannot run the handover again after the splash
                // closed.
                _timeout.Change(-1, -1);
                Application.Current.MainWindow = _main;
                Application.Current.MainWindow?.Show();

                Close();
            }),
            System.Windows.Threading.DispatcherPriority.ContextIdle, null);
        }
    }
}
