/*
 * Relays login notices about cyber-security devices to whoever subscribes to the shared instance.
 * Each Add method wraps either a model number or a device type with software version, raises the
 * matching event and discards any exception the raise throws.
 * ActualizeProxiesForLogOnCyberSecurityDevices raises its event with the given proxy as sender and
 * without that guard. CyberSecurityLoginDetails is the payload, fixed after construction, that the
 * two detail events carry.
 */
using System;
using Melrovex.Common;

namespace Studio.Data.Security
{
    public class DeviceLogOnHandler
    {
        private DeviceLogOnHandler()
        {

        }

        /// <summary>
        /// The static initializer runs once, so Instance returns the same object on every call.
        /// </summary>
        private class SingletonCreator
        {
            internal static readonly DeviceLogOnHandler Instance = new DeviceLogOnHandler();
        }

        public static DeviceLogOnHandler Instance
        {
            get { return SingletonCreator.Instance; }
        }

        public event EventHandler<EventArgs<string>> OnCyberSecurityDeviceLogged;
        public event EventHandler<EventArgs<CyberSecurityLoginDetails>> OnCyberSecurityBrickIntegratedDeviceLogged;
        /// <summary>
        /// For IEC 103
        /// </summary>
        public event EventHandler<EventArgs<CyberSecurityLoginDetails>> OnCyberSecurityBrickIntegratedIEC103DeviceLogged;
        public event EventHandler OnProxiesLogOnCyberSecurityDevicesActualization;

        public void AddLogOnCyberSecurityDevice(string modelNumber)
        {
            try
            {
                // Skips the raise when nobody subscribes. Any exception from a handler is caught
                // and discarded, so handlers after the failing one do not run and the caller is
                // not told.
                if (OnCyberSecurityDeviceLogged != null)
                {
                    OnCyberSecurityDeviceLogged(this, new EventArgs<string>(modelNumber));
                }
            }
            catch (Exception)
            {
            }
        }
        public void AddLogOnCyberSecurityBrickIntegratedDevice(string modelNumber)
        {
            try
            {
                // With no subscriber, invoking the null event throws NullReferenceException, which
                // the catch discards, so the call does nothing. Username and Role stay null
                // because only the model number is set.
                OnCyberSecurityBrickIntegratedDeviceLogged(this, new EventArgs<CyberSecurityLoginDetails>(new CyberSecurityLoginDetails(modelNumber)));
            }
            catch (Exception)
            {
            }
        }
        /// <summary>
        /// For IEC 103
        /// </summary>
        public void AddLogOnCyberSecurityBrickIntegratedIEC103Device(string deviceType, string softwareVersion)
        {
            try
            {
                // Only DeviceType and SoftwareVersion are filled. The catch turns both a missing
                // subscriber and a failing handler into a silent no-op.
                OnCyberSecurityBrickIntegratedIEC103DeviceLogged(this, new EventArgs<CyberSecurityLoginDetails>(new CyberSecurityLoginDetails(deviceType, softwareVersion)));
            }
            catch (Exception)
            {
            }
        }

        /// <summary>
        /// Demander à l'election actif de réactualiser ses proxys des équipements loggés en cyber 
        /// </summary>
        public void ActualizeProxiesForLogOnCyberSecurityDevices(object elementProxy)
        {
            if (OnProxiesLogOnCyberSecurityDevicesActualization != null)
            {
                // The proxy, not this handler, is passed as sender and the EventArgs is null, so
                // handlers must take the proxy from sender. Handler exceptions reach the caller,
                // since no catch surrounds this raise.
                OnProxiesLogOnCyberSecurityDevicesActualization(elementProxy, null);
            }
        }

        /// <summary>
        /// Properties have private setters and are set only by the constructors, and each
        /// constructor leaves the properties it does not take as null. For example, the
        /// model-number constructor leaves Username, Role, DeviceType and SoftwareVersion null.
        /// </summary>
        public class CyberSecurityLoginDetails
        {
            public CyberSecurityLoginDetails(string username, string role, string modelNumber)
            {
                this.Username = username;
                this.Role = role;
                this.ModelNumber = modelNumber;
            }
            public CyberSecurityLoginDetails(string modelNumber)
            {
                this.ModelNumber = modelNumber;
            }
            public CyberSecurityLoginDetails(string username, string role, string deviceType, string softwareVersion)
            {
                this.Username = username;
                this.Role = role;
                this.DeviceType = deviceType;
                this.SoftwareVersion = softwareVersion;
            }
            public CyberSecurityLoginDetails(string deviceType, string softwareVersion)
            {
                this.DeviceType = deviceType;
                this.SoftwareVersion = softwareVersion;
            }
            public string Username { get; private set; }
            public string Role { get; private set;}
            public string ModelNumber { get; private set; }

            public string DeviceType { get; private set; }
            public string SoftwareVersion { get; private set; }
        }
    }
}
