/*
 * Drives an Ethernet connection to a device through two native libraries, a Courier one and a DNP
 * one, which take their settings as named global parameters. Setup pushes the same connection
 * settings into both libraries: front port, password, addresses, timing, modem/Ethernet choice,
 * IP, bay, bus and port. Open runs the base check, Setup and a connect request, and registers the
 * proxy with RestrictedConnections when the library reports a secure link. Test and IsReadOnly
 * open a connection themselves when none is open and close it again afterwards. Close leaves a
 * secure connection open, so only Terminate, which also unregisters the proxy, forces it shut
 * through CloseConnection.
 */
using System;
using System.Diagnostics;
using System.Linq;
using Studio.Data.Library;
using System.Runtime.InteropServices;
using Studio.Data.Library.Device.Connection;
using Studio.Data.Model;
using Studio.Data.Model.Configuration;
using Studio.Data.Model.Configuration.Connection;
using Studio.Data.Library.Device;
namespace Studio.Data.Driver.Courier {
    public class CourierEthernetConnectionProxy : EthernetConnectionProxy {

        private string m_strPassword;

        #region Public Setup methods

        /// <summary>
        /// Returns true at once when nothing is open. A nonzero result from the disconnect request
        /// returns false and leaves mIsConnectionOpened set. Otherwise it clears the flag and
        /// returns the base Close result. Unlike the public Close, it does not check
        /// IsSecureConnection.
        /// </summary>
        private bool CloseConnection() {
            // set use secure communication to false before close the connection
            // so in case of exception, setup parameters are not corrupted when opening unsecured connection
            SetGlobalParamDNP("UseSecureComm", "0");

            if (!IsConnectionOpened) {
                return true;
            }
            
            if (ACourierFileDll.CourierRequestDisconnect() != 0) {
                return false;
            }

            mIsConnectionOpened = false;

            return base.Close();
        }

        /// <summary>
        /// Both strings are copied into unmanaged UTF-16 memory, passed as pointers to
        /// CFWSetGlobalOnline, then freed. The method returns 0 when the native call returns 0, and
        /// -1 for any other native result after logging the code and the library's last error text.
        /// </summary>
        protected int SetGlobalParamCourier(string strName, string strValue) {

            unsafe {
                char* pName = (char*)Marshal.StringToCoTaskMemUni(strName).ToPointer();
                char* pValue = (char*)Marshal.StringToCoTaskMemUni(strValue).ToPointer();

                int iValue = ACourierFileDll.CFWSetGlobalOnline(pName, pValue);

                Marshal.FreeCoTaskMem(new IntPtr(pName));
                Marshal.FreeCoTaskMem(new IntPtr(pValue));

                // Only the parameter named exactly "Password" is masked in the log; every other
                // value is written out as given.
                string strLogValue = (strName == "Password") ? "****" : strValue;
                Debug.WriteLine("CourierEthernetConnectionProxy::Setup::SET: \'" + strName + "\' = " + strLogValue);

                if (iValue != 0) {
                    int iError = iValue;

                    Debug.WriteLine("CourierEthernetConnectionProxy::SetParam(): CFWSetGlobalOnline() failed. Error: " + iError.ToString());
                    Debug.WriteLine(new string(ACourierFileDll.CFWGetLastError()));

                    return -1;
                }
            }

            return 0;
        }

        /// <summary>
        /// The DNP library takes ANSI strings, and a null name or value is passed as a null
        /// pointer. The native result is returned unchanged. If the call throws, the exception is
        /// logged and swallowed and -1 is returned. The finally block frees both buffers; a null
        /// pointer becomes IntPtr.Zero, which FreeCoTaskMem ignores.
        /// </summary>
        protected int SetGlobalParamDNP(string attr, string value) {
            unsafe {
                int iValue = -1;
                int iErrValue = -1;

                sbyte* pByteAttr = null;

                if (attr == null)
                    pByteAttr = null;
                else
                    pByteAttr = (sbyte*)Marshal.StringToCoTaskMemAnsi(attr).ToPointer();

                sbyte* pByteValue;
                if (value == null)
                    pByteValue = null;
                else
                    pByteValue = (sbyte*)Marshal.StringToCoTaskMemAnsi(value).ToPointer();

                try {
                    iValue = ACourierDNPDll.CourierDnpSetGlobalOnline(pByteAttr, pByteValue);
                    iErrValue = (int)iValue;
                }
                catch (Exception ex) {

                    System.Diagnostics.Debug.WriteLine(ex.ToString(), "Error");

                }
                finally {
                    Marshal.FreeCoTaskMem(new IntPtr(pByteAttr));
                    Marshal.FreeCoTaskMem(new IntPtr(pByteValue));
                }
             
                return iErrValue;
            }
        }

        /// <summary>
        /// Sets the parameters in a fixed order and stops at the first failure, returning a code
        /// that names the step. The codes are -100 front port, -5 password, -6 relay address, -7
        /// busy count, -8 busy holdoff, -9 global transmit, -11 reset response, -12 response, -13
        /// transmit, -14 try count, -15 modem, -16 Ethernet, -17 IP, -18 bay, -19 bus and -20 fixed
        /// port. It returns 0 when every step succeeds.
        /// </summary>
        protected int SetupParamsCourier() {
            {
                string strValue;
                // Specify attributes and values
                if (!IsPortFront)
                {
                    strValue = "0";
                }
                else
                {
                    strValue = "1";
                }

                if (this.SetGlobalParamCourier("IsFrontPort", strValue) != 0)
                {
                    return (-100);
                }
            }
            // The constructor fills an empty password, so this normally sends a non-empty value.
            if (this.SetGlobalParamCourier("Password", TypedData.Password) != 0) {
                return (-5);
            }
            {
                int iValue = this.TypedData.DeviceAddress;
                if (this.SetGlobalParamCourier("RelayAddress", iValue.ToString()) != 0) {
                    return (-6);
                }
            }
            {
                int iValue = this.TypedData.BusyCount;
                if (this.SetGlobalParamCourier("BusyCount", iValue.ToString()) != 0) {
                    return (-7);
                }
            }
            {
                int iValue = this.TypedData.BusyHoldoff;
                if (this.SetGlobalParamCourier("BusyHoldoff", iValue.ToString()) != 0) {
                    return (-8);
                }
            }
            {
                int iValue = this.TypedData.GlobalTransmit;
                if (this.SetGlobalParamCourier("GlobalTransmitTime", iValue.ToString()) != 0) {
                    return (-9);
                }
            }
            {
                int iValue = this.TypedData.ResetResponse;
                if (this.SetGlobalParamCourier("ResetResponseTime", iValue.ToString()) != 0) {
                    return (-11);
                }
            }
            {
                int iValue = this.TypedData.Response;
                if (this.SetGlobalParamCourier("ResponseTime", iValue.ToString()) != 0) {
                    return (-12);
                }
            }
            {
                int iValue = this.TypedData.TransmitDelay;
                if (this.SetGlobalParamCourier("TransmitTime", iValue.ToString()) != 0) {
                    return (-13);
                }
            }
            {
                int iValue = this.TypedData.TryCount;
                if (this.SetGlobalParamCourier("TryCount", iValue.ToString()) != 0) {
                    return (-14);
                }
            }
            if (this.SetGlobalParamCourier("UseModem", "0") != 0) {
                return (-15);
            }
            if (this.SetGlobalParamCourier("UseEthernet", "1") != 0) {
                return (-16);
            }
            if (this.SetGlobalParamCourier("IPAddress", this.TypedData.EthernetAddress) != 0) {
                return (-17);
            }

            {
                string strValue;
                if (TypedData.DeviceAttachedToBay) {
                    strValue = "1";
                }
                else {
                    strValue = "0";
                }
                if (this.SetGlobalParamCourier("BayUnitUsed", strValue) != 0) {
                    return (-18);
                }
            }
            {
                int iValue = this.TypedData.Bus;
                if (this.SetGlobalParamCourier("BusAddress", iValue.ToString()) != 0) {
                    return (-19);
                }
            }
            {
                int iValue = this.TypedData.EthernetPort;
                if (this.SetGlobalParamCourier("FixedPortNumber", iValue.ToString()) != 0) {
                    return (-20);
                }
            }

            return 0;
        }

        /// <summary>
        /// Repeats the Courier sequence against the DNP library with the same error codes. It adds
        /// LineAddress (-1) right after the front-port step, and both LineAddress and RelayAddress
        /// take DeviceAddress. Because SetGlobalParamDNP returns -1 when the native call throws, an
        /// exception also counts as failure here.
        /// </summary>
        protected int SetupParamsDNP() {
            {
                string strValue;
                //Specify attributes and values
                if (!IsPortFront)
                {
                    strValue = "0";
                }
                else
                {
                    strValue = "1";
                }
                if (this.SetGlobalParamDNP("IsFrontPort", strValue) != 0)
                {
                    return (-100);
                }
            }
            {
                int iValue = this.TypedData.DeviceAddress;
                if (this.SetGlobalParamDNP("LineAddress", iValue.ToString()) != 0) {
                    return (-1);
                }
            }
            if (this.SetGlobalParamDNP("Password", this.TypedData.Password) != 0) {
                return (-5);
            }
            {
                int iValue = this.TypedData.DeviceAddress;
                if (this.SetGlobalParamDNP("RelayAddress", iValue.ToString()) != 0) {
                    return (-6);
                }
            }

            {
                int iValue = this.TypedData.BusyCount;
                if (this.SetGlobalParamDNP("BusyCount", iValue.ToString()) != 0) {
                    return (-7);
                }
            }
            {
                int iValue = this.TypedData.BusyHoldoff;
                if (this.SetGlobalParamDNP("BusyHoldoff", iValue.ToString()) != 0) {
                    return (-8);
                }
            }
            {
                int iValue = this.TypedData.GlobalTransmit;
                if (this.SetGlobalParamDNP("GlobalTransmitTime", iValue.ToString()) != 0) {
                    return (-9);
                }
            }
            {
                int iValue = this.TypedData.ResetResponse;
                if (this.SetGlobalParamDNP("ResetResponseTime", iValue.ToString()) != 0) {
                    return (-11);
                }
            }
            {
                int iValue = this.TypedData.Response;
                if (this.SetGlobalParamDNP("ResponseTime", iValue.ToString()) != 0) {
                    return (-12);
                }
            }
            {
                int iValue = this.TypedData.TransmitDelay;
                if (this.SetGlobalParamDNP("TransmitTime", iValue.ToString()) != 0) {
                    return (-13);
                }
            }
            {
                int iValue = this.TypedData.TryCount;
                if (this.SetGlobalParamDNP("TryCount", iValue.ToString()) != 0) {
                    return (-14);
                }
            }
            if (this.SetGlobalParamDNP("UseModem", "0") != 0) {
                return (-15);
            }
            if (this.SetGlobalParamDNP("UseEthernet", "1") != 0) {
                return (-16);
            }
            if (this.SetGlobalParamDNP("IPAddress", this.TypedData.EthernetAddress) != 0) {
                return (-17);
            }

            {
                string strValue;
                if (TypedData.DeviceAttachedToBay) {
                    strValue = "1";
                }
                else {
                    strValue = "0";
                }
                if (this.SetGlobalParamDNP("BayUnitUsed", strValue) != 0) {
                    return (-18);
                }
            }
            {
                int iValue = this.TypedData.Bus;
                if (this.SetGlobalParamDNP("BusAddress", iValue.ToString()) != 0) {
                    return (-19);
                }
            }

            {
                int iValue = this.TypedData.EthernetPort;
                if (this.SetGlobalParamDNP("FixedPortNumber", iValue.ToString()) != 0) {
                    return (-20);
                }
            }

            return 0;
        }

        #endregion

        /// <summary>
        /// The default password is written into the element's own data, not only into this proxy,
        /// so it stays on the model object afterwards.
        /// </summary>
        public CourierEthernetConnectionProxy(DataEthernetConnection element)
            : base(element) {
                //Set default password if not specified
                if(string.IsNullOrEmpty(this.TypedData.Password))
                {
                    this.TypedData.Password = "AAAA";
                }
            this.AssociationHelper = new CourierAssociationHelper(this);
        }

        public override int ProtocolType {
            get {
                return 1;
            }
        }

        #region Public Methods
        /// <summary>
        /// Returns false if cancelled, if Setup or Open fails, or if reading the online info fails.
        /// It returns true once the online info is read. A connection this call opened is closed
        /// before returning on most paths.
        /// </summary>
        public override unsafe bool Test() {

            bool bRes = true;
            if (Canceled) {
                System.Diagnostics.Debug.WriteLine("CourierSerialConnectionProxy::Test(): Operation cancelled;");
                return false;
            }

            // The prior state is kept so that every exit can close only a connection this call
            // opened itself.
            bool isConnectionOpened = IsConnectionOpened;

            if (!isConnectionOpened) {
                if (Setup() != 0) {
                    System.Diagnostics.Debug.WriteLine("CourierSerialConnectionProxy::Test(): Setup() failed;");
                    return false;
                }

                // bRes is true, so this branch runs whenever Open() returns false.
                if (Open() != bRes) {
                    System.Diagnostics.Debug.WriteLine("CourierSerialConnectionProxy::Test(): Open() failed;");
                    return false;
                }
            }

            // The result flags are cleared before ConnectionSuccessful is added, so flags from an
            // earlier test do not carry over.
            this.mTestConnectionResult = 0;

            if (!IsConnectionOpened) {
                if (!isConnectionOpened) {
                    Close();
                }
                return false;
            }

            this.mTestConnectionResult |= TestConnectionResultEnum.ConnectionSuccessful;

            int iValue = -1;

            try {

                if (Canceled) {
                    if (!isConnectionOpened) {
                        Close();
                    }
                    return false;
                }

                // The secure-comm flag in the DNP library is reset before reading, the same way
                // Open resets it before connecting.
                SetGlobalParamDNP("UseSecureComm", "0");
                
                iValue = ACourierFileDll.CFWReadOnlineInfo();
            }
            catch (Exception ex) {
                // On an exception the connection is closed through CloseConnection even if it was
                // open before the call, and the secure check in Close is bypassed.
                CloseConnection();
                Debug.WriteLine("CourierSerialConnectionProxy::TestConnection(): CFWReadOnlineInfo() failed. Exception occured.");
                Debug.WriteLine(ex.Message);
                return false;
            }

            // For any nonzero result, a connection opened by this call is closed first. A result
            // of -111 additionally calls Cancel().
            if (iValue != 0) {

                if (!isConnectionOpened) {
                    Close();
                }

                if (iValue == -111) {
                    Cancel();
                }

                Debug.WriteLine("CourierSerialConnectionProxy::TestConnection(): ACourierFileDll::CFWReadOnlineInfo() failed.");
                Debug.WriteLine(new string(ACourierFileDll.CFWGetLastError()));
                return false;
            }

            // When the library reports a secure link, the flag is set and the proxy is registered.
            // Because Close() keeps secure connections open, the restoring Close() below leaves
            // such a link open until Terminate() runs.
            if (ACourierFileDll.CourierCheckIfLastPortOpenedUsingSecureComm())
            {
                Debug.WriteLine("CourierEthernetConnectionProxy::Test() secure connection established");
                this.IsSecureConnection = true;
                SetGlobalParamDNP("UseSecureComm", "1");
                // Add current connection to the list of active connections
                RestrictedConnections.Instance.AddNewActiveEthernetConnection(this);
            }

            // return to original connection status
            if (!isConnectionOpened) {
                Close();
            }

            return (true);
        }

        /// <summary>
        /// Follows the same open-and-restore pattern as Test. It returns true only when
        /// CFWGetReadOnlyMode returns nonzero. Every failure path returns false, so false does not
        /// tell a failure apart from a writable connection.
        /// </summary>
        public override bool IsReadOnly() {

            bool bRes = true;
            if (Canceled) {
                System.Diagnostics.Debug.WriteLine("CourierEthernetConnectionProxy::IsReadOnly(): Operation canceled");
                return false;
            }

            bool isConnectionOpened = IsConnectionOpened;

            if (!isConnectionOpened) {
                if (Setup() != 0) {
                    System.Diagnostics.Debug.WriteLine("CourierEthernetConnectionProxy::IsReadOnly(): Setup() failed");
                    return false;
                }

                if (Open() != bRes) {
                    System.Diagnostics.Debug.WriteLine("CourierEthernetConnectionProxy::IsReadOnly(): Open() failed");
                    return false;
                }
            }

            if (!IsConnectionOpened) {
                if (!isConnectionOpened) {
                    Close();
                }
                return false;
            }

            bool bReadOnlyUser = false;
            try {

                int iValue = 0;
                iValue = ACourierFileDll.CFWGetReadOnlyMode() == 0 ? 0 : 1;
                bReadOnlyUser = (iValue != 0);

                // The library's error list is cleared after the query, still inside the try, so an
                // exception here also takes the catch path.
                ACourierFileDll.CourierErrorListClear();
            }
            catch (Exception ex) {
                if (!isConnectionOpened) {
                    Close();
                }

                Debug.WriteLine("CourierEthernetConnectionProxy::IsReadOnly(): CFWGetReadOnlyMode() failed");
                Debug.WriteLine(ex.Message);
                return false;
            }

            if (!isConnectionOpened) {
                Close();
            }

            return (bReadOnlyUser);
        }

        /// <summary>
        /// Both setup passes always run, even when the first fails, and their codes are combined as
        /// Courier*8 + DNP. For example, Courier -5 with DNP 0 gives -40, and Courier 0 with DNP -1
        /// gives -1. Since both codes are zero or negative, the sum is zero only when both
        /// succeeded.
        /// </summary>
        public override int Setup() {
            return ((SetupParamsCourier() * 8) + (SetupParamsDNP()));
        }
        
        /// <summary>
        /// Returns true immediately if already open. The base-class Test must pass before any setup
        /// runs. The result of Setup() is ignored here, so a failed parameter push does not by
        /// itself stop the connect request. Only a zero result from CourierRequestConnect marks the
        /// connection open.
        /// </summary>
        public override bool Open() {
            if(IsConnectionOpened) {
                return true;
            }
            
            if (!base.Test()) {
                return false;
            }

            Setup();
            // reset use secure communication
            SetGlobalParamDNP("UseSecureComm", "0");

            if (ACourierFileDll.CourierRequestConnect() == 0) {
                mIsConnectionOpened = true;

                if (ACourierFileDll.CourierCheckIfLastPortOpenedUsingSecureComm())
                {
                    Debug.WriteLine("CourierEthernetConnectionProxy::Open() secure connection established");
                    this.IsSecureConnection = true;
                    SetGlobalParamDNP("UseSecureComm", "1");
                    // Add current connection to the list of active connections
                    RestrictedConnections.Instance.AddNewActiveEthernetConnection(this);
                }

                return (true);
            }
            this.mIsConnectionOpened = false;
            return (false);
        }

        /// <summary>
        /// Performs no reconnect and reports success unconditionally.
        /// </summary>
        public override bool Reopen() {
            return true;
        }

        public override bool Close() {
            
            //If connection is currently secured then don't close it rather wait for Terminate() to be called
            if(this.IsSecureConnection)
            {
                return true;
            }
            return CloseConnection();
        }

        /// <summary>
        /// The proxy is removed from the registry only when it is the currently active Ethernet
        /// connection. CloseConnection then runs in either case and, unlike Close, ignores the
        /// secure flag.
        /// </summary>
        public override bool Terminate() {
            if (this.Equals(RestrictedConnections.Instance.GetActiveEthernetConnection()))
            {
                Debug.WriteLine("CourierEthernetConnectionProxy::Terminate(), connection is removed from active connection list");
                RestrictedConnections.Instance.RemoveActiveEthernetConnection(this);
            }
            else
            {
                Debug.WriteLine("CourierEthernetConnectionProxy::Terminate(), connection is not the active one");
            }
            return CloseConnection();
        }
        #endregion
    }
}
