/*
 * Drives an IEC 103 session over Ethernet through the AIec103FileDll wrapper's SetGlobal calls.
 * Open first checks for cancellation and an already-open connection. It then runs base Test,
 * pushes relay address, response time, port, IP address and bay address through SetParam, and
 * switches to Ethernet mode. Finally it calls Iec103OpenConnection and marks the proxy open. Close
 * only logs and returns true. Terminate removes the proxy from the RestrictedConnections registry
 * when it is the active one, clears the established flag and closes the library connection through
 * CloseConnection. IsConnectionOpened reads both flags, so a terminated proxy reports closed.
 */
using System;
using System.Linq;
using System.Runtime.InteropServices;
using Studio.Data.Model.Configuration.Connection;
using Studio.Data.Library;
using System.Diagnostics;
using System.Windows.Forms;
using Studio.Infrastructure;
using Studio.Data.Library.Device.Connection;
using Studio.Logger;
using Studio.MsgBox;
using Studio.Globalization;
using Studio.Data.Driver.IEC103DllWrapper;
using Studio.Data.Driver.IEC103DllWrapper.File;

namespace Studio.Data.Driver.Iec103
{
    public class Iec103EthernetConnectionProxy : EthernetConnectionProxy
    {
        #region member vars...
        string m_strPassword;
        /// <summary>
        /// Set true only by a successful Open and set false by Terminate. IsConnectionOpened reads
        /// it.
        /// </summary>
        private bool mIsConnectionEstablished;

        #endregion member vars...

        #region Member Methods
        [return: global::System.Runtime.InteropServices.MarshalAsAttribute(global::System.Runtime.InteropServices.UnmanagedType.U1)]
        private bool CloseConnection()
        {
            int error = -1;
            try
            {
                error = AIec103FileDll.Iec103CloseConnection();
            }
            catch (Exception ex)
            {
                Debug.WriteLine("Iec103EthernetConnectionProxy::Iec103CloseConnection() failed. Exception occured.");
                Debug.WriteLine(ex.Message);
                return false;
            }

            if (0 != error)
            {
                Debug.WriteLine("Iec103EthernetConnectionProxy::Iec103CloseConnection() failed, error: " + error);

                return false;
            }

            Debug.WriteLine("Iec103EthernetConnectionProxy::Iec103CloseConnection().");

            mIsConnectionOpened = false;

            return base.Close();
        }

        /// <summary>
        /// Dispatches on an exact, case-sensitive name match. Convert.ToInt32 throws on non-numeric
        /// text, which is why Setup passes integers converted with ToString. An unknown name is
        /// logged and returns 0, which callers treat as success.
        /// </summary>
        protected unsafe int SetParam(string strName, string strValue)
        {
            int error = 0;
            
            Debug.Write(" Iec103EthernetConnectionProxy: Setup param.: '" + strName);
            Debug.WriteLine("'" + "\t setting to: " + strValue);

            if (0 == strName.CompareTo("ResponseTime"))
            {
                error = AIec103FileDll.Iec103SetGlobalResponseTime((uint)Convert.ToInt32(strValue));
            }
            else if (0 == strName.CompareTo("RelayAddress"))
            {
                int nRelayAddress = Convert.ToInt32(strValue);

                // The same number is applied as both the device address and the station address.
                // Only the result of the station call is checked.
                AIec103FileDll.Iec103SetGlobalDeviceAddress((uint)nRelayAddress);

                error = AIec103FileDll.Iec103SetGlobalStationAddress((uint)nRelayAddress);
            }
            else if (0 == strName.CompareTo("BayAddress"))
            {
                error = AIec103FileDll.Iec103SetGlobalIEDAddress((uint)Convert.ToInt32(strValue));
            }
            else if (0 == strName.CompareTo("IPPort"))
            {
                error = AIec103FileDll.Iec103SetGlobalIEDPort((uint)Convert.ToInt32(strValue));
            }
            else if (0 == strName.CompareTo("IPAddress"))
            {
                // A null value is passed through as a null pointer. Otherwise an ANSI copy is
                // passed, and that copy is freed once the library call returns.
                sbyte* pStrIPAddress = null;
                if (null != strValue)
                {
                    pStrIPAddress = Module1.ToAnsiString(strValue);
                }

                error = AIec103FileDll.Iec103SetGlobalIPAddress(pStrIPAddress);

                Module1.FreeAnsiString(pStrIPAddress);
            }
            else if (0 == strName.CompareTo("KeepConnection"))
            {
                bool bKeepConnection = Convert.ToBoolean(strValue);

                error = AIec103FileDll.Iec103SetKeepConnection(bKeepConnection);
            }
            else
            {
                // unsupported parameter

                Debug.WriteLine("Iec103SerialConnectionProxy::SetParam(): Unsupported parameter name: " + strName);

                return error;
            }

            Debug.WriteLineIf(0 != error, "Iec103SerialConnectionProxy::SetParam(): error ocurred setting parameter" + " '" + strName + "' (" + strValue + ").");
            return error;
        }

        protected int SetConnectionType()
        {
            Debug.WriteLine(" Iec103EthernetConnectionProxy: Setup connection type to Ethernet");
            return AIec103FileDll.Iec103SetEthernetComm();
        }

        #endregion Member Methods

        #region Feature access methods...
        public Iec103EthernetConnectionProxy(DataEthernetConnection element) : base( element )
        {
            // Writes a default password into the stored configuration when it is empty, so
            // constructing a proxy can change that data.
            if (string.IsNullOrEmpty(TypedData.Password)) TypedData.Password = "AAAA";
            this.AssociationHelper = new Iec103AssociationHelper(this);
        }

        public override int ProtocolType
        {
            get
            {
                // The same value as the ",3" suffix that Iec103EthernetConnectionProxyFactory
                // appends to SupportedType.
                return 3;
            }
        }

        /// <summary>
        /// Stops at the first failing step and returns its ConnectionOpenError code; 0 means every
        /// parameter and the Ethernet mode were applied. Steps before the failure stay applied in
        /// the library.
        /// </summary>
        public override int Setup()
        {
            int iRet;

            int device_addr = TypedData.DeviceAddress;
            iRet = this.SetParam("RelayAddress", device_addr.ToString());
            if (0 != iRet) return (int)ConnectionOpenError.ConnOpenSetStationAddressesFailed;

            int resp_time = TypedData.Response;
            iRet = this.SetParam("ResponseTime", resp_time.ToString());
            if (0 != iRet) return (int)ConnectionOpenError.ConnOpenSetResponseTimeFailed;

            // Setup ethernet connection port
            int ip_port = TypedData.EthernetPort;

            iRet = this.SetParam("IPPort", ip_port.ToString());
            if (0 != iRet) return (int)ConnectionOpenError.ConnOpenSetIPPortFailed;

            string ip_address = TypedData.EthernetAddress;
            iRet = this.SetParam("IPAddress", ip_address);
            if (0 != iRet) return (int)ConnectionOpenError.ConnOpenSetIPAddressFailed;

            int bid = TypedData.Bus;
            iRet = this.SetParam("BayAddress", bid.ToString());
            // A bay address failure is reported as ConnOpenSetRelayAddressFailed.
            if (0 != iRet) return (int)ConnectionOpenError.ConnOpenSetRelayAddressFailed;

            // Set connection type to Ethernet
            iRet = this.SetConnectionType();
            if (0 != iRet) return (int)ConnectionOpenError.ConnOpenSetCommTypeFailed;

            return 0;
        }

        [return: global::System.Runtime.InteropServices.MarshalAsAttribute(global::System.Runtime.InteropServices.UnmanagedType.U1)]
        public override bool Open()
        {
            // The two cancellation checks bracket Setup, so a cancel during parameter setup still
            // stops the open before the library connection is attempted.
            int error = -1;

            if (Canceled) return false;

            if (IsConnectionOpened) return true;

            // Connection must be tested befor an open to check old connection
            if (!(base.Test())) return false;

            // Any non-zero Setup code is reduced to false here; the specific ConnectionOpenError
            // value is not kept.
            if (0 != Setup())
            {
                return false;
            }

            if (Canceled) return false;

            try
            {
                error = AIec103FileDll.Iec103OpenConnection();
            }
            catch (Exception ex)
            {
                Debug.WriteLine("Iec103EthernetConnectionProxy::Iec103OpenConnection() failed. Exception occured.");
                Debug.WriteLine(ex.Message);
                return false;
            }

            if (0 != error)
            {
                Debug.WriteLine("Iec103EthernetConnectionProxy::Iec103OpenConnection() failed, error: " + error);
                
                return false;
            }

            // Both flags must be set. IsConnectionOpened forces the result to false while
            // mIsConnectionEstablished is false.
            mIsConnectionOpened = true;
            mIsConnectionEstablished = true;

            Debug.WriteLine("Iec103EthernetConnectionProxy::Iec103OpenConnection().");

            return true;
        }

        [return: global::System.Runtime.InteropServices.MarshalAsAttribute(global::System.Runtime.InteropServices.UnmanagedType.U1)]
        public override bool Reopen()
        {
            // There is no separate reopen path, so an already-open proxy returns true without
            // reconnecting.
            return this.Open();
        }

        [return: global::System.Runtime.InteropServices.MarshalAsAttribute(global::System.Runtime.InteropServices.UnmanagedType.U1)]
        public override bool Close()
        {
            Debug.WriteLine("Iec103EthernetConnectionProxy::Close() use Terminate() to close Iec103 ethernet connection");
            return true;
        }

        [return: global::System.Runtime.InteropServices.MarshalAsAttribute(global::System.Runtime.InteropServices.UnmanagedType.U1)]
        public override bool Terminate()
        {
            // Only the registry's active Ethernet connection is removed. The library connection is
            // closed in either branch.
            if (this.Equals(RestrictedConnections.Instance.GetActiveEthernetConnection()))
            {
                Debug.WriteLine("Iec103EthernetConnectionProxy::Terminate(), connection is removed from active connection list");
                RestrictedConnections.Instance.RemoveActiveEthernetConnection(this);
            }
            else
            {
                Debug.WriteLine("Iec103EthernetConnectionProxy::Terminate(), connection is not the active one");
            }
            
            // Cleared before closing, so IsConnectionOpened reports closed even if CloseConnection
            // fails and leaves mIsConnectionOpened true.
            mIsConnectionEstablished = false;

            return CloseConnection();
        }

        public unsafe override IntPtr GetConnectionTunnelHandle()
        {
            if (IsSecureConnection)
            {
                // A tunnel handle is fetched only for secure connections; otherwise IntPtr.Zero is
                // returned.
                return new IntPtr(AIec103FileDll.Iec103GetConnectionTunnelHandle());
            }
            
            return System.IntPtr.Zero;
        }

        public override bool IsConnectionOpened
        {
            [return: global::System.Runtime.InteropServices.MarshalAsAttribute(global::System.Runtime.InteropServices.UnmanagedType.U1)]
            get
            {
                // mIsConnectionEstablished is set true only by a successful open, so once Terminate
                // runs this reports closed until the next open.
                if (!mIsConnectionEstablished)
                {
                    mIsConnectionOpened = false;
                }
                return mIsConnectionOpened;
            }
        }
        #endregion Feature access methods...
    }
}
