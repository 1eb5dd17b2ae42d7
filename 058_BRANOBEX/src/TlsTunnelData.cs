namespace BRANOBEX
{
    /// <summary>
    /// Class used for transferring parameters, error codes and other data between 
    /// classes involved in the TLS tunnel management.
    /// </summary>
    internal class TlsTunnelData
    {
        /// <summary>
        /// Possible TLS Tunnel ErrorCodes.
        /// </summary>
        public enum TlsError : uint
        {
            TUNNEL_BASE                                 = 0x000001000, // 4096
            TUNNEL_UNABLE_TO_START_SERVER               = 0x000001001, // 4097
            TUNNEL_CANNOT_OPEN_PHYSICAL_CONNECTION      = 0x000001002, // 4098
            TUNNEL_CANNOT_OPEN_RPC_CONNECTION           = 0x000001003, // 4099
            TUNNEL_CLIENT_FAILED_TO_CONNECT             = 0x000001004, // 4100
            TUNNEL_CLIENT_ABNORMAL_TERMINATION          = 0x000001005, // 4101
            TUNNEL_RECEIVED_DATA_TIMEOUT                = 0x000001006, // 4102
            TUNNEL_RECEIVED_DATA_BUFFER_TOO_SMALL       = 0x000001007, // 4103
            TUNNEL_WRITE_FAILURE                        = 0x000001008, // 4104

            CLIENT_BASE                                 = 0x000002000, // 8192
            CLIENT_CANNOT_CREATE_PHYSICAL_CONNECTION    = 0x000002001, // 8193 
            CLIENT_CANNOT_CREATE_RPC_CONNECTION         = 0x000002002, // 8194
            CLIENT_NO_RPC_CONNECTION_TO_CLOSE           = 0x000002003, // 8195
            CLIENT_NO_PHYSICAL_CONNECTION_TO_CLOSE      = 0x000002004, // 8196
            CLIENT_RPC_WRITE_FAILURE                    = 0x000002005, // 8197

            SERVER_BASE                                 = 0x000003000, // 12288
            SERVER_CONNECT_THREAD_CREATION_FAILURE      = 0x000003001, // 12289
            SERVER_CONNECT_THREAD_NOT_STARTED           = 0x000003002, // 12290
            SERVER_CLIENT_CONNECT_EVENT_TIMEOUT         = 0x000003003, // 12291 
            SERVER_TUNNEL_STATE_CHANGE_EVENT_TIMEOUT    = 0x000003004, // 12292

            BRANOBEX_BASE                                   = 0x000004000, // 16384
            BRANOBEX_CONNECTION_RESET                       = 0x000004001, // 16385
        };

        #region Private Static Constants

        private const int SERVER_PORT           = 4422;

        #endregion Private Static Constants

        #region Properties
        /// <summary>
        /// Station number of the physical device
        /// </summary>
        /// <value>
        /// The ied addr.
        /// </value>
        public uint IEDAddr { get; private set; }

        /// <summary>
        /// Bay number of the IED
        /// </summary>
        /// <value>
        /// The bay addr.
        /// </value>
        public uint BayAddr { get; private set; }

        /// <summary>
        /// IP address or the host name of the SME Server
        /// </summary>
        /// <value>
        /// The server ip.
        /// </value>
        public string ServerIp { get; private set; }

        /// <summary>
        /// Communication port on the Current Client Host
        /// </summary>
        /// <value>
        /// The client port.
        /// </value>
        public int ClientPort { get; private set; }

        /// <summary>
        /// The port
        /// </summary>
        /// <value>
        /// The server port.
        /// </value>
        public int ServerPort
        {
            get
            {
                return SERVER_PORT;
            }
        }

        /// <summary>
        /// Gets the last error.
        /// </summary>
        /// <value>
        /// The last error.
        /// </value>
        public uint LastError { get; private set; }
        #endregion Properties


        #region Constructor

        public TlsTunnelData(uint IEDAddr, uint BayAddr, string serverIp, int clientPort)
        {
            this.IEDAddr = IEDAddr;
            this.BayAddr = BayAddr;
            ServerIp = serverIp;
            ClientPort = clientPort;

        }
        #endregion Constructor
        
        #region Methods

        /// <summary>
        /// CLears the last error number part.
        /// </summary>
        public void ClearLastErrorNumber()
        {
            AdvDiag.Log("TlsTunnelData ClearLastErrorNumber() started");
            LastError = 0;
            AdvDiag.Log("TlsTunnelData ClearLastErrorNumber() ended");
        }

        /// <summary>
        /// Sets the tunnel last error.
        /// </summary>
        /// <param name="errorNumber">The error number.</param>
        public void SetTunnelLastError(TlsError errorNumber)
        {
            AdvDiag.Log($"TlsTunnelDatal SetTunnelLastError() started with errorNumber: {errorNumber.ToString()}");
            LastError &= 0x0000FFFF;
            LastError |= (((uint) errorNumber) << 16) & 0xFFFF0000;
            AdvDiag.Log("TlsTunnelDatal SetTunnelLastError() ended");
        }

        /// <summary>
        /// Sets DLL driver last error.
        /// </summary>
        /// <param name="errorNumber">The error number.</param>
        public void SetDriverLastError(TlsError errorNumber)
        {
            AdvDiag.Log($"TlsTunnelData SetDriverLastError() started with errorNumber:  {errorNumber.ToString()}");
            LastError &= 0xFFFF0000;
            LastError |= ((uint) errorNumber) & 0x0000FFFF;
            AdvDiag.Log("TlsTunnelData SetDriverLastError() ended");
        }
        #endregion Methods
    }
}
