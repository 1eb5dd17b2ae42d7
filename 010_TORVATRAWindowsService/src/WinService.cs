/*
 * Hosts the data-model manager as a Windows service. On start it restricts outgoing .NET web
 * requests to TLS 1.0–1.2 and publishes RemoteDataModelsManager as a singleton on a local IPC
 * remoting channel. It then makes sure the service directory exists, sets the resource language
 * from settings, and blocks until the local index has been read. The index read goes through the
 * same remoting URL that clients use, so InitializeChannel must run before ReadLocalData, and
 * SetupLanguage must run before it to supply the language. OnStop only traces, so the channel and
 * singleton stay alive until the process ends.
 */
namespace TORVATRA.WindowsService
{
    using Melrovex.Globalization;
    using TORVATRA.Driver.Common;
    using TORVATRA.Driver.ServiceClasses;
    using TORVATRA.WindowsService.Properties;
    using System;
    using System.IO;
    using System.Net;
    using System.Runtime.Remoting;
    using System.Runtime.Remoting.Channels;
    using System.Runtime.Remoting.Channels.Ipc;
    using System.Runtime.Serialization.Formatters;
    using System.Security.Principal;
    using System.ServiceProcess;
    using System.Diagnostics;
    using System.ComponentModel;
    using System.Collections;
    using System.Threading;

    /// <summary>
    /// Service implementation for TORVATRA Windows
    /// </summary>
    public class WinService : ServiceBase
    {
        private const string PORT_NAME = "SEDMMRemotingChannel";
        private const string OBJECT_NAME = "RemoteDataModelsManager";
        private const string PORT_NAME_NAME = "portName";
        private const string AUTHORIZED_GROUP_NAME = "authorizedGroup";
        private const string EXLUSIVE_ADDRESS_USE_NAME = "exclusiveAddressUse";

        private static readonly string fullObjectUrl = "ipc://" + PORT_NAME + "/" + OBJECT_NAME;

        private IContainer components;

        /// <summary>
        /// Initializes a new instance of the <see cref="WinService"/> class.
        /// </summary>
        public WinService()
        {
            Trace.WriteLine("Initializing WinService", "SEDMMWinService");
            this.InitializeComponent();
        }

        /// <summary>
        /// OnStart method is called when service start
        /// </summary>
        /// <param name="args">service starting parameter</param>
        protected override void OnStart(string[] args)
        {
            Trace.WriteLine("OnStart method executed", "SEDMMWinService");

            // This assignment is process-wide and replaces the default protocol set, so it affects
            // every later HTTPS request in the service.
            ServicePointManager.SecurityProtocol = SecurityProtocolType.Tls | SecurityProtocolType.Tls11 | SecurityProtocolType.Tls12;

            this.InitializeChannel();
            this.InitializeDirectory();
            this.SetupLanguage();
            this.ReadLocalData();

            Trace.WriteLine("OnStart() end", "SEDMMWinService");
        }
        private void InitializeChannel()
        {
            ////Start service registering channel and remote object

            BinaryClientFormatterSinkProvider clientProvider = new BinaryClientFormatterSinkProvider();
            BinaryServerFormatterSinkProvider serverProvider = new BinaryServerFormatterSinkProvider();
            // Low limits which types the server deserializes automatically, so every type passed
            // through IDataModelsManager must fit within that level.
            serverProvider.TypeFilterLevel = TypeFilterLevel.Low;

            Hashtable serverProps = new Hashtable();

            // create security identifier which is available to everyone
            var sid = new SecurityIdentifier(WellKnownSidType.WorldSid, null);

            // set the values
            serverProps[PORT_NAME_NAME] = PORT_NAME;
            // The World SID is translated to its local account name, for example "Everyone" on
            // English systems, so any local user may connect. Going through the SID avoids
            // hard-coding a name that differs by OS language.
            serverProps[AUTHORIZED_GROUP_NAME] = sid.Translate(typeof(NTAccount)).ToString();

            // prevent other processes from using the channel
            // should be false because of creation one instance of service for all process in domain
            serverProps[EXLUSIVE_ADDRESS_USE_NAME] = false;

            // With both client and server providers, this one channel also carries the service's
            // own proxy calls made in StartReadingIndex and IsOperationRunning.
            IpcChannel channel = new IpcChannel(serverProps, clientProvider, serverProvider);

            try
            {
                ChannelServices.RegisterChannel(channel, false);
                // Singleton mode means one RemoteDataModelsManager instance serves every client,
                // so operations started by one caller are visible to the others by id.
                // Registration failures below are only traced and startup continues; the later
                // proxy calls then fail and return null or false.
                RemotingConfiguration.RegisterWellKnownServiceType(typeof(RemoteDataModelsManager), OBJECT_NAME, WellKnownObjectMode.Singleton);
            }
            catch (ArgumentNullException)
            {
                Trace.WriteLine("Initialize RemoteDataModelManager ArgumentNullException", "SEDMMWinService");
            }
            catch (RemotingException)
            {
                Trace.WriteLine("Initialize RemoteDataModelManager RemotingException, channel already registered", "SEDMMWinService");
            }
            catch (System.Security.SecurityException)
            {
                Trace.WriteLine("Initialize RemoteDataModelManager SecurityException", "SEDMMWinService");
            }
            catch (NotSupportedException)
            {
                Trace.WriteLine("Initialize RemoteDataModelManager NotSupportedException", "SEDMMWinService");
            }
            catch (Exception channelException)
            {
                Trace.WriteLine("Initialize RemoteDataModelManager threw exception:", "SEDMMWinService");
                Trace.WriteLine(channelException.ToString(), "SEDMMWinService");
            }
        }
        /// <summary>
        /// This polls every 50 ms until the operation stops; for example, a 2-second index read
        /// gives about 40 polls, and all of them keep OnStart from returning. A null or empty id
        /// skips the wait.
        /// </summary>
        private void ReadLocalData()
        {
            try
            {
                //Start thread to load indexdatamodel
                string operationId = this.StartReadingIndex();

                if (!string.IsNullOrEmpty(operationId))
                {
                    do
                    {
                        System.Threading.Thread.Sleep(50);
                    }
                    while (this.IsOperationRunning(operationId));

                    Trace.WriteLine("Reading local index ended", "SEDMMWinService");
                }
            }
            catch (Exception startException)
            {
                Trace.WriteLine("Problem occured during reading local data", "SEDMMWinService");
                Trace.WriteLine(startException.ToString(), "SEDMMWinService");
            }
        }

        /// <summary>
        /// The configured default ("en-GB" when the setting is unset) is passed to
        /// GetLanguageRegistryKey. The result becomes LanguageResources.Language, which
        /// StartReadingIndex then sends with GetLocalIndex.
        /// </summary>
        private void SetupLanguage()
        {
            string language = Settings.Default.DefaultLanguage;

            LanguageResources.Language = RegistryServices.GetLanguageRegistryKey(language);
        }

        private void InitializeDirectory()
        {
            // Directory.CreateDirectory also creates any missing parent folders of the path.
            if (!Directory.Exists(Commons.DefaultServiceDirectoryPath))
            {
                Directory.CreateDirectory(Commons.DefaultServiceDirectoryPath);
            }
        }

        private string StartReadingIndex()
        {
            Trace.WriteLine("Read local index started", "SEDMMWinService");
            try
            {
                // GetObject only builds a proxy; the channel is first used by GetLocalIndex. Any
                // failure is traced and turned into null, which makes ReadLocalData skip waiting.
                return ((IDataModelsManager)Activator.GetObject(typeof(IDataModelsManager), fullObjectUrl))
                    .GetLocalIndex(LanguageResources.Language);
            }
            catch (Exception ex)
            {
                Trace.WriteLine("Problem with calling GetLocalIndex() through remoting during TORVATRA windows service start:", "SEDMMWinService");
                Trace.WriteLine(ex.ToString(), "SEDMMWinService");
                return null;
            }
        }

        private bool IsOperationRunning(string operationId)
        {
            try
            {
                // Returning false on any exception ends the wait loop in ReadLocalData, so a
                // broken channel cannot keep startup polling forever.
                return ((IDataModelsManager)Activator.GetObject(typeof(IDataModelsManager), fullObjectUrl))
                    .IsOperationRunning(operationId);
            }
            catch (Exception ex)
            {
                Trace.WriteLine("Problem with calling IsOperationRunning() through remoting during TORVATRA windows service start:", "SEDMMWinService");
                Trace.WriteLine(ex.ToString(), "SEDMMWinService");
                return false;
            }
        }

        /// <summary>
        /// Nothing is unregistered here; the channel and published object go away only when the
        /// process exits.
        /// </summary>
        protected override void OnStop()
        {
            Trace.WriteLine("OnStop() method", "SEDMMWinService");
        }

        /// <summary>
        /// Calls Onstart method - for testing purpose
        /// </summary>
        /// <param name="args">method parameter</param>
        public void CallOnStart(string[] args)
        {
            // OnStart and OnStop are protected, so Program's console mode reaches them through
            // these public wrappers.
            this.OnStart(args);
        }

        /// <summary>
        /// Calls OnStop method - for testing purpose
        /// </summary>
        public void CallOnStop()
        {
            this.OnStop();
        }

        /// <summary>
        /// Clean up any resources being used.
        /// </summary>
        /// <param name="disposing">value to release manage and unmanaged objects</param>
        protected override void Dispose(bool disposing)
        {
            if (disposing && (this.components != null))
            {
                this.components.Dispose();
            }

            base.Dispose(disposing);
        }

        #region Component Designer generated code

        /// <summary>
        /// Required method for Designer support - do not modify
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            // 
            // WinService
            //
            this.components = new System.ComponentModel.Container();
            this.ServiceName = "SEDMMWinService";
        }

        #endregion
    }
}
