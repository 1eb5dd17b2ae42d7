/*
 * Base for background workers that reach a device through its port's default connection and run a
 * connection test before their own work. Helpers walk from an element up to its DataDevicePort or
 * DataDevice and look up the connection proxy registered in the facade, reporting a message when a
 * link is missing. TestConnection runs several phases in order: it resolves ConnectionProxy,
 * checks restricted sessions, waits out the device's reconnection delay, opens and tests the link,
 * then checks and performs the association. The shared ConnectionProxy and the close-on-dispose
 * flag decide what Dispose, cancellation and completion do to the link afterwards.
 */
#region Imports



using System;

using System.ComponentModel;

using System.Collections.Generic;



using Melrovex.Globalization;

using Studio.Data.Driver;

using Studio.Data.Facade.Connection;

using Studio.Data.Facade.Connection.Restricted;

using Studio.Data.Library;

using Studio.Data.Library.Device;

using Studio.Data.Library.Device.Connection;

using Studio.Data.Model;

using Studio.Data.Model.Configuration;

using Studio.Infrastructure;

using Studio.Logger;

using Studio.Data.Security;

using IEC103_EP = Studio.Data.Driver.Iec103.ExtendedPlatform;



#endregion Imports







namespace Studio.Data.Facade.Workers

{

    /// <summary>
    /// Holds the connection being tested in ConnectionProxy, and closes it on dispose unless that
    /// is turned off or the driver manager holds the communication lock.
    /// </summary>
    public abstract class AbstractConnectionRelatedWorker : BackgroundOperationWithErrorList

    {

        /// <summary>
        /// Chooses which restricted-connection call TestConnection makes: TryEndWithPolicy when
        /// true, CanNewConnectionOpen when false.
        /// </summary>
        protected bool mSkipQuestionToEndRestrictedConnection = false;



        /// <summary>
        /// Chains with closeConnectionOnDispose set to true, so Dispose closes the proxy unless
        /// TestConnection later clears the flag.
        /// </summary>
        protected AbstractConnectionRelatedWorker(IDataFacade facade)

            : this(facade, true)

        {

        }

        #region Properties

        /// <summary>
        /// Set by derived workers or filled lazily by SetupConnectionProxyMember; read by
        /// TestConnection, Dispose, cancellation and completion.
        /// </summary>
        protected IConnectionProxy ConnectionProxy { get; set; }
        /// <summary>
        /// Starting point for finding the parent port when ConnectionProxy is still null at test
        /// time.
        /// </summary>
        protected IElement OnlineElement { get; set; }
        /// <summary>
        /// Cleared by TestConnection when a restricted session refuses a new connection, so Dispose
        /// leaves that connection open.
        /// </summary>
        private bool mCloseConnectionOnDispose = true;
        /// <summary>
        /// Taken from the proxy after a successful Test; it stays null when the test stops earlier.
        /// </summary>
        public IAssociationHelper AssociationHelper { get; private set; }
        /// <summary>
        /// Bound once in the constructor and handed to the extended platform in TestConnection for
        /// devices that allow file-transfer mode.
        /// </summary>
        protected ExtPlatformReportProgressDelegate progressCallback;
        #endregion Properties

        protected AbstractConnectionRelatedWorker(IDataFacade facade, bool closeConnectionOnDispose)

            : base(facade)

        {

            mCloseConnectionOnDispose = closeConnectionOnDispose;

            progressCallback = ExtPlatformReportProgress;

        }



        /// <summary>
        /// Closes the proxy only when disposing is true, closing was requested, a proxy exists and
        /// its driver manager does not hold the communication lock; the finally block runs base
        /// disposal even if Close throws.
        /// </summary>
        protected override void Dispose(bool disposing)

        {

            try

            {

                if (disposing && mCloseConnectionOnDispose && ConnectionProxy != null

                    && !IsConnectionLocked())

                {

                    ConnectionProxy.Close();

                }

            }

            finally

            {

                base.Dispose(disposing);

            }

        }
        public bool SkipQuestionToEndRestrictedConnection
        {
            get { return mSkipQuestionToEndRestrictedConnection; }
            set { mSkipQuestionToEndRestrictedConnection = value; }
        }
        /// <summary>
        /// Returns true if the connection is used by another device.
        /// </summary>
        /// <returns></returns>
        private bool IsConnectionLocked()
        {
            // Stays false when the proxy does not expose a protocol type or there is no facade, so
            // Dispose then closes the proxy.
            bool connectionLocked = false;

            if (this.ConnectionProxy is IProtocolType)
            {
                if (this.DataFacade != null)
                {
                    connectionLocked = this.DataFacade.Drivers.GetManager(
                        ((IProtocolType)this.ConnectionProxy).ProtocolType).CommunicationLock;
                }
            }

            return connectionLocked;
        }



        /// <summary>
        /// Goes element → parent port → default connection → proxy registered in the facade. A
        /// missing port or connection sets a message and returns null; a connection with no
        /// registered proxy returns null silently.
        /// </summary>
        protected IConnectionProxy GetConnectionProxy(IElement element)

        {

            IConnectionProxy connectionProxy = null;



            DataDevicePort port = element.GetFirstParentByType<DataDevicePort>();

            if (port == null)

            {

                ChangeMessage(LanguageResources.GetString("CannotFindParentCommunicationPort"));

                return null;

            }



            DataConnection dataConnection = port.DefaultConnection;

            if (dataConnection == null)

            {

                ChangeMessage(LanguageResources.GetString("PleaseDefineConnection"));

                return null;

            }



            if (!DataFacade.Proxies.Contains(dataConnection))

            {

                return null;

            }



            connectionProxy = (IConnectionProxy)DataFacade.Proxies[dataConnection];

            if (connectionProxy == null)

            {

                return null;

            }



            return connectionProxy;

        }



        /// <summary>
        /// Uses the element behind the folder proxy, so the folder must also implement
        /// IElementProxy or the cast throws.
        /// </summary>
        protected IConnectionProxy GetConnectionProxy(IFileFolderProxy fileFolderProxy)

        {

            return GetConnectionProxy(((IElementProxy)fileFolderProxy).Data);

        }



        protected IConnectionProxy GetConnectionProxy(IFileProxy fileProxy)

        {

            return GetConnectionProxy(((IElementProxy)fileProxy).Data);

        }



        /// <summary>
        /// Same port and default-connection lookup as GetConnectionProxy, with the same messages,
        /// but it stops before looking up the proxy.
        /// </summary>
        protected DataConnection GetConnection(IFileFolderProxy fileFolderProxy)

        {

            DataConnection dataConnection = null;



            DataDevicePort port = ((IElementProxy)fileFolderProxy).Data.GetFirstParentByType<DataDevicePort>();

            if (port == null)

            {

                ChangeMessage(LanguageResources.GetString("CannotFindParentCommunicationPort"));

                return null;

            }



            dataConnection = port.DefaultConnection;

            if (dataConnection == null)

            {

                ChangeMessage(LanguageResources.GetString("PleaseDefineConnection"));

                return null;

            }



            return dataConnection;

        }



        /// <summary>
        /// Returns the nearest DataDevice ancestor, or null with a "CannotFindParentDevice."
        /// message.
        /// </summary>
        protected DataDevice GetDevice(IElement element)

        {

            DataDevice dataDevice = null;



            dataDevice = element.GetFirstParentByType<DataDevice>();

            if (dataDevice == null)

            {

                ChangeMessage(String.Format("{0}.",

                    LanguageResources.GetString("CannotFindParentDevice")));

                return null;

            }



            return dataDevice;

        }



        protected DataDevice GetDevice(IFileFolderProxy folderProxy)

        {

            return GetDevice(((IElementProxy)folderProxy).Data);

        }



        protected DataDevice GetDevice(IFileProxy fileProxy)

        {

            return GetDevice(((IElementProxy)fileProxy).Data);

        }

        #region TestConnection



        /// <summary>
        /// Returns true in only three cases: the proxy has no association helper, the device
        /// reports both Last100Stored and Reconnection, or association succeeds and
        /// IecMultipleRequests is set. Every other outcome, including an exception, returns false,
        /// with the reason left in TestConnectionResult, the message or Canceled.
        /// </summary>
        public virtual bool TestConnection()

        {

            // Must run first, because the rest of the method reads ConnectionProxy and may find it
            // null otherwise.
            SetupConnectionProxyMember();



            IConnectionProxy connectionProxy = ConnectionProxy;



            if (connectionProxy == null)

            {

                ChangeMessage(LanguageResources.GetString("PleaseDefineConnection"));

                return false;

            }

            // Set Security Context on main device parent

            // Used by IEC103 EXT PLATFORM communication to retrieve passwords

            DataDevice dataDevice = ((IElementProxy)connectionProxy).Data.GetFirstParentByType<DataDevice>();

            
            // For these protocol types, the default password is the one from the first default
            // connection matching the device's protocol type, device type and default-port
            // connection protocol; it is empty when there is no match or no connections manager.
            if (dataDevice != null && (dataDevice.ProtocolType == 1 || dataDevice.ProtocolType == 3))

            {

                SecurityContext.DeviceContext = dataDevice;



                IConnectionsManager connectMgr =

                    ServicesManager.Get<IConnectionsManager>();

                if (connectMgr != null)

                {

                    // Dereferences DefaultPort.DefaultConnection, so the device needs a default
                    // port with a default connection at this point.
                    List<ConnectionParameters> Params =

                    connectMgr.FindDefaultConnections(new Int32[] { 

                        dataDevice.ProtocolType }, dataDevice.DeviceType

                    , new int[] { dataDevice.DefaultPort.DefaultConnection.ProtocolType });

                    if (Params.Count > 0)

                    {

                        SecurityContext.ContextDefaultPassword = Params[0].Password;

                    }

                    else

                    {

                        SecurityContext.ContextDefaultPassword = string.Empty;

                    }

                }

                else

                {

                    SecurityContext.ContextDefaultPassword = string.Empty;

                }

            }
            // Refuses to start while the protocol's driver manager holds the communication lock,
            // so that only one online operation runs per protocol.
            if (this.ConnectionProxy is IProtocolType)
            {
                if (this.DataFacade != null)
                {
                    IDriverManager drManager = this.DataFacade.Drivers.GetManager(
                        ((IProtocolType)this.ConnectionProxy).ProtocolType);



                    if (drManager != null && drManager.CommunicationLock)

                    {

                        // communication already in progress

                        ChangeMessage(LanguageResources.GetString("OnlyOneOnlineOppAtTime"));

                        return false;

                    }

                }
            }


            // Clears any earlier cancel on the proxy before Canceled is checked, so a stale cancel
            // from a previous run does not stop this test.
            connectionProxy.ResetCancel();

            if (Canceled)

            {

                return false;

            }

            // Resets the result so that every early exit below reports only this run's outcome.
            connectionProxy.TestConnectionResult = TestConnectionResultEnum.NoResult;

            try

            {

                #region IsConnectionRestricted test



                NewConnectionOpenDetails newConnectionDetails = null;

                bool hasSession = false;

                // Both branches give hasSession and newConnectionDetails. In the first branch the
                // details are built here: status Completed when a session was ended, otherwise
                // Skipped.
                if (SkipQuestionToEndRestrictedConnection)

                {

                    CompletedConnections completedConnections = null;

                    hasSession = RestrictedConnectionsManager.Instance.TryEndWithPolicy(connectionProxy, ref completedConnections);

                    newConnectionDetails = new NewConnectionOpenDetails(hasSession ?
                                                        OperDetails.Status.Completed : OperDetails.Status.Skipped,

                                           completedConnections);

                }

                else

                {

                    hasSession = RestrictedConnectionsManager.Instance.CanNewConnectionOpen(connectionProxy, ref newConnectionDetails);

                    

                }



                // When a session was granted, each serial, modem or Ethernet connection reported
                // as ended is refreshed in the facade.
                if (hasSession)

                {

                    //A previous connection has been terminated.

                    if (newConnectionDetails != null && newConnectionDetails.CompletedConnections != null)

                    {



                        if (newConnectionDetails.CompletedConnections.SerialConnection != null)

                        {

                            DataFacade.RefreshElement(newConnectionDetails.CompletedConnections.SerialConnection);

                        }

                        if (newConnectionDetails.CompletedConnections.ModemConnection != null)

                        {

                            DataFacade.RefreshElement(newConnectionDetails.CompletedConnections.ModemConnection);

                        }

                        if (newConnectionDetails.CompletedConnections.EthernetConnection != null)

                        {

                            DataFacade.RefreshElement(newConnectionDetails.CompletedConnections.EthernetConnection);

                        }

                    }

                }

                else

                {

                    // A refused session sets a result from the details: Aborted cancels the
                    // worker, a modem connection gets RestrictedBaseConnection, and any other
                    // connection gets NoResult.
                    if (newConnectionDetails.Result == OperDetails.Status.Aborted)

                    {

                        Canceled = true;

                        // No protocol connection was attempted.

                    }

                    else if (connectionProxy.IsModemConnection)

                    {

                        // No protocol connection was attempted.

                        connectionProxy.TestConnectionResult = TestConnectionResultEnum.RestrictedBaseConnection;

                    }

                    else

                    {

                        // No protocol connection was attempted.

                        connectionProxy.TestConnectionResult = TestConnectionResultEnum.NoResult;

                    }

                    // The connection belongs to the restricted session that refused this one, so
                    // Dispose must not close it.
                    this.mCloseConnectionOnDispose = false;

                    return false;

                }



                #endregion IsConnectionRestricted test





                // Only serial, Ethernet, modem and parallel proxies have a port type; any other
                // proxy gets None and skips the reconnection wait.
                if (dataDevice != null)

                {
                    // If we switch to a different connection object

                    // Make sure the two connections do not overlap  e.g. serial/modem or ethernet/moden

                    // should not be connected at the same time                   

                    PortTypeEnum ConnectionPortType = GetPortType(connectionProxy);

                    if (ConnectionPortType != PortTypeEnum.None)

                    {

                        if (!CanStartTestConnection(dataDevice, ConnectionPortType))

                        {

                            return false;

                        }

                    }

                }



                // Shown before Open, which may block while the link is established.
                ChangeMessage(LanguageResources.GetString("TestConnection") + "...");



                // Failure reasons other than the three mapped here leave TestConnectionResult at
                // NoResult.
                if (!connectionProxy.Open())

                {

                    switch (connectionProxy.OpenConnectionResult)

                    {

                        case OpenConnectionResultEnum.CommunicationPortLocked:

                            connectionProxy.TestConnectionResult = TestConnectionResultEnum.CommunicationPortLocked;

                            break;

                        case OpenConnectionResultEnum.CannotOpenConnection:

                            connectionProxy.TestConnectionResult = TestConnectionResultEnum.CannotOpenConnection;

                            break;

                        case OpenConnectionResultEnum.RestrictedPermanentConnection:

                            connectionProxy.TestConnectionResult = TestConnectionResultEnum.RestrictedPermanentConnection;

                            break;

                    }

                    return false;

                }
                // The message list is cleared before Test, so PrintExtPlatformMsgQueue shows only
                // what this test produced.
                if (dataDevice != null && dataDevice.AllowFileTransferModeOperations)
                {
                    // Ensure that messages log is empty
                    IEC103_EP.Iec103ExtPlatform.ClearMsgList();
                    // Process call back function
                    IEC103_EP.Iec103ExtPlatform.RegisterProgressCallback(this.progressCallback);
                }
                // A proxy-side cancel is passed on to the worker through Cancel before returning
                // false.
                if (!connectionProxy.Test())

                {

                    if (connectionProxy.Canceled)

                    {

                        // Test was canceled

                        Cancel();
                    }
                    if (dataDevice != null && dataDevice.AllowFileTransferModeOperations)
                    { 
                        PrintExtPlatformMsgQueue();
                    }
                    return false;

                }






                // From here the helper is stored on the worker, so callers can read
                // AssociationHelper even after a false result.
                AssociationHelper = connectionProxy.AssociationHelper;

                // The flags are OR-ed into the existing result, and the device's container entry
                // is refreshed, before returning true.
                if (AssociationHelper == null)

                {

                    // Connection does not support the current protocol.

                    connectionProxy.TestConnectionResult = connectionProxy.TestConnectionResult |

                        TestConnectionResultEnum.DeviceIsRejected |

                        TestConnectionResultEnum.CuttingEdgeFeatureEnabled |

                        TestConnectionResultEnum.DeviceIsAlpha1 |

                        TestConnectionResultEnum.AckMessages |

                        TestConnectionResultEnum.IecMultipleRequests |

                        TestConnectionResultEnum.Reconnection |

                        TestConnectionResultEnum.Last100Stored;



                    DataDevice device = ((IElementProxy)connectionProxy).Data.GetFirstParentByType<DataDevice>();



                    if (device != null)

                    {

                        // Keeps the current selection, because MainContainer.Update is followed by
                        // an explicit restore of SelectedElement.
                        IElementProxy selectedElement = DataFacade.SelectedElement;

                        DataFacade.MainContainer.Update(device, device);

                        DataFacade.SelectedElement = selectedElement;

                    }
                    return true;

                }

                // Connection supports the current protocol.
                if (Canceled)

                {

                    return false;

                }



                // Keeps the result from before CheckAssociationStatus overwrites it.
                TestConnectionResultEnum result = connectionProxy.TestConnectionResult;

                connectionProxy.TestConnectionResult = AssociationHelper.CheckAssociationStatus();

                AssociationHelper.PostCheckAssociationStatusWork();



                connectionProxy.IsFlagSet(TestConnectionResultEnum.CuttingEdgeFeatureEnabled);

                connectionProxy.IsFlagSet(TestConnectionResultEnum.DeviceIsAlpha1);

                connectionProxy.IsFlagSet(TestConnectionResultEnum.AckMessages);

                connectionProxy.IsFlagSet(TestConnectionResultEnum.IecMultipleRequests);



                // Only these two flags and IecCorruptedFrame change control flow below.
                bool reconnect = connectionProxy.IsFlagSet(TestConnectionResultEnum.Reconnection);

                bool last100Stored = connectionProxy.IsFlagSet(TestConnectionResultEnum.Last100Stored);



                bool cyclicDataRecorderAvailable =

                    connectionProxy.IsFlagSet(TestConnectionResultEnum.CyclicRecorderAvailable);



                if (connectionProxy.IsFlagSet(TestConnectionResultEnum.IecCorruptedFrame))

                {

                    // Association failed.

                    return false;
                }

                // A device that has stored its last 100 entries and asks for reconnection is
                // counted as a successful test, and association is skipped.
                if (last100Stored && reconnect)

                {

                    DataDevice device = ((IElementProxy)connectionProxy).Data.GetFirstParentByType<DataDevice>();

                    if (device != null)

                    {

                        IElementProxy selectedElement = DataFacade.SelectedElement;

                        DataFacade.MainContainer.Update(device, device);

                        DataFacade.SelectedElement = selectedElement;

                    }
                    return true;

                }

                if (Canceled)

                {

                    return false;

                }

                DataDevice device1 = ((IElementProxy)connectionProxy).Data.GetFirstParentByType<DataDevice>();

                // Looks up the device stored under the serial the helper reports. If it is a
                // different object from the connection's own device, SecondDevice is flagged, and
                // the failure ends the restricted session in OnRunWorkerCompleted. The object
                // casts make this a reference comparison.
                IElement deviceElement = ConnectionsManager.FindDeviceElement(

                    ((IHostStorage)((IElementProxy)connectionProxy).Data).Storage,

                    this.AssociationHelper.Serial());



                if (device1 != null && deviceElement != null && (object)device1 != (object)deviceElement)

                {

                    connectionProxy.TestConnectionResult |= TestConnectionResultEnum.SecondDevice;

                    return false;

                }



                if (Canceled)

                {

                    return false;

                }



                bool continueWithCreateResultPath = true;



                // Unless the helper ignores the serial, the joined status messages are shown and
                // the user must answer Yes; No cancels the worker and skips Associate.
                if (!this.AssociationHelper.IgnoreSerial())

                {

                    string strMsg = string.Empty;



                    IDriverManager dataInterfacePlugin =

                        this.DataFacade.Drivers.GetManager(((IElementProxy)connectionProxy).Data);



                    foreach (string message in Toolbox.GetConnectionStatusMessages(

                        this.ConnectionProxy,

                        dataInterfacePlugin,

                        true))

                    {

                        strMsg += message;

                    }



                    if (WaitForUserChoice(strMsg, BackgroundChoiceButtons.YesNo, false) == System.Windows.Forms.DialogResult.Yes)

                    {

                        if (Canceled)

                        {

                            return false;

                        }

                    }

                    else

                    {

                        continueWithCreateResultPath = false;

                        Cancel();

                    }

                }





                if (continueWithCreateResultPath)

                {

                    // After a successful Associate, the status is read again, and only a status
                    // with IecMultipleRequests leads to the device-feature analysis and a true
                    // result. Success without that flag falls through to false.
                    if (AssociationHelper.Associate())

                    {

                        connectionProxy.TestConnectionResult = result;

                        connectionProxy.TestConnectionResult = AssociationHelper.CheckAssociationStatus();

                                                

                        if (connectionProxy.IsFlagSet(TestConnectionResultEnum.IecMultipleRequests))

                        {

                            DataDevice device = ((IElementProxy)connectionProxy).Data.GetFirstParentByType<DataDevice>();

                            if (device != null)

                            {
                                this.DataFacade.AnalyzeDeviceFeatures(device);
                                this.DataFacade.MainContainer.Update(device, device);
                                // The device proxy may be missing or of another type; the as-cast
                                // then yields null and the support check is skipped.
                                IDeviceProxy devProxy = this.DataFacade.Proxies[device] as IDeviceProxy;



                                if (devProxy != null)

                                {

                                    this.DataFacade.ValidateDeviceSupport(devProxy);

                                }

                            }
                            
                            return true;

                        }

                    }

                    else

                    {

                        // Succeeded is cleared so the worker finishes as unsuccessful, not just
                        // with a false return.
                        ChangeMessage(LanguageResources.GetString("AssociationToConnectedDeviceFailed"));

                        Succeeded = false;

                    }

                }





                return false;

            }

            catch (Exception ex)

            {

                // The exception is logged and swallowed; control reaches the false return after
                // the finally block.
                EventLogger.Instance.WriteException(ex);

            }
            finally
            {
                // Runs on every path after the try begins, including paths where no callback was
                // registered.
                IEC103_EP.Iec103ExtPlatform.UnregisterProgressCallback();
            }

            return false;

        }


        /// <summary>

        /// A Typed connection is used as default connection of its parent port.

        /// </summary>

        private void SetupConnectionProxyMember()

        {

            // Fills ConnectionProxy only when it is unset, so a proxy assigned by a derived worker
            // is never replaced.
            if (ConnectionProxy == null && OnlineElement != null)

            {

                DataDevicePort parentPort = OnlineElement.GetFirstParentByType<DataDevicePort>();

                if (parentPort != null)

                {

                    ConnectionProxy = Toolbox.GetDefaultConnectionProxy(parentPort,

                                                                     DataFacade);

                }

            }

        }

        /// <summary>

        /// Prints the queued extended platform messages to the user.

        /// </summary>

        private void PrintExtPlatformMsgQueue()
        {
            // Print messages            

            foreach (string msg in IEC103_EP.Iec103ExtPlatform.GetMessagesListRaw(true, true))

            {

                // Messages are pushed one at a time through ChangeMessage, in the order the
                // platform returns them.
                ChangeMessage(msg);

            }
        }

        /// <summary>
        /// Progress callback for the extended platform; it returns 1 to ask the platform to stop
        /// when cancellation is pending, otherwise 0. Example: maxCount 200 and actualCount 50
        /// report 50*100/200 = 25 percent. An actualCount of 0 reports nothing, and a maxCount of 0
        /// reports 0 and avoids dividing by zero.
        /// </summary>
        protected Int32 ExtPlatformReportProgress(Int32 maxCount,Int32 actualCount,Int32 stop, Int32 actualAction, String strFile)
        {

            int nStop = (this.CancellationPending ? 1 : 0);

            if (actualCount == 0)

                return nStop;

            if (maxCount == 0)

            {

                ReportProgress(0);

                return nStop;

            }

            // Multiplies before dividing so integer division keeps the percentage; very large
            // counts could overflow Int32.
            ReportProgress(actualCount * 100 / maxCount);

            return nStop;
        }



        /// <summary>
        /// Writes each status message for the given connection and test outcome; a null connection
        /// writes nothing.
        /// </summary>
        protected void LogTestConnection(IConnectionProxy connection, bool testResult)

        {

            if (connection == null)

            {

                return;

            }



            IDriverManager dataInterfacePlugin =

                this.DataFacade.Drivers.GetManager(((IElementProxy)connection).Data);



            foreach (string message in Toolbox.GetConnectionStatusMessages(

                connection,

                dataInterfacePlugin,

                testResult))

            {

                ChangeMessage(message);

            }

        }



        /// <summary>
        /// Virtual hook that accepts by default; derived workers can override it with a
        /// serial-specific check.
        /// </summary>
        protected virtual bool TestSerialConnection(SerialConnectionProxy proxy)

        {

            return true;

        }



        protected virtual bool TestEthernetConnection(EthernetConnectionProxy proxy)

        {

            return true;

        }



        protected virtual bool TestModemConnection(ModemConnectionProxy proxy)

        {

            return true;

        }



        protected virtual bool TestParallelConnection(ParallelConnectionProxy proxy)

        {

            return true;

        }

        #endregion TestConnection



        /// <summary>
        /// The cancel reset comes before base completion, and cleanup of the restricted session
        /// comes after it, in a finally block. On a SecondDevice result or an Error status, the
        /// session that owns this proxy is ended. The check order is Ethernet, then serial, then
        /// modem, and the modem session is hung up.
        /// </summary>
        protected override void OnRunWorkerCompleted(RunWorkerCompletedEventArgs e)

        {

            try

            {

                if (ConnectionProxy != null)

                {

                    ConnectionProxy.ResetCancel();

                }

            }

            finally

            {

                base.OnRunWorkerCompleted(e);



                if (ConnectionProxy != null)

                {

                    if (ConnectionProxy.IsFlagSet(TestConnectionResultEnum.SecondDevice) ||

                        Status == BackgroundOperationStatus.Error)

                    {

                        if (RestrictedConnectionsManager.Instance.EthernetConn.IsSession(ConnectionProxy))

                        {

                            RestrictedConnectionsManager.Instance.EthernetConn.TerminateActive();

                        }

                        else if (RestrictedConnectionsManager.Instance.SerialConn.IsSession(ConnectionProxy))

                        {

                            RestrictedConnectionsManager.Instance.SerialConn.TerminateActive();

                        }

                        else if (RestrictedConnectionsManager.Instance.ModemConn.IsSession(ConnectionProxy))

                        {

                            RestrictedConnectionsManager.Instance.ModemConn.HangupActive();

                        }
                    }

                }

            }

        }



        protected override void OnRunWorkerCanceled()

        {

            try

            {

                // The lock on this serializes the proxy cancel with other code that locks on the
                // worker.
                lock (this)

                {

                    if (ConnectionProxy != null)

                    {

                        ConnectionProxy.Cancel();

                    }

                }

            }

            finally

            {

                base.OnRunWorkerCanceled();

            }

        }



        /// <summary>

        /// Check that the device has properly released the associated port

        /// </summary>

        /// <param name="device">The device being connected</param>

        /// <returns></returns>

        private bool CanStartTestConnection(DataDevice device, PortTypeEnum connectionPortType)

        {



            // Polls the device every 500 ms, showing the remaining delay, until it reports 0 or
            // less. Cancelling the worker returns false, which ends TestConnection before Open.
            int reconnectionDelay = device.GetReconnectionDelay(connectionPortType);

            while (reconnectionDelay > 0)

            {

                ChangeMessage(string.Format(LanguageResources.GetString("WaitingForTheDeviceToConnect"), reconnectionDelay), true);

                System.Threading.Thread.Sleep(500);

                if (Canceled == true)

                {

                    return false;

                }

                reconnectionDelay = device.GetReconnectionDelay(connectionPortType);

            }



            return true;

        }



        /// <summary>

        /// Get the port type from the connection

        /// </summary>

        /// <param name="connectionProxy"></param>

        /// <returns></returns>

        private PortTypeEnum GetPortType(IConnectionProxy connectionProxy)

        {

            // Port types come from each typed proxy's data; any other proxy class maps to None.
            if (connectionProxy is SerialConnectionProxy)

            {

                return ((SerialConnectionProxy)connectionProxy).TypedData.PortType;

            }

            else if (connectionProxy is EthernetConnectionProxy)

            {

                return ((EthernetConnectionProxy)connectionProxy).TypedData.PortType;

            }

            else if (connectionProxy is ModemConnectionProxy)

            {

                return ((ModemConnectionProxy)connectionProxy).TypedData.PortType;

            }

            else if (connectionProxy is ParallelConnectionProxy)

            {

                return ((ParallelConnectionProxy)connectionProxy).TypedData.PortType;

            }

            else

            {

                return PortTypeEnum.None;

            }

        }



        /// <summary>
        /// Both outputs are set to null first. The device can be found while connProxy stays null
        /// when the port has no default connection or no registered proxy, so callers must check
        /// each output separately.
        /// </summary>
        protected void GetDeviceAndConnectionProxy(IFileFolderProxy folderProxy,

            out DataDevice device,

            out IConnectionProxy connProxy)

        {

            device = null;

            connProxy = null;



            DataDevicePort port = ((IElementProxy)folderProxy).Data.GetFirstParentByType<DataDevicePort>();

            if (port == null)

            {

                ChangeMessage(String.Format("{0}.",

                    LanguageResources.GetString("CannotFindParentCommunicationPort")));

                return;

            }



            // The device is looked up from the port, not from the folder, so it is the device that
            // owns this port.
            device = port.GetFirstParentByType<DataDevice>();

            if (device == null)

            {

                ChangeMessage(String.Format("{0}.",

                    LanguageResources.GetString("CannotFindParentDevice")));

                return;

            }



            DataConnection dataConnection = port.DefaultConnection;

            if (dataConnection == null)

            {

                ChangeMessage(String.Format("{0}.",

                    LanguageResources.GetString("PleaseDefineConnection")));

                return;

            }



            if (!DataFacade.Proxies.Contains(dataConnection))

            {

                return;

            }

            connProxy = (IConnectionProxy)DataFacade.Proxies[dataConnection];

            if (connProxy == null)

            {

                return;

            }

        }

    }

}
