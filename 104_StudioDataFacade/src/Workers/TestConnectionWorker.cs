/*
 * Tests a connection in the background and, when the test succeeds, reads the device's properties
 * with a command control chosen by protocol (Courier or IEC 103). The properties are then returned
 * as a copied dictionary in the DoWork result. For IEC 103 devices, the read software version and
 * device type are adjusted against the data models before being returned. Whether the connection
 * was already open is recorded first, so that a canceled test ends the active session only when
 * the connection was not open before. On completion, the connection status messages are reported,
 * and the active session is ended when the test flags a remaining session or the operation ended
 * in error.
 */
using System;
using System.ComponentModel;
using System.Collections.Generic;
using System.Windows.Forms;


using Studio.Data.Library.Device;
using Studio.Data.Library.Device.Connection;
using Studio.Data.Library.Device.Command;

using Studio.Data.Model;
using Studio.Data.Facade.Connection;
using Studio.Data.Driver;
using Studio.Data.Driver.Command;
using Studio.Data.Driver.Command.Courier;
using Studio.Data.Driver.Command.Iec103;
using Melrovex.Globalization;
using Studio.Data.Model.Configuration;
using System.Diagnostics;

namespace Studio.Data.Facade.Workers
{
    public class TestConnectionWorker : AbstractConnectionRelatedWorker
    {
        /// <summary>
        /// Create a instance of the class.
        /// </summary>
        /// <param name="onlineElement"></param>
        /// <param name="facade"></param>
        public TestConnectionWorker(IElement onlineElement, IDataFacade facade)
            : this(onlineElement, facade, true)
        {
        }

        /// <summary>
        /// Create a instance of the class.
        /// </summary>
        /// <param name="onlineElement"></param>
        /// <param name="facade"></param>
        /// <param name="closeConnectionOnDispose"></param>
        public TestConnectionWorker(IElement onlineElement, IDataFacade facade, bool closeConnectionOnDispose)
            : base(facade, closeConnectionOnDispose)
        {
            // Built from an element, the worker has no connection proxy, and its error list is
            // tied to the element instead.
            OnlineElement = onlineElement;
            ConnectionProxy = null;
            InitErrorListWrapper(onlineElement, AErrorListWrapper.ErrorListSource.Download);
        }

        /// <summary>
        /// Create an instance of the class.
        /// </summary>
        /// <param name="conn"></param>
        /// <param name="facade"></param>
        public TestConnectionWorker(IConnectionProxy conn, IDataFacade facade)
            : this(conn, facade, true)
        {
            OnlineElement = null;
        }

        /// <summary>
        /// Create an instance of the class.
        /// </summary>
        /// <param name="conn"></param>
        /// <param name="facade"></param>
        /// <param name="closeConnectionOnDispose"></param>
        public TestConnectionWorker(IConnectionProxy conn, IDataFacade facade, bool closeConnectionOnDispose)
            : base(facade, closeConnectionOnDispose)
        {
            OnlineElement = null;
            ConnectionProxy = conn;
            // The error list is tied to the connection, so GetConnectionErrorList can later report
            // messages for it.
            InitErrorListWrapper(conn, AErrorListWrapper.ErrorListSource.Download);
        }

        /// <summary>
        /// OnDoWork implementation
        /// </summary>
        /// <param name="e"></param>
        protected override void OnDoWork(DoWorkEventArgs e)
        {
            base.OnDoWork(e);

            // A cancel before the test leaves Succeeded false and touches no connection or
            // session.
            if (Canceled)
            {
                Succeeded = false;
                return;
            }
            
            // Tests the Connection and react depending on its device and the connection state.
            bool lConnOpenedBefore = false;
            // The open state is captured before TestConnection runs; it stays false when there is
            // no connection proxy. The check at the end of this method relies on it.
            if (ConnectionProxy != null)
            {
                lConnOpenedBefore = ConnectionProxy.IsConnectionOpened;
            }

            // The property read below runs only when the test succeeded; otherwise e.Result is
            // left unset.
            Succeeded = TestConnection();

            if (Succeeded)
            {
                //Device description - if target device - IEC103 and IEC103 ExtendedPlatform
                //Overwrite device version value '0'
                int protocol = ((IProtocolType)ConnectionProxy).ProtocolType;

                // Stays null for any protocol other than Courier and IEC 103, so no properties are
                // returned for those protocols.
                DataDeviceCommandControlBase lCtrl = null;

                switch(protocol)
                {
                    case  (int)ProtocolTypeEnum.Courier:
                        lCtrl = new ACourierDeviceProperties(ConnectionProxy);
                        lCtrl.Load();
                        break;
                    case (int)ProtocolTypeEnum.Iec103:
                        // The parent device decides which IEC 103 property control is used: the
                        // extended platform one when file transfer mode operations are allowed,
                        // the plain one otherwise.
                        DataDevice lDevice = ConnectionProxy.Data.
                                GetFirstParentByType<DataDevice>();
                        if (!lDevice.AllowFileTransferModeOperations)
                        {
                            lCtrl = new AIec103DeviceProperties(ConnectionProxy);
                        }
                        else
                        {
                            lCtrl = new Iec103ExtPlatformDeviceProperties(ConnectionProxy);
                        }
                        lCtrl.Load();
                        //Device type is presented by using device model e.g. "139-656".
                        //Overwrite the incorrect value for P139 at device type in fault record in order to make the switch between FTM and non-FTM...
                        //just to compare device type, that means that others are fine
                        bool isP139Incorrect = lCtrl.Properties["SoftwareVersion"].Equals("0") &&
                            lCtrl.Properties["DeviceType"].Contains("139") &&
                            lDevice.PresentedModel.Contains("139-656");
                        // Example: a read SoftwareVersion of "0" with a DeviceType containing
                        // "132", on a device whose PresentedModel contains "132-656", makes
                        // isP132Incorrect true. The version is then rewritten to "656" below.
                        bool isP132Incorrect = lCtrl.Properties["SoftwareVersion"].Equals("0") &&
                            lCtrl.Properties["DeviceType"].Contains("132") &&
                            lDevice.PresentedModel.Contains("132-656");
                        bool isP2Incorrect = isP139Incorrect || isP132Incorrect ;

                        if (isP2Incorrect)
                        {
                            Trace.WriteLine(string.Format("In order to properly identify P{0}-656 operating in FTM, software version value '0' read from the device has been overwritten with '656'.",
                                lCtrl.Properties["DeviceType"]));

                            lCtrl.Properties["SoftwareVersion"] = "656";
                        }

                        // Maps the read type and version to a device type from the data models. A
                        // null result keeps the value that was read, as the next line shows.
                        string sDeviceType = Toolbox.FindInDataModelsCorrespondingDeviceType(DataFacade, lCtrl.Properties["DeviceType"],
                            lCtrl.Properties["SoftwareVersion"]);
                              
                        lCtrl.Properties["DeviceType"] = sDeviceType ?? lCtrl.Properties["DeviceType"];
                        break;
                }

                // The properties are copied into a new dictionary so the result no longer depends
                // on the control once it is disposed. If the test was canceled after the read, no
                // result is set.
                if (lCtrl != null && !Canceled)
                {
                    //copy the command
                    Dictionary<string , string> lProperties = new Dictionary<string, string>(lCtrl.Properties);
                    e.Result = lProperties;

                    lCtrl.Dispose();
                }
            }

            // Cleanup runs only when this test opened the connection and was canceled; a
            // connection that was open beforehand is left as it was.
            if (lConnOpenedBefore == false)
            {
                if (Canceled)
                {
                    // The Ethernet, serial and modem managers are asked in that order. Only the
                    // first one holding this connection as its session ends it; the modem hangs up
                    // instead of terminating.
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

        protected override void OnRunWorkerCompleted(RunWorkerCompletedEventArgs e)
        {
            try
            {
                // These ids are set before the base completion runs in the finally block, whatever
                // happens in the message handling.
                StatusSuccessId = "ConnectionSuccess";
                StatusErrorId = "ConnectionFail";

                if (!Canceled)
                {
                    // Returns null when there is no connection proxy. A worker built from an
                    // element therefore reports no messages and skips the session cleanup.
                    string[] lMessages = GetConnectionErrorList();
                    if (lMessages != null)
                    {
                        foreach (string message in lMessages)
                        {
                            ChangeMessage(message);
                        }

                        // The active session is also ended when the operation finished in error,
                        // not only when the test result flags that a session remains.
                        if (ConnectionProxy.IsFlagSet(TestConnectionResultEnum.ACTIVE_SESSION_REMAINS) || (Status == BackgroundOperationStatus.Error))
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
            finally
            {
                base.OnRunWorkerCompleted(e);
            }
        }

        public string[] GetConnectionErrorList()
        {
            if (ConnectionProxy == null)
                return null;

            // Messages come from the driver manager for the connection's data, and which messages
            // are produced depends on whether the test succeeded.
            IDriverManager lDrivers = DataFacade.Drivers.GetManager(ConnectionProxy.Data);
            return Toolbox.GetConnectionStatusMessages(ConnectionProxy, lDrivers, Succeeded);
            
        }
    }
}
