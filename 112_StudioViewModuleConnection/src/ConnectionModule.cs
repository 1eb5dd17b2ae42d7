/*
 * Handles the connection commands of the device tree in the Studio shell: setting a default
 * connection, testing, connecting, disconnecting, dialing, hanging up, adding, modifying, deleting
 * and logging off. Most handlers read `DataFacade.SelectedElement` when invoked, cast its proxy or
 * its `Data` to the type they need, and return silently when the cast fails. They then run the
 * matching worker inside a progress or test dialog, so every long operation is modal. State shared
 * between handlers lives in `DataFacade`, in the injected `DeviceConnectionManager` (its
 * `LogOnDeviceList` drives log-off, delete and shutdown) and in the `RestrictedConnectionsManager`
 * singleton. `OnInstall` must run first: it adds the node helpers to the general view module and
 * hooks application closing.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Globalization;
using System.Windows.Forms;
using Melrovex.Globalization;
using Studio.Data.Facade;
using Studio.Data.Facade.Connection;
using Studio.Data.Facade.Workers;
using Studio.Data.Facade.Workers.EProWorkers;
using Studio.Data.Library;
using Studio.Data.Library.Device;
using Studio.Data.Library.Device.Connection;
using Studio.Data.Model;
using Studio.Data.Model.Configuration;
using Studio.Data.Model.Configuration.Connection;
using Studio.Infrastructure;
using Studio.Logger;
using Studio.MsgBox;
using Studio.Security;
using Studio.Settings.Properties;
using Studio.View.Controls.Dialog;
using Studio.View.Library.Classes;
using Studio.View.Library.Module;
using Studio.View.Module.Connection.ConnectionWizard2;
using Studio.View.Module.Connection.NodeHelper;
using Studio.View.Module.Connection.NodeHelpers;
using Studio.View.Module.Connection.TestConnection;
using Studio.View.Module.Connection.Workers;
using Studio.View.Module.General;
using Studio.View.Module.General.Dialogs;
using Studio.View.Module.Security.Dialogs;
using Studio.View.Module.Security.Workers;

namespace Studio.View.Module.Connection
{
    /// <summary>
    /// Command names reach handlers through `CommandHandler` attributes. Except for the
    /// predefined-add handler, which also needs the clicked menu item, a handler's behaviour
    /// depends only on the current tree selection, not on `sender` or `e`.
    /// </summary>
    public class ConnectionModule : AbstractViewModule
    {
        /// <summary>
        /// Injected by the service container. It can be null, which `OnApplicationClosing` checks
        /// for. Its `LogOnDeviceList` is read at shutdown and trimmed after a successful delete of
        /// a logged-on device.
        /// </summary>
        [ServiceInjection(typeof (IDeviceConnectionManager))]
        public IDeviceConnectionManager DeviceConnectionManager { get; set; }

        public ConnectionModule()
        {
            OnInitialize();
        }

        protected void OnInitialize()
        {
        }

        /// <summary>
        /// The presenter is built against `DataFacade` and not stored. The closing hook is attached
        /// only when an `ApplicationController` exists; without one, no log-off prompt appears when
        /// Studio closes.
        /// </summary>
        protected override void OnInstall()
        {
            new DeviceAuthencticationDialogPresenter(DataFacade);
            // Helpers are added only if the general view module is registered at that moment, so
            // install order between the two modules matters.
            InstallNodeHelpers();

            if (ApplicationController != null)
            {
                // Without this subscription, Studio could close while devices remain in
                // `LogOnDeviceList`.
                ApplicationController.OnClosing += OnApplicationClosing;
            }
        }

        /// <summary>
        /// Looks the general view module up by its registered name and adds one node helper per
        /// connection kind: serial, modem, Ethernet, parallel, the two extended-platform kinds and
        /// the two S30 kinds. If the module is missing or is not a `ViewModule`, nothing is added
        /// and no error is reported.
        /// </summary>
        private void InstallNodeHelpers()
        {
            if (ViewModulesCollection.Instance.Contains("Studio.View.Module.General.ViewModule"))
            {
                var module = ViewModulesCollection.Instance["Studio.View.Module.General.ViewModule"] as ViewModule;
                if (module != null)
                {
                    module.NodeHelpers.Add(new SerialConnectionNodeHelper());
                    module.NodeHelpers.Add(new ModemConnectionNodeHelper());
                    module.NodeHelpers.Add(new EthernetConnectionNodeHelper());
                    module.NodeHelpers.Add(new ParallelConnectionNodeHelper());
                    module.NodeHelpers.Add(new SerialExtPlatformConnectionNodeHelper());
                    module.NodeHelpers.Add(new SFTPExtPlatformConnectionNodeHelper());
                    module.NodeHelpers.Add(new S30SerialConnectionNodeHelper());
                    module.NodeHelpers.Add(new S30ModemConnectionNodeHelper());
                }
            }
        }

        /// <summary>
        /// Only the restricted Ethernet connection is ended on uninstall. The serial and modem
        /// entries of `RestrictedConnectionsManager` are left as they are.
        /// </summary>
        protected override void OnUninstall()
        {
            RestrictedConnectionsManager.Instance.EthernetConn.TerminateActive();
        }

        public override string Name
        {
            get { return "ConnectionModule"; }
        }

        [CommandHandler("NodeSetDefaultConnection")]
        public void OnSetDefaultConnection(object sender, EventArgs e)
        {
            // The selection may be any node. A proxy whose data is not a `DataConnection` reaches
            // `SetConnectionDefault` as null and produces the error box.
            IElementProxy proxy = DataFacade.SelectedElement;
            DataConnection connection = proxy == null ? null : proxy.Data as DataConnection;
            SetConnectionDefault(connection);
        }

        /// <summary>
        /// Makes `connection` the default of its parent collection. The owning `DataDevice` must
        /// sit exactly three `Parent` levels above the connection. At any other depth, or when that
        /// ancestor is not a `DataDevice`, the method returns without change or message. Only a
        /// null connection shows an error. For extended-platform devices it may first offer a
        /// device restart, or warn about loading mode, before the default is switched.
        /// </summary>
        private void SetConnectionDefault(DataConnection connection)
        {
            if (connection == null)
            {
                StudioMessageBox.Show(
                    ServicesManager.Get<IApplicationController>().GetActiveForm(),
                    LanguageResources.GetString("CannotSetThisConnectionAsDefault"),
                    LanguageResources.GetString("Error"), MessageBoxButtons.OK, MessageBoxIcon.Error);
                return;
            }

            if (connection.Parent == null)
                return;

            if (connection.Parent.Parent == null)
                return;

            if (connection.Parent.Parent.Parent == null)
                return;

            var device = connection.Parent.Parent.Parent as DataDevice;
            if (device == null)
                return;

            // The extended-platform handling depends on whether the device allows
            // file-transfer-mode operations. If it does, switching to a non-loader connection can
            // prompt for a restart. If it does not, choosing a loader connection only warns and
            // then proceeds.
            if (device.ExtendedPlatform)
            {
                // switch to Loader Mode
                if (device.AllowFileTransferModeOperations)
                {
                    // The proxy of the device's current default port is the one whose
                    // `AskForRestart` flag gates the prompt, not the proxy of the connection being
                    // made default.
                    IConnectionProxy connectionProxy = Toolbox.GetDefaultConnectionProxy(device.DefaultPort, DataFacade);

                    // The prompt appears only when moving to a connection that is neither serial
                    // nor SFTP extended-platform, and only while the default port's proxy still
                    // has `AskForRestart` set.
                    if (!(connection is DataSerialExtPlatformConnection) &&
                        !(connection is DataSFTPExtPlatformConnection) &&
                        connectionProxy != null && connectionProxy.ExtPlatformConnProxyCommonTasks != null &&
                        connectionProxy.ExtPlatformConnProxyCommonTasks.AskForRestart)
                    {
                        // The message joins three resource texts, separated by a blank line each
                        // (two `NewLine`s after a space). Yes, No and Cancel map to restart,
                        // switch without restart, and abort.
                        DialogResult result = StudioMessageBox.Show(
                            string.Format("{0} {1}{2}{3} {4}{5}{6}",
                                LanguageResources.GetString("EncourageToRestartDevice"), Environment.NewLine,
                                Environment.NewLine, LanguageResources.GetString("WishToRestartDevice"),
                                Environment.NewLine, Environment.NewLine, LanguageResources.GetString("SwitchWithoutRestart")),
                            LanguageResources.GetString("Question"),
                            MessageBoxButtons.YesNoCancel, MessageBoxIcon.Question);

                        // no more suggestion in this Studio session
                        connectionProxy.ExtPlatformConnProxyCommonTasks.AskForRestart = false;

                        // Whatever the answer, the flag above was already cleared, so this proxy
                        // will not prompt again. Yes runs the restart command and then still
                        // changes the default. No changes the default only. Cancel returns before
                        // `ChangeDefaultElement`, leaving the old default in place.
                        if (result == DialogResult.Yes)
                        {
                            CommandManager.GetCommand("Iec103ExtendedPlatformRestartDevice").Execute();
                        }
                        else if (result == DialogResult.Cancel)
                        {
                            return;
                        }
                    }
                }
                else if (connection is DataSerialExtPlatformConnection || connection is DataSFTPExtPlatformConnection)
                {
                    // Only a warning: execution continues and the extended-platform connection
                    // still becomes default.
                    StudioMessageBox.Show(LanguageResources.GetString("NowSetTheDeviceToLoadingMode"),
                        LanguageResources.GetString("Px30ExtendedPlatform"), MessageBoxButtons.OK,
                        MessageBoxIcon.Warning);
                }
            }

            // The sibling collection must implement `IHasDefault`; otherwise nothing changes.
            // `ChangeDefaultElement` receives the current default and the new one, so the
            // container can swap the flag on both.
            var elements = connection.Parent.Elements as IHasDefault;
            if (elements == null)
                return;

            DataFacade.MainContainer.ChangeDefaultElement(elements.DefaultElement, connection);
        }

        /// <summary>
        /// Test connection
        /// </summary>
        /// <param name="sender">Unused</param>
        /// <param name="e">Unused</param>
        [CommandHandler("ConnectionTest")]
        public void OnConnectionTest(object sender, EventArgs e)
        {
            // Unlike `Connect`, testing never changes which connection is the default.
            IElementProxy proxy = DataFacade.SelectedElement;
            if (proxy == null)
                return;

            IConnectionProxy connectionProxy = proxy as IConnectionProxy;
            if (connectionProxy == null)
                return;

            TestConnection(connectionProxy);
        }

        /// <summary>
        /// Connection
        /// </summary>
        /// <param name="sender">Unused</param>
        /// <param name="e">Unused</param>
        [CommandHandler("Connect")]
        public void OnConnectionConnect(object sender, EventArgs e)
        {
            // First makes the selected connection default if it is not already, then tests it
            // through the same path as `ConnectionTest`.
            IElementProxy proxy = DataFacade.SelectedElement;
            if (proxy == null)
                return;

            IConnectionProxy connectionProxy = proxy as IConnectionProxy;
            if (connectionProxy == null)
                return;

            var connection = connectionProxy.Data as DataConnection;
            if (connection == null)
                return;

            // `SetConnectionDefault` can return early, for example on Cancel in the restart prompt
            // or a bad parent chain. The test below still runs in those cases, using the
            // connection that was selected.
            if (!connection.IsDefault)
            {
                SetConnectionDefault(connection);
            }

            TestConnection(connectionProxy);
        }

        /// <summary>
        /// Picks the test worker from the nearest ancestor `DataDevice`. An `IsEProDevice` device
        /// gets `EProTestConnectionWorker` in a `ProgressDialog`, which also receives
        /// `FilesManager`. Anything else, including a proxy whose data is not a `DataConnection` or
        /// has no device ancestor, gets `TestConnectionWorker` in a `TestConnectionDialog`. `Start`
        /// blocks until the worker finishes, so the worker is disposed only after the dialog.
        /// </summary>
        private void TestConnection(IConnectionProxy connectionProxy)
        {
            bool isEProConnection = false;
            var connection = connectionProxy.Data as DataConnection;
            if (connection != null)
            {
                DataDevice device = connection.GetFirstParentByType<DataDevice>();
                isEProConnection = device != null && device.IsEProDevice;
            }

            // TISEPRO-1476: take in account EPRO device test connection
            if (isEProConnection)
            {
                using (var worker = new EProTestConnectionWorker(connectionProxy, DataFacade, FilesManager))
                {
                    ProgressDialog dialog = ProgressDialog.Create(
                        LanguageResources.GetString("TestConnection"),
                        LanguageResources.GetString("TestConnection"), worker, false);

                    // This dialog is disposed explicitly after `Start` rather than by a `using`
                    // block. If `Start` throws, `Dispose` is skipped, although the worker's
                    // `using` still runs.
                    dialog.Start();
                    dialog.Dispose();
                }
            }
            else
            {
                using (var worker = new TestConnectionWorker(connectionProxy, DataFacade))
                {
                    string title = LanguageResources.GetString("TestConnection");
                    // With the invariant culture this gives, for a proxy named `COM1`, the
                    // localized test text followed by ` 'COM1'...`.
                    string description = string.Format(CultureInfo.InvariantCulture, "{0} '{1}'...", LanguageResources.GetString("ConnectionTest"), connectionProxy.Name);

                    using (var dialog = TestConnectionDialog.Create(title, description, worker, false, false))
                    {
                        dialog.Start();
                    }
                }

                // TISSTUD-4647 force hang up at the end of a TestConnection
                RestrictedConnectionsManager.Instance.ModemConn.HangUpButAsk(connectionProxy);
            }
        }

        /// <summary>
        /// Dismiss connection
        /// </summary>
        /// <param name="sender">Unused</param>
        /// <param name="e">Unused</param>
        [CommandHandler("Disconnect")]
        public void OnConnectionDisconnect(object sender, EventArgs e)
        {
            // Disconnects only Ethernet and serial connection proxies, each through
            // `DisconnectConnectionWorker` in a cancellable progress dialog. Any other selection,
            // such as modem or parallel, falls through both checks and does nothing.
            var element = DataFacade.SelectedElement;
            if (element == null)
                return;

            // TCP/IP connection. Belongs to device.
            var tcpConnection = element as EthernetConnectionProxy;
            // The Ethernet check runs first and returns, so a proxy matching it never reaches the
            // serial branch.
            if (tcpConnection != null)
            {
                using (var worker = new DisconnectConnectionWorker(tcpConnection))
                {
                    using (var dialog = ProgressDialog.Create(LanguageResources.GetString("Disconnect"),
                        LanguageResources.GetString("Disconnect"), BackgroundChoiceButtons.Cancel, worker, true))
                    {
                        dialog.Start();
                    }
                }

                return;
            }

            // COM connection. Belongs to device.
            var comConnection = element as SerialConnectionProxy;
            // Same worker and dialog as the Ethernet branch. `DisconnectConnectionWorker` accepts
            // both proxy types.
            if (comConnection != null)
            {
                using (var worker = new DisconnectConnectionWorker(comConnection))
                {
                    using (var dialog = ProgressDialog.Create(LanguageResources.GetString("Disconnect"),
                        LanguageResources.GetString("Disconnect"), BackgroundChoiceButtons.Cancel, worker, true))
                    {
                        dialog.Start();
                    }
                }

                return;
            }
        }

        /// <summary>
        /// Dial connection
        /// </summary>
        /// <param name="sender">Unused</param>
        /// <param name="e">Unused</param>
        [CommandHandler("Dial")]
        public void OnDial(object sender, EventArgs e)
        {
            // Only a `ModemConnectionProxy` selection is dialed; any other node is ignored without
            // a message.
            IElementProxy proxy = DataFacade.SelectedElement;
            if (proxy == null)
                return;

            var modemConnection = proxy as ModemConnectionProxy;
            if (modemConnection == null)
                return;

            using (var worker = new DialConnectionWorker(modemConnection))
            {
                using (var dialog = ProgressDialog.Create(LanguageResources.GetString("Dial"),
                    LanguageResources.GetString("Dial"), BackgroundChoiceButtons.Cancel, worker, true))
                {
                    dialog.Start();
                }
            }
        }

        /// <summary>
        /// HangUp connection
        /// </summary>
        /// <param name="sender">Unused</param>
        /// <param name="e">Unused</param>
        [CommandHandler("HangUp")]
        public void OnHangUp(object sender, EventArgs e)
        {
            // Mirrors `OnDial`, using `HangUpConnectionWorker` on the selected modem proxy.
            IElementProxy proxy = DataFacade.SelectedElement;
            if (proxy == null)
                return;

            var modemConnection = proxy as ModemConnectionProxy;
            if (modemConnection == null)
                return;

            using (var worker = new HangUpConnectionWorker(modemConnection))
            {
                using (var dialog = ProgressDialog.Create(LanguageResources.GetString("HangUp"),
                    LanguageResources.GetString("HangUp"), BackgroundChoiceButtons.Cancel, worker, true))
                {
                    dialog.Start();
                }
            }
        }

        /// <summary>
        /// Adds a connection from predefined parameters carried in the clicked
        /// `ToolStripMenuItem`'s `Tag`. The selection must be a `DataConnectionFolder`; otherwise,
        /// or if `sender` is not such a menu item, nothing happens.
        /// </summary>
        [CommandHandler("NodeAddConnectionPredef")]
        public void OnNodeAddConnectionPredef(object sender, EventArgs e)
        {
            var strPassword = "";

            IElementProxy proxy = DataFacade.SelectedElement;
            if (proxy == null)
                return;

            var item = sender as ToolStripMenuItem;
            if (item == null)
                return;

            var connectionParameters = item.Tag as ConnectionParameters;
            if (connectionParameters == null)
                return;

            var connectionFolder = proxy.Data as DataConnectionFolder;
            if (connectionFolder == null)
                return;

            // create the new connection
            DataConnection newConnection = null;
            // Only Ethernet and modem port types get their own classes here. Every other port
            // type, parallel included, is created as a `DataSerialConnection`, and the port
            // settings then come from `CopyParametersToConnection`.
            if (ConnectionsManager.IsEthernetPort(connectionParameters.PortType))
            {
                newConnection = new DataEthernetConnection(-1, connectionParameters.Name, strPassword, connectionFolder);
            }
            else if (ConnectionsManager.IsModemPort(connectionParameters.PortType))
            {
                newConnection = new DataModemConnection(-1, connectionParameters.Name, strPassword, connectionFolder);
            }
            else
            {
                newConnection = new DataSerialConnection(-1, connectionParameters.Name, strPassword, connectionFolder);
            }

            connectionParameters.CopyParametersToConnection(newConnection);

            // The count is taken before `Insert`, so only the first connection in a folder becomes
            // default. An empty folder gives `0 == 0`, which is true; a folder already holding two
            // connections gives false.
            newConnection.IsDefault = connectionFolder.Elements.Count == 0;

            // Insert in the database
            try
            {
                // A failing insert is only written to the event log; the user sees no message and
                // the folder stays unchanged.
                DataFacade.MainContainer.Insert(newConnection, connectionFolder);
            }
            catch (Exception exception)
            {
                EventLogger.Instance.WriteException(exception);
            }
        }

        /// <summary>
        /// Adds a connection through the wizard. It resolves the folder's device, collects the
        /// default parameter sets that match the folder protocol, the device type and the allowed
        /// port types, and shows `ConnectionWizardDialog2`. It then builds the concrete connection
        /// class for the chosen port type, copies the wizard fields into it and inserts it. It can
        /// optionally open the new connection's modify dialog.
        /// </summary>
        [CommandHandler("NodeAddConnection")]
        public void OnNodeAddConnection(object sender, EventArgs e)
        {
            IElementProxy proxy = DataFacade.SelectedElement;
            if (proxy == null)
                return;

            var connectionFolder = proxy.Data as DataConnectionFolder;

            if (connectionFolder == null)
                return;

            var device = connectionFolder.GetFirstParentByType<DataDevice>();

            if (device == null)
                return;

            // The lookup takes an array of protocols, but only the folder's single protocol type
            // is passed.
            var prots = new int[1] {connectionFolder.ProtocolType};
            if (prots.Length < 1)
                return;

            var ptypes = new List<int>();

            // Nine port types are always offered. `SerialExtPlatform` is added only for
            // extended-platform devices, and `SFTPExtPlatform` is not in this list.
            ptypes.AddRange(new[]
            {(int) PortTypeEnum.Serial, (int) PortTypeEnum.SerialCom1, (int) PortTypeEnum.SerialCom2,
             (int) PortTypeEnum.SerialCom3, (int) PortTypeEnum.Ethernet, (int) PortTypeEnum.Parallel,
             (int) PortTypeEnum.Modem, (int) PortTypeEnum.S30Serial, (int) PortTypeEnum.S30Modem});

            if (device.ExtendedPlatform)
            {
                ptypes.Add((int) PortTypeEnum.SerialExtPlatform);
            }

            List<ConnectionParameters> cnnParams = ConnectionsManager.FindDefaultConnections(prots, device.DeviceType,
                ptypes.ToArray());

            // With no matching parameter sets the wizard is not shown and the user gets no
            // message.
            if (cnnParams == null || cnnParams.Count == 0)
            {
                return;
            }

            // `sports` and `sdescs` stay index-aligned with `cnnParams`: entry i holds the title
            // and description of `cnnParams[i].PortType`. Two sets with the same port type
            // therefore show the same title twice.
            var sports = new List<string>();
            var sdescs = new List<string>();

            foreach (ConnectionParameters portSet in cnnParams)
            {
                sports.Add(ConnectionsManager.GetPortTitle(portSet.PortType));
                sdescs.Add(ConnectionsManager.GetPortDescription(portSet.PortType));
            }

            // show Wizard
            using (var dialog = new ConnectionWizardDialog2(cnnParams, sports, sdescs, ConnectionsManager))
            {
                // cancelled
                if (dialog.ShowDialog(ServicesManager.Get<IApplicationController>().GetActiveForm()) ==
                    DialogResult.Cancel)
                {
                    // Only `DialogResult.Cancel` aborts; any other result goes on to build the
                    // connection.
                    return;
                }

                // get the wizard data now
                string name = dialog.ConnectionName;
                // Every class is constructed with an empty password. Each branch then assigns the
                // real password from the dialog, or from the S30 fields for the S30 kinds.
                string pass = "";

                DataConnection cnn = null;

                // Chooses the concrete class from `dialog.PortType`. Ethernet,
                // `SerialExtPlatform`, modem, `SFTPExtPlatform`, S30 serial and S30 modem get
                // their own classes. Every other value, including `Serial`, the COM variants and
                // `Parallel`, ends in the `DataSerialConnection` branch, with `PortType` copied
                // from the dialog.
                if (dialog.PortType == (int) PortTypeEnum.Ethernet)
                {
                    cnn = new DataEthernetConnection(-1, name, pass, connectionFolder);
                    var ethCnn = cnn as DataEthernetConnection;
                    if (ethCnn != null)
                    {
                        // As above, the default flag is set only when the folder is still empty
                        // before Insert.
                        ethCnn.IsDefault = connectionFolder.Elements.Count == 0;
                        ethCnn.Name = dialog.ConnectionName;
                        ethCnn.Password = dialog.ConnectionPassword;
                        ethCnn.EthernetAddress = dialog.ConnectionIPAddress;
                        ethCnn.UseFixedIncomingPort = dialog.ConnectionUseFixedIncomingTCPPort;
                        // `EthernetPort` is filled from the fixed incoming port field whether or
                        // not `UseFixedIncomingPort` is set.
                        ethCnn.EthernetPort = dialog.ConnectionFixedIncomingPort;
                        ethCnn.DeviceAttachedToBay = dialog.ConnectionDeviceAttachedToBay;
                        ethCnn.Bus = dialog.ConnectionBayAddres;
                        ethCnn.DeviceAddress = dialog.ConnectionDeviceAddress;
                        ethCnn.BusyCount = dialog.ConnectionBusyCount;
                        ethCnn.BusyHoldoff = dialog.ConnectionBussHoldOff;
                        ethCnn.GlobalTransmit = dialog.ConnectionGlobalTransmitTime;
                        ethCnn.ResetResponse = dialog.ConnectionResetResponse;
                        ethCnn.Response = dialog.ConnectionResponseTime;
                        ethCnn.TransmitDelay = dialog.ConnectionTransmitDelayTime;
                        ethCnn.TryCount = dialog.ConnectionTryCount;
                        ethCnn.PortType = (PortTypeEnum) dialog.PortType;
                    }
                }
                else if (dialog.PortType == (int) PortTypeEnum.SerialExtPlatform)
                {
                    // The serial field set plus `Username`. The COM port, baud rate, framing and
                    // control-line settings all come from the wizard.
                    cnn = new DataSerialExtPlatformConnection(-1, name, pass, connectionFolder);
                    var conn = cnn as DataSerialExtPlatformConnection;

                    if (conn != null)
                    {
                        conn.Address = dialog.ConnectionDeviceAddress;
                        conn.BaudRate = dialog.ConnectionBaudRate;
                        conn.BusyCount = dialog.ConnectionBusyCount;
                        conn.BusyHoldoff = dialog.ConnectionBussHoldOff;
                        conn.DataLen = dialog.ConnectionDataBits;
                        conn.Framing = dialog.ConnectionFraming;
                        conn.GlobalTransmit = dialog.ConnectionGlobalTransmitTime;
                        conn.IsDefault = connectionFolder.Elements.Count == 0;
                        conn.Name = dialog.ConnectionName;
                        conn.Parity = dialog.ConnectionParity;
                        conn.Password = dialog.ConnectionPassword;
                        conn.Port = dialog.ConnectionComPort;
                        conn.ResetResponse = dialog.ConnectionResetResponse;
                        conn.Response = dialog.ConnectionResponseTime;
                        conn.StopBits = dialog.ConnectionStopBits;
                        conn.TransmitDelay = dialog.ConnectionTransmitDelayTime;
                        conn.TryCount = dialog.ConnectionTryCount;
                        conn.ActivateRTS = dialog.ConnectionActiveRTS;
                        conn.ActivateRTSOnSend = dialog.ConnectionActiveRTSOnSend;
                        conn.ActivateDTR = dialog.ConnectionActiveDTR;
                        conn.PortType = (PortTypeEnum) dialog.PortType;
                        conn.Username = dialog.ConnectionUsername;
                    }
                }
                else if (dialog.PortType == (int) PortTypeEnum.Modem)
                {
                    // The modem field set: phone number with optional country and area codes, the
                    // chosen modem, and `Location` and `LineAddress` reset to empty strings.
                    cnn = new DataModemConnection(-1, name, pass, connectionFolder);
                    var modCnn = cnn as DataModemConnection;
                    if (modCnn != null)
                    {
                        modCnn.BusyCount = dialog.ConnectionBusyCount;
                        modCnn.BusyHoldoff = dialog.ConnectionBussHoldOff;
                        modCnn.GlobalTransmit = dialog.ConnectionGlobalTransmitTime;
                        modCnn.AvailableModem = dialog.ConnectionModem;
                        modCnn.IsDefault = connectionFolder.Elements.Count == 0;
                        modCnn.Name = dialog.ConnectionName;
                        modCnn.Password = dialog.ConnectionPassword;
                        modCnn.PhoneNumber = dialog.ConnectionPhoneNumber;
                        modCnn.AreaCode = dialog.ConnectionAreaCode;
                        modCnn.CountryCode = dialog.ConnectionCountryCode;
                        modCnn.PortType = (PortTypeEnum) dialog.PortType;
                        modCnn.ResetResponse = dialog.ConnectionResetResponse;
                        modCnn.Response = dialog.ConnectionResponseTime;
                        modCnn.TransmitDelay = dialog.ConnectionTransmitDelayTime;
                        modCnn.TryCount = dialog.ConnectionTryCount;
                        modCnn.UseCountryAndAreaCode = dialog.ConnectionUseAreaAndCountryCode;
                        modCnn.Address = dialog.ConnectionDeviceAddress;
                        modCnn.Location = string.Empty;
                        modCnn.LineAddress = string.Empty;
                        modCnn.Username = dialog.ConnectionUsername;
                    }
                }
                else if (dialog.PortType == (int) PortTypeEnum.SFTPExtPlatform)
                {
                    // Takes the same network fields as the Ethernet branch.
                    cnn = new DataSFTPExtPlatformConnection(-1, name, pass, connectionFolder);
                    var conn = cnn as DataSFTPExtPlatformConnection;

                    if (conn != null)
                    {
                        conn.IsDefault = connectionFolder.Elements.Count == 0;
                        conn.Name = dialog.ConnectionName;
                        conn.Password = dialog.ConnectionPassword;
                        conn.EthernetAddress = dialog.ConnectionIPAddress;
                        conn.UseFixedIncomingPort = dialog.ConnectionUseFixedIncomingTCPPort;
                        conn.EthernetPort = dialog.ConnectionFixedIncomingPort;
                        conn.DeviceAttachedToBay = dialog.ConnectionDeviceAttachedToBay;
                        conn.Bus = dialog.ConnectionBayAddres;
                        conn.DeviceAddress = dialog.ConnectionDeviceAddress;
                        conn.BusyCount = dialog.ConnectionBusyCount;
                        conn.BusyHoldoff = dialog.ConnectionBussHoldOff;
                        conn.GlobalTransmit = dialog.ConnectionGlobalTransmitTime;
                        conn.ResetResponse = dialog.ConnectionResetResponse;
                        conn.Response = dialog.ConnectionResponseTime;
                        conn.TransmitDelay = dialog.ConnectionTransmitDelayTime;
                        conn.TryCount = dialog.ConnectionTryCount;
                        conn.PortType = (PortTypeEnum) dialog.PortType;
                    }
                }
                else if (dialog.PortType == (int) PortTypeEnum.S30Serial)
                {
                    // S30 serial uses the S30-specific username and password fields of the wizard
                    // instead of `ConnectionUsername` and `ConnectionPassword`; the remaining
                    // fields match the plain serial branch.
                    cnn = new DataS30SerialConnection(-1, name, pass, connectionFolder);
                    var conn = cnn as DataS30SerialConnection;

                    if (conn != null)
                    {
                        conn.Username = dialog.ConnectionS30Username;
                        conn.Password = dialog.ConnectionS30Password;
                        conn.Address = dialog.ConnectionDeviceAddress;
                        conn.BaudRate = dialog.ConnectionBaudRate;
                        conn.BusyCount = dialog.ConnectionBusyCount;
                        conn.BusyHoldoff = dialog.ConnectionBussHoldOff;
                        conn.DataLen = dialog.ConnectionDataBits;
                        conn.Framing = dialog.ConnectionFraming;
                        conn.GlobalTransmit = dialog.ConnectionGlobalTransmitTime;
                        conn.IsDefault = connectionFolder.Elements.Count == 0;
                        conn.Name = dialog.ConnectionName;
                        conn.Parity = dialog.ConnectionParity;
                        conn.Port = dialog.ConnectionComPort;
                        conn.ResetResponse = dialog.ConnectionResetResponse;
                        conn.Response = dialog.ConnectionResponseTime;
                        conn.StopBits = dialog.ConnectionStopBits;
                        conn.TransmitDelay = dialog.ConnectionTransmitDelayTime;
                        conn.TryCount = dialog.ConnectionTryCount;
                        conn.ActivateRTS = dialog.ConnectionActiveRTS;
                        conn.ActivateRTSOnSend = dialog.ConnectionActiveRTSOnSend;
                        conn.ActivateDTR = dialog.ConnectionActiveDTR;
                        conn.PortType = (PortTypeEnum) dialog.PortType;
                    }
                }
                else if (dialog.PortType == (int) PortTypeEnum.S30Modem)
                {
                    // S30 modem follows the modem branch, but takes its credentials from the S30
                    // fields.
                    cnn = new DataS30ModemConnection(-1, name, pass, connectionFolder);
                    var modCnn = cnn as DataS30ModemConnection;
                    if (modCnn != null)
                    {
                        modCnn.Username = dialog.ConnectionS30Username;
                        modCnn.Password = dialog.ConnectionS30Password;
                        modCnn.BusyCount = dialog.ConnectionBusyCount;
                        modCnn.BusyHoldoff = dialog.ConnectionBussHoldOff;
                        modCnn.GlobalTransmit = dialog.ConnectionGlobalTransmitTime;
                        modCnn.AvailableModem = dialog.ConnectionModem;
                        modCnn.IsDefault = connectionFolder.Elements.Count == 0;
                        modCnn.Name = dialog.ConnectionName;
                        modCnn.PhoneNumber = dialog.ConnectionPhoneNumber;
                        modCnn.AreaCode = dialog.ConnectionAreaCode;
                        modCnn.CountryCode = dialog.ConnectionCountryCode;
                        modCnn.PortType = (PortTypeEnum) dialog.PortType;
                        modCnn.ResetResponse = dialog.ConnectionResetResponse;
                        modCnn.Response = dialog.ConnectionResponseTime;
                        modCnn.TransmitDelay = dialog.ConnectionTransmitDelayTime;
                        modCnn.TryCount = dialog.ConnectionTryCount;
                        modCnn.UseCountryAndAreaCode = dialog.ConnectionUseAreaAndCountryCode;
                        modCnn.Address = dialog.ConnectionDeviceAddress;
                        modCnn.Location = string.Empty;
                        modCnn.LineAddress = string.Empty;
                    }
                }
                else
                {
                    // Fallback for all remaining port types. The actual port kind is kept in
                    // `PortType`, so a parallel choice is stored as a serial-class connection
                    // marked `Parallel`.
                    cnn = new DataSerialConnection(-1, name, pass, connectionFolder);
                    var cnn2 = cnn as DataSerialConnection;
                    if (cnn2 != null)
                    {
                        cnn2.Address = dialog.ConnectionDeviceAddress;
                        cnn2.BaudRate = dialog.ConnectionBaudRate;
                        cnn2.BusyCount = dialog.ConnectionBusyCount;
                        cnn2.BusyHoldoff = dialog.ConnectionBussHoldOff;
                        cnn2.DataLen = dialog.ConnectionDataBits;
                        cnn2.Framing = dialog.ConnectionFraming;
                        cnn2.GlobalTransmit = dialog.ConnectionGlobalTransmitTime;
                        cnn2.IsDefault = connectionFolder.Elements.Count == 0;
                        cnn2.Name = dialog.ConnectionName;
                        cnn2.Parity = dialog.ConnectionParity;
                        cnn2.Password = dialog.ConnectionPassword;
                        cnn2.Port = dialog.ConnectionComPort;
                        cnn2.ResetResponse = dialog.ConnectionResetResponse;
                        cnn2.Response = dialog.ConnectionResponseTime;
                        cnn2.StopBits = dialog.ConnectionStopBits;
                        cnn2.TransmitDelay = dialog.ConnectionTransmitDelayTime;
                        cnn2.TryCount = dialog.ConnectionTryCount;
                        cnn2.ActivateRTS = dialog.ConnectionActiveRTS;
                        cnn2.ActivateRTSOnSend = dialog.ConnectionActiveRTSOnSend;
                        cnn2.ActivateDTR = dialog.ConnectionActiveDTR;
                        cnn2.PortType = (PortTypeEnum) dialog.PortType;
                        cnn2.Username = dialog.ConnectionUsername;
                    }
                }

                // connection creation failed
                if (cnn == null)
                {
                    return;
                }

                try
                {
                    // The proxy for `cnn` can only be looked up after `Insert` has added it to the
                    // container. If no proxy exists yet, the edit step is skipped silently.
                    DataFacade.MainContainer.Insert(cnn, connectionFolder);

                    if (dialog.OpenToEdit)
                    {
                        if (!DataFacade.Proxies.Contains(cnn))
                            return;

                        IElementProxy proxyConnect = DataFacade.Proxies[cnn];
                        if (proxyConnect != null)
                        {
                            // The new proxy must be selected before the command runs, because the
                            // modify handler works on `DataFacade.SelectedElement`.
                            DataFacade.SelectedElement = proxyConnect;
                            if (dialog.PortType == (int) PortTypeEnum.Ethernet)
                            {
                                // All six modify command names route to `OnNodeModifyConnection`.
                                // Which name is executed therefore does not change the dialog; the
                                // modem and other kinds reuse the serial command name.
                                CommandManager.GetCommand("NodeModifyEthernetConnection").Execute();
                            }
                            else if (dialog.PortType == (int) PortTypeEnum.SFTPExtPlatform)
                            {
                                CommandManager.GetCommand("NodeModifySFTPExtPlatformConnection").Execute();
                            }
                            else
                            {
                                CommandManager.GetCommand("NodeModifySerialConnection").Execute();
                            }
                        }
                    }
                }
                catch (Exception exception)
                {
                    // Failures in `Insert` or in the follow-up edit are only logged. If `Insert`
                    // itself failed, the edit is skipped.
                    EventLogger.Instance.WriteException(exception);
                }
            }
        }

        /// <summary>
        /// Edits the selected connection in `DialogConnections` and leaves it untouched while the
        /// connection is open. The template is the first default parameter set matching the folder
        /// protocol, the device type and the connection's own port type. If there is none, a second
        /// lookup uses `DeviceModelCode.AnyPlatform`. If that also finds nothing, the dialog gets a
        /// null template.
        /// </summary>
        private void ModifyConnection()
        {
            IElementProxy proxy = DataFacade.SelectedElement;
            if (proxy == null)
                return;

            var connection = proxy.Data as DataConnection;
            if (connection == null)
                return;

            if ((proxy as IConnectionProxy).IsConnectionOpened)
                return;

            ConnectionParameters cnnParams1 = null;

            var device = connection.GetFirstParentByType<DataDevice>();
            var cnnFolder = connection.GetFirstParentByType<DataConnectionFolder>();

            if (device == null || cnnFolder == null)
                return;

            var prots = new int[1] {cnnFolder.ProtocolType};
            var ptypes = new int[1] {(int) connection.PortType};

            List<ConnectionParameters> cnnParams = ConnectionsManager.FindDefaultConnections(prots, device.DeviceType,
                ptypes);
            // Example: for a device type with no specific entry for its port, the device-specific
            // lookup returns an empty list, and the `AnyPlatform` lookup supplies the template
            // instead.
            if (cnnParams.Count == 0)
            {
                cnnParams = ConnectionsManager.FindDefaultConnections(prots, (int) DeviceModelCode.AnyPlatform, ptypes);
            }

            if (cnnParams.Count > 0)
            {
                cnnParams1 = cnnParams[0];
            }

            using (var dlg = new DialogConnections(cnnParams1, device.DeviceType, device.ProtocolType, false, connection))
            {
                DialogResult r = dlg.ShowDialog(ServicesManager.Get<IApplicationController>().GetActiveForm());

                // Only OK writes back. Any other result leaves the connection and the container
                // unchanged.
                if (DialogResult.OK == r)
                {
                    // TISSTUD-4393
                    IElement modifiedConnection = (IElement) connection.Clone();

                    dlg.GetConnection(connection);

                    // `Update` gets the pre-edit snapshot and the edited original; the original
                    // object remains the one stored in the tree.
                    DataFacade.MainContainer.Update(modifiedConnection, connection);
                }
            }
        }

        /// <summary>
        /// One handler serves every connection kind, because `ModifyConnection` works out
        /// everything it needs from the selected element.
        /// </summary>
        [CommandHandler("NodeModifySerialConnection")]
        [CommandHandler("NodeModifyModemConnection")]
        [CommandHandler("NodeModifyParallelConnection")]
        [CommandHandler("NodeModifyEthernetConnection")]
        [CommandHandler("NodeModifySerialExtPlatformConnection")]
        [CommandHandler("NodeModifySFTPExtPlatformConnection")]
        public void OnNodeModifyConnection(object sender, EventArgs e)
        {
            ModifyConnection();
        }

        /// <summary>
        /// Logs off the device or devices tied to the selection while Studio is locked. The
        /// `finally` block runs `UnlockStudio` on every exit, including the early returns and any
        /// exception from the log-off worker.
        /// </summary>
        [CommandHandler("LogOffDevice")]
        public void OnLogOffDevice(object sneder, EventArgs e)
        {
            try
            {
                CommandManager.GetCommand("LockStudioSimple").Execute();

                DataDevice[] devices = GetSelectedDevices();
                // Null (no selection or no devices found) and an empty array both lead to the same
                // information box, which uses the error icon.
                if (devices == null || devices.Length < 1)
                {
                    StudioMessageBox.Show(
                        ServicesManager.Get<IApplicationController>().GetActiveForm(),
                        LanguageResources.GetString("SelectedElementDoesNotContainDevices"),
                        LanguageResources.GetString("Information"), MessageBoxButtons.OK, MessageBoxIcon.Error);
                    return;
                }

                var proxies = GetProxiesForDevices(devices);
                // Devices without an `IDeviceProxy` are dropped, so this return, which shows no
                // message, happens when none of them has one.
                if (proxies == null || proxies.Length == 0)
                    return;

                LogOffDevices(proxies);
            }
            finally
            {
                CommandManager.GetCommand("UnlockStudio").Execute();
            }
        }

        [CommandHandler("ConnectionNodeRemove")]
        public void OnConnectionRemove(object sender, EventArgs e)
        {
            IElementProxy proxy = DataFacade.SelectedElement;
            if (proxy == null)
                return;

            // Storage nodes are excluded here. `OnConnectionDelete` below has no such check and
            // passes any selection to `DeleteConnection`.
            if (!(proxy is StorageProxy))
            {
                DeleteConnection(proxy);
            }
        }

        [CommandHandler("ConnectionNodeDelete")]
        public void OnConnectionDelete(object sender, EventArgs e)
        {
            if (DataFacade != null)
            {
                DeleteConnection(DataFacade.SelectedElement);
            }
        }

        [CommandHandler("IndicateActiveModemConnectionDisconnected")]
        public void OnIndicateActiveModemConnectionDisconnected(object sender, EventArgs e)
        {
            // Run when the active modem link drops; it clears the restricted modem entry rather
            // than terminating it as the Ethernet and serial handlers do.
            RestrictedConnectionsManager.Instance.ModemConn.RemoveFromRestricted();
        }

        [CommandHandler("IndicateActiveIEC103EthernetConnectionDisconnected")]
        public void OnIndicateActiveEthernetConnectionDisconnected(object sender, EventArgs e)
        {
            RestrictedConnectionsManager.Instance.EthernetConn.TerminateActive();
        }

        [CommandHandler("IndicateActiveIEC103SerialConnectionDisconnected")]
        public void OnIndicateActiveSerialConnectionDisconnected(object sender, EventArgs e)
        {
            RestrictedConnectionsManager.Instance.SerialConn.TerminateActive();
        }

        /// <summary>
        /// Deletes the connection behind `proxy` through `DeleteConnectionWorker` in a confirmable
        /// progress dialog. It does nothing unless the proxy allows deletion and the element is
        /// removable. For an IEC103 device proxy that is logged on, `DeleteLoggedOnDeviceDialog` is
        /// shown first, whatever its result. That proxy is then removed from `LogOnDeviceList`, but
        /// only when the delete succeeded and was not cancelled.
        /// </summary>
        private void DeleteConnection(IElementProxy proxy)
        {
            if (proxy == null)
                return;

            if (!proxy.CanDelete || !Tools.IsElementRemovable(proxy.Data))
                return;

            // before delete the connection verify if the connections belongs to an logged device, before close the connection.
            var iDeviceProxy = proxy as IDeviceProxy;
            bool hasLocalConnection = false;
            // All three conditions must hold: the proxy is a device proxy, `IsLogOn` is true, and
            // the protocol is IEC103. Devices on other protocols go straight to the delete below.
            if (iDeviceProxy != null && iDeviceProxy.IsLogOn && iDeviceProxy.TypedData.ProtocolType == (int) ProtocolTypeEnum.IEC103)
            {
                using (var dlg = new DeleteLoggedOnDeviceDialog(DeviceConnectionManager, DataFacade, iDeviceProxy))
                {
                    // because the connection has been closed, the user is not asked again
                    dlg.ShowDialog();
                    hasLocalConnection = true;
                }
            }

            var connection = proxy as IConnectionProxy;
            // A proxy that is only an `IDeviceProxy` and not an `IConnectionProxy` stops here,
            // even after the logged-on dialog above was shown.
            if (connection == null)
                return;

            using (var worker = new DeleteConnectionWorker(DataFacade, FilesManager, connection))
            {
                using (ProgressDialog dialog = ProgressDialog.Create(LanguageResources.GetString("Delete"),
                    LanguageResources.GetString("AreYouSureYouWantToDelete"), BackgroundChoiceButtons.Cancel, worker,
                    true))
                {
                    dialog.Start();
                }


                // TISSTUD-4447, remove the device from the logon list if the connection is invalid.
                if (worker.Succeeded && !worker.Canceled && hasLocalConnection)
                {
                    DeviceConnectionManager.LogOnDeviceList.Remove(iDeviceProxy);
                }
            }
        }

        /// <summary>
        /// Maps each device to its proxy in `DataFacade.Proxies`. Lookup exceptions are swallowed,
        /// and entries that are not an `IDeviceProxy` are skipped. The result may be empty but is
        /// never null; a null `devices` array would throw in the loop.
        /// </summary>
        private IDeviceProxy[] GetProxiesForDevices(DataDevice[] devices)
        {
            List<IDeviceProxy> deviceProxies = new List<IDeviceProxy>();
            foreach (DataDevice dataDevice in devices)
            {
                try
                {
                    var proxy = DataFacade.Proxies[dataDevice] as IDeviceProxy;
                    if (proxy != null)
                        deviceProxies.Add(proxy);
                }
                catch
                {
                }
            }

            return deviceProxies.ToArray();
        }

        /// <summary>
        ///  This event is raised when closing Studio 
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void OnApplicationClosing(object sender, CancelEventArgs e)
        {
            if (DeviceConnectionManager == null)
                return;

            if (DeviceConnectionManager.LogOnDeviceList.Count > 0)
            {
                e.Cancel = ShowLogOffDialogCustomizedForLANRATECClose(DeviceConnectionManager.LogOnDeviceList) ==
                           DialogResult.Cancel;
            }
        }

        /// <summary>
        /// Resolves devices in three stages. A selected device returns itself. A node inside a
        /// device returns its nearest `DataDevice` ancestor. Otherwise it returns all descendant
        /// devices, for example every device under a folder. The result can be null, or an empty
        /// array when there are no descendants.
        /// </summary>
        private DataDevice[] GetSelectedDevices()
        {
            IElementProxy proxy = DataFacade.SelectedElement;
            if (proxy == null)
                return null;

            DataDevice dataDevice = proxy.Data as DataDevice;
            if (dataDevice != null)
                return new DataDevice[] {dataDevice};

            // If `proxy.Data` is null here, this call throws; the earlier `as` cast quietly yields
            // null for that case instead.
            dataDevice = proxy.Data.GetFirstParentByType<DataDevice>();
            if (dataDevice != null)
                return new DataDevice[] {dataDevice};

            DataDevice[] devices = proxy.Data.GetAllChildrenByType<DataDevice>();
            if (devices != null)
                return devices;

            return null;
        }

        /// <summary>
        /// Runs `LogOffDeviceWorker` over all given proxies in one progress dialog. The
        /// `noSuccessDialog` flag is the inverse of the `DisplayConfirmationOfSuccessfulFileOp`
        /// setting: with that setting off, the dialog receives true.
        /// </summary>
        private void LogOffDevices(IDeviceProxy[] deviceProxy)
        {
            if (deviceProxy == null)
                return;

            using (var worker = new LogOffDeviceWorker(DeviceConnectionManager, deviceProxy, DataFacade))
            {
                string title = LanguageResources.GetString("LogOffDevice");
                string description = LanguageResources.GetString("LogOffDevice");
                bool noSuccessDialog = !Studio.Settings.Properties.Settings.Default.DisplayConfirmationOfSuccessfulFileOp;

                using (
                    var dialog = ProgressDialog.Create(title, description, worker, noSuccessDialog, false))
                {
                    dialog.Start();
                }
            }
        }

        /// <summary>
        /// The presenter drives the dialog over the current log-on list, and its result is returned
        /// before the dialog is disposed. `ShowCloseStudioButton` is hidden because the window is
        /// already closing.
        /// </summary>
        private DialogResult ShowLogOffDialogCustomizedForLANRATECClose(
            List<IDeviceProxy> logOnDeviceList)
        {
            using (var dialog = new CloseConnectionDialog())
            {
                dialog.ShowCloseStudioButton = false;

                var presenter = new CloseConnectionDialogPresenter(dialog, DeviceConnectionManager, DataFacade);
                return presenter.Start(logOnDeviceList);
            }
        }
    }
}
