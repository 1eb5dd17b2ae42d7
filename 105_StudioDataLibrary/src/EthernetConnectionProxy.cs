/*
 * Abstract proxy for an Ethernet connection. It tests whether the configured address is reachable
 * by ICMP ping, and shows the relay address, IP address and port, bay attachment, bus address,
 * transmit delay and TLS flag as localized, read-only property-grid values. Test first checks the
 * cancel flag of GenericConnectionProxy and then a per-user registry switch before it pings. Close
 * defers to the base class, which records the last connection parameters on the parent device.
 */
using System;
using System.Text;
using Studio.Data.Model.Configuration.Connection;
using System.Net.NetworkInformation;
using Melrovex.Globalization;
using System.ComponentModel;
using Melrovex.Registry;

namespace Studio.Data.Library
{
    public abstract class EthernetConnectionProxy : GenericConnectionProxy<DataEthernetConnection>
    {
        /// <summary>
        /// Ping timeout in milliseconds; a host that does not answer within one second counts as
        /// unreachable.
        /// </summary>
        private const int PingTimeout = 1000;
        #region Public methods

        protected EthernetConnectionProxy(DataEthernetConnection element)
            : base(element) 
        {

        }

        #endregion Public methods

        /// <summary>
        /// Gets the element type name.
        /// </summary>
        public override string TypeName
        {
            get { return LanguageResources.GetString("EthernetConnection"); }
        }
        #region GenericConnectionProxy<DataEthernetConnection> Members

        /// <summary>
        /// Returns false at once when canceled. Otherwise it reads the per-user "PingEnabled"
        /// value. Only a value that parses as false, such as "False" or "false", skips the ping and
        /// reports success. A missing, empty or unparsable value such as "no" leads to a ping.
        /// Success needs a reply with IPStatus.Success; a timeout, any other status or any
        /// exception gives false. The finally block disposes the Ping on every path, including the
        /// early return.
        /// </summary>
        public override bool Test()
        {
            if (Canceled)
                return false;

            Ping pingSender = null;

            try
            {
                string pingEnabled = AppRegistry.GetCurrentUserValueAsString("PingEnabled");
                if (!String.IsNullOrEmpty(pingEnabled))
                {
                    bool pingEnabledRes;
                    if (Boolean.TryParse(pingEnabled, out pingEnabledRes))
                    {
                        if (!pingEnabledRes)
                        {
                            // If the PingEnabled flag is false then return true since we don't know the result of the ethernet test.
                            return true;
                        }
                    }
                }
                

                pingSender = new Ping();
                PingReply reply = pingSender.Send(TypedData.EthernetAddress, PingTimeout);

                if (reply != null && reply.Status == IPStatus.Success)
                {
                    return true;
                }
            }
            catch (Exception)
            {
                
            }
            finally
            {
                if (pingSender != null)
                {
                    pingSender.Dispose(); 
                }
                
            }
            return false;
        }

        /// <summary>
        /// Only delegates; the base version saves the last connection parameters, clears the opened
        /// flag and resets the security device context.
        /// </summary>
        public override bool Close()
        {
            return base.Close();
        }

        /// <summary>
        /// Default hook that reports success and does nothing; subclasses may override it.
        /// </summary>
        public virtual bool Terminate()
        {
            return true;
        }

        #endregion

        #region Properties in property grid

        [GlobalizedCategory("GeneralInformation"), GlobalizedDisplayName("RelayAddress"), GlobalizedDescription("RelayAddress")]
        public String SCRelayAddress
        {
            get { return TypedData.DeviceAddress.ToString(); }
        }

        [GlobalizedCategory("GeneralInformation"), GlobalizedDisplayName("DeviceIPAddress"), GlobalizedDescription("DeviceIPAddress")]
        public String SCRelayIpAddress
        {
            get
            {
                // Shows "address:port" only when a fixed incoming port is set; for example, a port
                // of 502 gives the address followed by ":502". Otherwise it shows just the
                // address.
                if (TypedData.UseFixedIncomingPort == true)
                    return String.Format("{0}:{1}", TypedData.EthernetAddress, TypedData.EthernetPort);
                else
                    return TypedData.EthernetAddress;
            }
        }

        [GlobalizedCategory("GeneralInformation"), GlobalizedDisplayName("DeviceIsAttachedToABayUnit"), GlobalizedDescription("DeviceIsAttachedToABayUnit")]
        public String SCDeviceIsAttachedToABayUnit
        {
            get { return LanguageResources.GetString(TypedData.DeviceAttachedToBay ? "Yes" : "No"); }
        }

        [GlobalizedCategory("GeneralInformation"), GlobalizedDisplayName("BusAddress"), GlobalizedDescription("BusAddress")]
        public String SCBayUnit
        {
            get { return TypedData.Bus.ToString(); }
        }

        [GlobalizedCategory("GeneralInformation"), GlobalizedDisplayName("Transmit&Delay"), GlobalizedDescription("Transmit&Delay")]
        public String SCTransmitionDelay
        {
            get { return TypedData.TransmitDelay.ToString(); }
        }

        /// <summary>
        /// Set only by subclasses through the protected setter; IsTLS shows it as a localized
        /// Yes/No.
        /// </summary>
        [Browsable(false)]
        public Boolean IsSecureConnection
        {
            get;
            protected set;
        }

        [GlobalizedCategory("GeneralInformation"), GlobalizedDisplayName("PropertiesTLS"), GlobalizedDescription("PropertiesTLS")]
        public String IsTLS
        {
            get { return LanguageResources.GetString(IsSecureConnection ? "Yes" : "No"); }
        }

        #endregion Properties in property grid
    }

}
