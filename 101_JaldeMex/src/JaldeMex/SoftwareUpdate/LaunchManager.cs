/*
 * Makes sure each user and session has one background server reachable over a named pipe, whose
 * address combines the user name and the session id. LaunchOrConnect, under a process-local mutex,
 * first asks a running server to evaluate this process's command line. If no server answers, it
 * opens a ServiceHost on a background worker and pings it until it responds or about 40 seconds
 * pass. HandleCommandLine applies the command-line flags, mostly by running UI and update-manager
 * actions on the WPF dispatcher. StopServiceHost closes the host and blocks until its Closed event
 * has been seen.
 */
using App.Resources;
using System;
using System.ComponentModel;
using System.Resources;
using System.ServiceModel;
using System.Threading;
using System.Windows;

namespace JaldeMex.SoftwareUpdate
{
    public static partial class LaunchManager
    {
        // set an instance of IMainWindow to facilitate calls to the IMainWindow interface methods

        private static ServiceHost serviceHost = null;
        /// <summary>
        /// Set by ServiceHost_Closed and polled by StopServiceHost.
        /// </summary>
        private static bool serviceHostClosed = false;
        /// <summary>
        /// The mutex is unnamed, so it only serializes LaunchOrConnect calls within this process.
        /// It must be released on the thread that acquired it, which the finally block does.
        /// </summary>
        private static readonly Mutex launchMutex = new Mutex();
        /// <summary>
        /// Kept in a field so the worker that opens the host stays referenced after LaunchOrConnect
        /// returns.
        /// </summary>
        private static BackgroundWorker serverWorker = null;
        /// <summary>
        /// Stays null until SetMainWindow is called; HandleCommandLine checks for this and logs an
        /// error instead of using it.
        /// </summary>
        private static ISesuMainWindow mainWindow = null;
        public static ISesuMainWindow GetMainWindow()
        {
            return mainWindow;
        }

        public static void SetMainWindow(ISesuMainWindow window)
        {
            mainWindow = window;
        }

        /// <summary>
        /// Returns the named pipe address of the SesuServer for the current user and session
        /// </summary>
        public static string GetPipeAddress()
        {
            // The address includes the user name and session id, so each user in each session
            // reaches a different pipe.
            return StringDecoder.ado() + Environment.UserName + StringDecoder.adp() + System.Diagnostics.Process.GetCurrentProcess().SessionId.ToString();
        }

        /// <summary>
        /// Tests if a background SESU is executing.
        /// </summary>
        private static bool IsBackgroundSesuRunning()
        {
            System.ServiceModel.IClientChannel client = null;
            try
            {
                string address = GetPipeAddress();

                Global.Log.Info(StringDecoder.adq() + address);

                // Transport security must match the binding the server uses when it opens, or the
                // two cannot connect.
                System.ServiceModel.NetNamedPipeBinding binding = new System.ServiceModel.NetNamedPipeBinding(System.ServiceModel.NetNamedPipeSecurityMode.Transport);
                EndpointAddress endpointAddress = new EndpointAddress(address);
                IBackgroundSesu backgroundSesu = ChannelFactory<IBackgroundSesu>.CreateChannel(binding, endpointAddress);
                // The running server receives this process's arguments. If no server is listening,
                // the call throws, and the catch below returns false.
                bool evaluated = backgroundSesu.EvaluateCommandLine(Environment.GetCommandLineArgs());
                Global.Log.Info(StringDecoder.adr() + evaluated.ToString());

                client = backgroundSesu as System.ServiceModel.IClientChannel;

                if (client != null)
                {
                    client.Close();
                    client.Dispose();
                }

                return evaluated;
            }
            catch( Exception exc )
            {
                Global.Log.Info(StringDecoder.ads() + exc.GetType()?.ToString() + StringDecoder.adt() + exc.Message);
                return false;
            }
        }

        private static bool PingServer()
        {
            System.ServiceModel.IClientChannel client = null;
            try
            {
                string address = GetPipeAddress();

                System.ServiceModel.NetNamedPipeBinding binding = new System.ServiceModel.NetNamedPipeBinding(System.ServiceModel.NetNamedPipeSecurityMode.Transport);
                EndpointAddress endpointAddress = new EndpointAddress(address);
                IBackgroundSesu backgroundSesu = ChannelFactory<IBackgroundSesu>.CreateChannel(binding, endpointAddress);
                // The ping sends this process id, and the server's answer decides whether the new
                // host counts as ready.
                bool answered = backgroundSesu.Ping(System.Diagnostics.Process.GetCurrentProcess().Id);

                Global.Log.Info(StringDecoder.adu() + answered.ToString());

                client = backgroundSesu as System.ServiceModel.IClientChannel;

                if (client != null)
                {
                    client.Close();
                    client.Dispose();
                }

                return answered;
            }
            catch (Exception exc)
            {
                Global.Log.Info(StringDecoder.adv() + exc.GetType()?.ToString() + StringDecoder.adt() + exc.Message);
                return false;
            }
        }


        /// <summary>
        /// Connects to a running background SESU or creates a new server instance.
        /// </summary>
        /// <returns>The result of the launch</returns>
        public static LaunchResult LaunchOrConnect()
        {
            LaunchResult result = LaunchResult.Failed;
            // With this argument no host is opened, yet NewServerCreated is still returned.
            if (ContainsArgument(StringDecoder.adw(), Environment.GetCommandLineArgs()))
            {
                Global.Log.Warn(StringDecoder.adx());
                return LaunchResult.NewServerCreated;
            }

            // WaitOne has no timeout, so a second caller in this process blocks until the first
            // one finishes.
            launchMutex.WaitOne();
            try
            {
                if (!IsBackgroundSesuRunning())
                {
                    // If IsBackgroundSesuRunning() == false, no active server instance answered, but it could be just initializing.
                    if (serviceHost != null )
                    {
                        // A host object exists but did not answer, so nothing new is started and
                        // the result stays Failed.
                        Global.Log.Error(StringDecoder.ady());
                    }
                    #region Server creation
                    else
                    {
                        // The server instance may be being started (and may take a few seconds until .Open() has finished).
                        serverWorker = new BackgroundWorker();
                        serverWorker.DoWork += new DoWorkEventHandler(ServerWorker_DoWork);
                        // Opening the host happens on the worker, so this thread polls with pings
                        // rather than waiting on it.
                        serverWorker.RunWorkerAsync();
                        bool serverAnswered = false;

                        // 80 * 500ms = almost 40 seconds
                        for (int attempt = 0; (attempt < 80) && (serverAnswered == false); attempt++)
                        {
                            // The sleep comes before each ping, so the first ping happens after
                            // 500 ms. If all 80 attempts fail, the result stays Failed.
                            Thread.Sleep(500);
                            if (PingServer())
                                serverAnswered = true;
                        }

                        if (serverAnswered == true)
                        {
                            result = LaunchResult.NewServerCreated;
                        }
                    }
                    #endregion
                }
                else
                {
                    // A server already running has taken over this command line.
                    result = LaunchResult.Succeeded;
                }
            }
            finally
            {
                launchMutex.ReleaseMutex();
            }

            return result;
        }

        private static void ServerWorker_DoWork(object sender, DoWorkEventArgs e)
        {
            try
            {
                // Passing a ready service instance requires the single-instance mode declared on
                // BackgroundSesuService; one object then serves every call.
                ServiceHost host = new ServiceHost(new BackgroundSesuService(), new Uri[] { });
                System.ServiceModel.NetNamedPipeBinding binding = new NetNamedPipeBinding(NetNamedPipeSecurityMode.Transport);
                // No base addresses are given, so the endpoint uses the full pipe address.
                host.AddServiceEndpoint(typeof(IBackgroundSesu), binding, GetPipeAddress());
                Global.Log.Info(StringDecoder.adz() + GetPipeAddress() + StringDecoder.aea());
                host.Open();
                // serviceHost is assigned only after Open succeeds. If Open fails, the field stays
                // null, so a later LaunchOrConnect can try again.
                serviceHost = host;
                Global.Log.Info(StringDecoder.aeb());
            }
            catch ( Exception exc)
            {
                Global.Log.Error(StringDecoder.aec(), exc);
            }

        }

        /// <summary>
        /// Releases system resources that were allocated by the server. 
        /// </summary>
        public static bool StopServiceHost()
        {
            bool stopped = true;
            if (serviceHost != null)
            {
                serviceHostClosed = false;
                // The handler is attached before Close is called so the Closed event cannot be
                // missed. The wait below polls every 100 ms and has no timeout.
                serviceHost.Closed += new EventHandler(ServiceHost_Closed);
                serviceHost.Close();

                while (serviceHostClosed == false)
                {
                    Thread.Sleep(100);
                }
                serviceHost = null;
                // wait until the port is released
                Thread.Sleep(1000);
            }
            else
            {
                // When no host was ever opened, there is nothing to close and false is returned.
                Global.Log.Error(StringDecoder.aed());
                stopped = false;
            }
            return stopped;
        }

        private static void ServiceHost_Closed(object sender, EventArgs e)
        {
            serviceHostClosed = true;
        }



        private static bool ContainsArgument(string argument, string[] args)
        {
            bool found = false;
            for (int i = 0; i < args.Length; i++)
            {
                // The match is exact and ignores case using ordinal rules, so an argument that
                // only starts with the flag does not match.
                if (String.Compare(args[i], argument, StringComparison.OrdinalIgnoreCase) == 0)
                {
                    found = true;
                    break;
                }
            }
            return found;
        }



        public static void HandleCommandLine(string[] args)
        {
            Global.Log.Info(StringDecoder.aee());
            LogCommandLine(args);

            // Each flag is checked separately and in this order, so one command line can trigger
            // several actions.
            if (ContainsArgument(StringDecoder.aef(), args) == true)
            {
                if (GetMainWindow() != null )
                {
                    Application.Current.Dispatcher.Invoke(() => GetMainWindow().UnhideTestTab());
                }
                else
                {
                    Global.Log.Error(StringDecoder.NoMainWindowMessage());
                }
            }

            // Window visibility is changed unless this argument is present; a second argument then
            // decides between hiding and showing the window.
            if (ContainsArgument(StringDecoder.aeh(), args) == false)
            {
                if (Application.Current != null)
                {
                    if (GetMainWindow() != null)
                    {
                        WindowFlags windowFlags = new WindowFlags();
                        windowFlags.ShowMainWindow = !ContainsArgument(StringDecoder.aei(), args);
                        Application.Current.Dispatcher.Invoke(windowFlags.ApplyMainWindowVisibility);
                    }
                    else
                    {
                        Global.Log.Error(StringDecoder.NoMainWindowMessage());
                    }
                }
            }

            if (ContainsArgument(StringDecoder.aej(), args) == true)
            {
                // This runs synchronously on the UI thread with default notification settings.
                Application.Current.Dispatcher.Invoke(() => UpdateManager.FireCyclicCheckTimerElapsed(new ViewModels.Settings.DefaultNotificationSettings(), null));
            }

            if (ContainsArgument(StringDecoder.aek(), args) == true)
            {
                Application.Current.Dispatcher.Invoke(() => UpdateManager.ResetLastSuccessfulCheckForUpdatesEndTime());
            }

            if (ContainsArgument(StringDecoder.ael(), args) == true)
            {
                Application.Current.Dispatcher.Invoke(() => UpdateManager.ForceCyclicCheck());
            }

            if (ContainsArgument(StringDecoder.aem(), args) == true)
            {
                // Unlike the flags above, this runs on the calling thread rather than through the
                // dispatcher.
                UpdateManagerPersistent.ResetLastInfoTimesAndSave();
            }
        }

        internal static void LogCommandLine(string[] args)
        {
            if (args == null)
            {
                // A null array is rejected before anything is logged.
                throw new ArgumentNullException(StringDecoder.aen());
            }

            Global.Log.Info( StringDecoder.aeo() + args.Length.ToString());

            for (int i = 0; i < args.Length; i++)
            {
                // Each argument is logged with its zero-based index.
                Global.Log.Info( StringDecoder.aep() + i.ToString() + StringDecoder.aeq() + args[i]);
            }
        }

        private sealed partial class WindowFlags
        {
            /// <summary>
            /// Read by ApplyMainWindowVisibility when that method runs on the UI thread.
            /// </summary>
            public bool ShowMainWindow;
        }

        [ServiceBehavior(InstanceContextMode = InstanceContextMode.Single)]
        private sealed partial class BackgroundSesuService : IBackgroundSesu
        {
        }
    }
}
