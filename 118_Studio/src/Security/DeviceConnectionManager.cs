/*
 * Keeps the list of device proxies that are logged on in cyber security mode, filled from events
 * raised by the DeviceLogOnHandler singleton. When one of the log-on events arrives, the proxy is
 * looked up for SecurityContext.DeviceContext. It is added and flagged IsLogOn only if its model
 * matches the reported one and it is not listed yet; the password exchange status is then set to
 * Done. LogOffDevice opens the device's default connection and sends a protocol-specific log-off
 * command, and it removes the proxy only on success. MapListedDevicesAfterSystemRename and
 * ActualizeLogOnDeviceList swap listed proxies for the current proxies of the same devices, which
 * they find through the data facade.
 */
using System;
using System.Collections.Generic;
using System.Resources;
using Melrovex.Common;
using Studio.Data.Driver.Command;
using Studio.Data.Driver.Command.Courier;
using Studio.Data.Driver.Command.Iec103;
using Studio.Data.Facade;
using Studio.Data.Facade.Connection;
using Studio.Data.Library;
using Studio.Data.Library.Device;
using Studio.Data.Library.Device.Connection;
using Studio.Data.Model;
using Studio.Data.Model.Configuration;
using Studio.Data.Security;
using Studio.Infrastructure;

namespace Studio.Security
{
    /// <summary>
    /// Keeps track of the devices logged on in cyber security mode.
    /// </summary>
    public class DeviceConnectionManager : IDeviceConnectionManager
    {
        #region Attributes

        /// <summary>
        /// Shared state for every handler here; membership is tested with Contains and Equals, so
        /// the same proxy is never added twice by the log-on handlers.
        /// </summary>
        readonly List<IDeviceProxy> mLogOnDeviceList = new List<IDeviceProxy>();

        /// <summary>
        /// Set through the injected DataFacade property; the log-on handlers tolerate null, but the
        /// log-off and remapping paths dereference it directly and need injection to have happened.
        /// </summary>
        IDataFacade mDataFacade;

        [ServiceInjection(typeof (IDataFacade))]
        public IDataFacade DataFacade
        {
            get => mDataFacade;

            set => mDataFacade = value;
        }

        #endregion

        #region Properties
        /// <summary>
        /// Returns the live list itself, not a copy, so callers that add or remove entries change
        /// this manager's state.
        /// </summary>
        public List<IDeviceProxy> LogOnDeviceList =>mLogOnDeviceList;
        #endregion

        #region Constructor

        /// <summary>
        /// Handler constructor. Subscribes to the device log on events.
        /// </summary>
       public DeviceConnectionManager()
        {
            // From construction on, the instance receives all four singleton events; each event is
            // routed to its own handler below.
            DeviceLogOnHandler.Instance.OnCyberSecurityDeviceLogged += OnCyberSecurityDeviceLogged;
            DeviceLogOnHandler.Instance.OnCyberSecurityBrickIntegratedDeviceLogged += OnCyberSecurityBrickIntegratedDeviceLogged;
            DeviceLogOnHandler.Instance.OnCyberSecurityBrickIntegratedIEC103DeviceLogged += OnCyberSecurityBrickIntegratedIEC103DeviceLogged;
            DeviceLogOnHandler.Instance.OnProxiesLogOnCyberSecurityDevicesActualization += OnProxiesLogOnCyberSecurityDevicesActualization;
        }

        #endregion

        /// <summary>
        /// Occurs when a device has been logged in cyber mode.
        /// </summary>
        /// <param name="sender">The source of the event.</param>
        /// <param name="e">The EventArgs containing the logged device model number.</param>
        void OnCyberSecurityDeviceLogged(object sender, EventArgs<string> e)
        {
            // Unlike the brick handlers, this one does no marshalling and runs on whatever thread
            // raised the event.
            HandleLoggedDevice(e.Content);
        }

        public void OnCyberSecurityBrickIntegratedDeviceLogged(object sender, EventArgs<DeviceLogOnHandler.CyberSecurityLoginDetails> e)
        {
            // When called off the UI thread, the same method is re-entered on the active form's
            // thread through the synchronous Invoke; the return stops the work from running twice.
            if ( ServicesManager.Get<IApplicationController>().GetActiveForm().InvokeRequired)
            {
                ServicesManager.Get<IApplicationController>().GetActiveForm().Invoke(new EventHandler<EventArgs<DeviceLogOnHandler.CyberSecurityLoginDetails>>(OnCyberSecurityBrickIntegratedDeviceLogged), new object[] { sender, e });
                return;
            }

            HandleLoggedDevice(e.Content.ModelNumber);
        }

        public void OnCyberSecurityBrickIntegratedIEC103DeviceLogged(object sender, EventArgs<DeviceLogOnHandler.CyberSecurityLoginDetails> e)
        {
            if (ServicesManager.Get<IApplicationController>().GetActiveForm().InvokeRequired)
            {
                ServicesManager.Get<IApplicationController>().GetActiveForm().Invoke(new EventHandler<EventArgs<DeviceLogOnHandler.CyberSecurityLoginDetails>>(OnCyberSecurityBrickIntegratedIEC103DeviceLogged), new object[] { sender, e });
                return;
            }

            // IEC 103 logins report a device type and software version instead of a model number,
            // so a model string is built from them during verification.
            HandleLoggedIEC103Device(e.Content.DeviceType, e.Content.SoftwareVersion);
        }


        /// <summary>
        /// Manages a new added proxy in cyber mode 
        /// </summary>
        /// <param name="modelNumber">The logged device model number.</param>
        void HandleLoggedDevice(string modelNumber)
        {
            // Stays null when the facade is not injected or no device context is set; Verify then
            // returns false and nothing is added, but the status below is still set to Done.
            IDeviceProxy proxy = null;
            if (mDataFacade != null && SecurityContext.DeviceContext != null)
            {
                proxy = mDataFacade.Proxies[SecurityContext.DeviceContext] as IDeviceProxy;
            }

            if (Verify(modelNumber, proxy))
            {
                mLogOnDeviceList.Add(proxy);
                proxy.IsLogOn = true;
            }

            // Set whether or not verification succeeded, so the exchange is always marked finished
            // after a log-on event.
            SecurityContext.PasswordExchangeStatus = SecurityContext.ExchangeStatus.Done;
        }

        void HandleLoggedIEC103Device(string deviceType, string softwareVersion)
        {
            IDeviceProxy proxy = null;
            if (mDataFacade != null && SecurityContext.DeviceContext != null)
            {
                proxy = mDataFacade.Proxies[SecurityContext.DeviceContext] as IDeviceProxy;
            }

            if (VerifyIEC103Device(deviceType, softwareVersion, proxy))
            {
                mLogOnDeviceList.Add(proxy);
                proxy.IsLogOn = true;
            }

            SecurityContext.PasswordExchangeStatus = SecurityContext.ExchangeStatus.Done;
        }

        /// <summary>
        /// Verifies if the device corresponding with the DeviceProxy matches the model and is not yet LogOn
        /// </summary>
        /// <param name="deviceModel">The logged device model number.</param>
        /// <param name="deviceProxy">The <see cref="IDeviceProxy"/>.</param>
        /// <returns><c>true</c> if device is not logOn yet and its model matches; otherwise <c>false</c></returns>
        private bool Verify(string deviceModel, IDeviceProxy deviceProxy)
        {
            if (deviceProxy != null)
            {
                // Both sides are trimmed and compared with CompareTo, so "AB1 " and "AB1" count as
                // a match; deviceModel must not be null.
                bool verifyDeviceModel = (deviceProxy.TypedData.Model.Trim().CompareTo(deviceModel.Trim()) == 0);
                return (!mLogOnDeviceList.Contains(deviceProxy) && verifyDeviceModel);
            }
            return false;
        }

        private bool VerifyIEC103Device(string deviceType, string softwareVersion, IDeviceProxy deviceProxy)
        {
            if (deviceProxy != null)
            {
                // If the data models yield no matching type, the raw deviceType is used; the built
                // string is compared with PresentedModel rather than Model.
                var modelNumber = DeviceUtilities.ConstructIEC103DeviceModel(Toolbox.FindInDataModelsCorrespondingDeviceType(DataFacade, deviceType, softwareVersion) ?? deviceType, softwareVersion);
                bool verifyDeviceModel = (deviceProxy.TypedData.PresentedModel.Trim().CompareTo(modelNumber.Trim()) == 0);
                return (!mLogOnDeviceList.Contains(deviceProxy) && verifyDeviceModel);
            }
            return false;
        }

        /// <summary>
        /// Log off the device with the specified deviceProxy
        /// </summary>
        /// <param name="deviceProxy">The <see cref="IDeviceProxy"/>.</param>
        /// <returns><c>true</c> if success; otherwise <c>false</c></returns>
        public bool LogOffDevice(IDeviceProxy deviceProxy)
        {
            // Null when the device has no default port, the port has no default connection, or
            // that connection has no proxy; returning here leaves DeviceContext untouched.
            var connectionProxy = GetDefaultConnection(deviceProxy);

            if (connectionProxy == null)
                return false;

            DataDeviceCommandControlBase commandControl = null;

            // Set before the connection is opened and left set after the method returns, whatever
            // the outcome.
            SecurityContext.DeviceContext = deviceProxy.TypedData;

            try
            {
                // Clears cancellation and the test result left by any earlier use of the same
                // connection proxy.
                connectionProxy.ResetCancel();
                connectionProxy.TestConnectionResult = TestConnectionResultEnum.NoError;
                // The early returns inside try still run finally, so the connection is closed and
                // dependent links torn down on every path.
                bool opened = connectionProxy.Open();
                if (!opened)
                    return false;

                // Test connection
                if (!connectionProxy.Test())
                    return false;

                // Connection passed. Check association
                IAssociationHelper associationHelper = connectionProxy.AssociationHelper;
                // The association status is only recorded on the connection; the log-off command
                // is sent whatever it reports.
                if (associationHelper != null)
                    connectionProxy.TestConnectionResult = associationHelper.CheckAssociationStatus();

                // Any protocol type other than IEC 103 falls through to the Courier command
                // control.
                if (deviceProxy.TypedData.ProtocolType == (int)ProtocolTypeEnum.IEC103)
                    commandControl = new AIec103CommandControl(connectionProxy);
                else
                    commandControl = new ACourierCommandControl(connectionProxy);

                // Only a Success result removes the proxy and clears IsLogOn; any other result
                // leaves the device listed as logged on.
                if (commandControl.LogOffDevice() == CommandControlResult.Success)
                {
                    mLogOnDeviceList.Remove(deviceProxy);
                    deviceProxy.IsLogOn = false;
                    return true;
                }
                else
                    return false;
            }

            catch (Exception)
            {
                // Any exception while opening, testing or commanding becomes false, and the list
                // is left unchanged.
                return false;
            }
            finally
            {
                // Null when the method failed before a command control was created.
                if (commandControl != null)
                {
                    commandControl.Dispose();
                }
                // The connection is closed first, and the restricted Ethernet, serial and modem
                // links that depend on it are ended after that.
                connectionProxy.Close();
                RestrictedConnectionsManager.Instance.EthernetConn.TerminateDependentBy(connectionProxy);
                RestrictedConnectionsManager.Instance.SerialConn.TerminateDependentBy(connectionProxy);
                RestrictedConnectionsManager.Instance.ModemConn.HangupDependentBy(connectionProxy);
            }
        }

        /// <summary>
        /// Gets the default connection from the specified deviceProxy
        /// </summary>
        /// <param name="deviceProxy">The <see cref="IDeviceProxy"/>.</param>
        /// <returns>The <see cref="IConnectionProxy"/>.</returns>
        private IConnectionProxy GetDefaultConnection(IDeviceProxy deviceProxy)
        {
            var dataConnection = GetDataConnection(deviceProxy);

            if (dataConnection == null)
                return null;

            // GetDataConnection has already checked that the facade holds a proxy for this
            // connection before it is indexed here.
            var connection = (IConnectionProxy)DataFacade.Proxies[dataConnection];

            if (connection == null)
                return null;

            return connection;
        }

        /// <summary>
        /// Gets the data connection from the specified deviceProxy
        /// </summary>
        /// <param name="deviceProxy">The <see cref="IDeviceProxy"/>.</param>
        /// <returns>The default <see cref="DataConnection"/>.</returns>
        private DataConnection GetDataConnection(IDeviceProxy deviceProxy)
        {
            DataDevicePort defaultPort =
                   deviceProxy.TypedData.DefaultPort;

            if (defaultPort == null)
                return null;

            DataConnection defaultDataConnection = defaultPort.DefaultConnection;

            if (defaultDataConnection == null)
                return null;

            // Guards the indexer in GetDefaultConnection against a connection the facade has no
            // proxy for.
            if (!DataFacade.Proxies.Contains(defaultDataConnection))
                return null;

            return defaultDataConnection;
        }

        /// <summary>
        /// Determines if the specified device is logged on.
        /// </summary>
        /// <param name="deviceProxy">The <see cref="IDeviceProxy"/>.</param>
        /// <returns>
        ///   <c>true</c> if logged on; otherwise, <c>false</c>.
        /// </returns>
        public bool IsDeviceLogOn(IDeviceProxy deviceProxy)
        {
            // Uses Equals, the same test Contains uses when the list is filled.
            foreach(IDeviceProxy mLogOnDevice in mLogOnDeviceList)
            {
                if(mLogOnDevice.Equals(deviceProxy))
                    return true;
            }
            return false;
        }

        public bool MapListedDevicesAfterSystemRename()
        {
            // Ends true only if every listed proxy finds a replacement; with an empty list and a
            // storage proxy present the result is true.
            bool mapIsSucces = true;
            StorageProxy storageProxy = null;

            // The first StorageProxy in the facade's enumeration is the one whose devices are
            // searched.
            foreach (IElementProxy elementProxy in DataFacade.Proxies)
            {
                if (elementProxy is StorageProxy)
                {
                    storageProxy = elementProxy as StorageProxy;
                    break;
                }
            }

            if (storageProxy == null)
            {
                // Without a storage proxy nothing is remapped and the list keeps its old proxies.
                return false;
            }

            var devices = DataFacade.GetDevices(storageProxy.TypedData);


            for (int i = 0; i < LogOnDeviceList.Count; i++)
            {
                var deviceProxy = LogOnDeviceList[i];
                bool deviceIsUpdated = false;
                foreach (var device in devices)
                {
                    // A device matches on a non-empty serial plus exact Model and ModelIssue, with
                    // no trimming; if several match, the last one found wins.
                    if (!string.IsNullOrEmpty(device.Serial) && device.Serial.Equals(deviceProxy.TypedData.Serial) &&
                        device.Model.Equals(deviceProxy.TypedData.Model) &&
                        device.ModelIssue.Equals(deviceProxy.TypedData.ModelIssue))
                    {
                        try
                        {
                            // An exception from the facade indexer is swallowed, so this device
                            // simply counts as not updated unless a later match succeeds.
                            var tmpDeviceProxy =
                                DataFacade.Proxies[device] as IDeviceProxy;
                            if (tmpDeviceProxy != null)
                            {

                                // Replaced in place, so list order is kept; IsLogOn on the
                                // replacement proxy is not changed here.
                                LogOnDeviceList[i] = tmpDeviceProxy;
                                deviceIsUpdated = true;
                            }
                        }
                        catch
                        {
                        }
                    }
                }

                if (!deviceIsUpdated)
                {
                    mapIsSucces = false;
                }
            }
            return mapIsSucces;
        }

        public void OnProxiesLogOnCyberSecurityDevicesActualization(object sender, EventArgs e)
        {
            // The sender is either a device proxy or an element whose child devices are scanned.
            IElementProxy selectedProxy = sender as IElementProxy;
            ActualizeLogOnDeviceList(mLogOnDeviceList, selectedProxy);
        }

        private void ActualizeLogOnDeviceList(List<IDeviceProxy> listLoggedOnDevice, IElementProxy selectedElement)
        {
            // With nothing logged on there is nothing to remap, and selectedElement is not
            // touched.
            if (listLoggedOnDevice.Count == 0)
                return;

            DataDevice[] devices = null;

            if (selectedElement is IDeviceProxy)
            {
                // A single selected device is wrapped in a one-element array so both cases share
                // the loop below.
                devices = new DataDevice [1];
                devices.SetValue(selectedElement.Data, 0);
            }

            else
            {
                // Otherwise every DataDevice below the selected element is considered.
                devices = selectedElement.Data.GetAllChildrenByType<DataDevice>();
            }

            // A snapshot is iterated because the loop removes from and adds to mLogOnDeviceList,
            // and changing a List while enumerating it throws.
            List<IDeviceProxy> tempLoggedDevicelList = new List<IDeviceProxy>();
            foreach (IDeviceProxy deviceProxy in mLogOnDeviceList)
            {
                tempLoggedDevicelList.Add(deviceProxy);
            }

            foreach (IDeviceProxy tempDeviceProxy in tempLoggedDevicelList)
            {
                var tempLoggedDevice = tempDeviceProxy.Data as DataDevice;
                foreach (var device in devices)
                {
                    // Matching is on serial alone; for example, a listed proxy whose device has
                    // serial "123" is replaced by the proxy of a selected device with serial
                    // "123".
                    if (device.Serial == tempLoggedDevice.Serial)
                    {
                        var equivalentDeviceProxy = DataFacade.Proxies[device] as IDeviceProxy;
                        equivalentDeviceProxy.IsLogOn = true;
                        // The old proxy is removed and the new one is appended, so a remapped
                        // device moves to the end of the list and is flagged IsLogOn.
                        mLogOnDeviceList.Remove(tempDeviceProxy);
                        mLogOnDeviceList.Add(equivalentDeviceProxy);
                    }
                }
            }
        }
    }
}
