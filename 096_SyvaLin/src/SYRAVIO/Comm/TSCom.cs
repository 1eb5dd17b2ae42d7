/*
 * Wraps the static SuperCom calls into one object per communication slot cid, for serial
 * RS-232/RS-485, TAPI, ISDN and Winsock client or server types. Settings live in the nested Config
 * objects and in private fields. Most setters call SuperCom only while bOpen is true, and the
 * PortOpen setter replays the stored values after a successful open. Notifications arrive through
 * the Events object made on open and reach the overridable OnComm and OnFile handlers, which fill
 * FileSize, Duration, FileError, Info and the modem result buffer. Data moves through
 * Input/Output, ComInput/ComOutput or SComStream, and data packets are gathered on a MyDPThread
 * worker. AcceptClient turns a Winsock server's incoming client into a new open instance on a free
 * slot.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;
using System.IO;
using System.Text;

namespace SYRAVIO.Comm
{
    /// <summary>
    /// Each instance is bound to one zero-based slot number held in cid, and every SuperCom call
    /// passes that number. The static m_Count is raised by init and lowered by the finalizer, so
    /// Count reports how many instances exist across the process, not how many are open.
    /// </summary>
    public class TSCom
    {
        /// <summary>
        /// The values from 1 to 32 are single bits and can be tested with a mask. The values from
        /// 1001 upward are plain codes and must be compared for equality: OR-ing them gives wrong
        /// answers, for example 1001 | 1002 = 1003, which reads as SCOMM_ER_DSRTO.
        /// </summary>
        public enum SCOMOCX_ERRORS
        {
            RX_READY = 1,
            OVERRUN_ERROR = 2,
            PARITY_ERROR = 4,
            FRAMING_ERROR = 8,
            BREAK_DETECT = 16,
            TX_READY = 32,
            SCOMM_ER_BREAK = 1001,
            SCOMM_ER_CTSTO = 1002,
            SCOMM_ER_DSRTO = 1003,
            SCOMM_ER_FRAME = 1004,
            SCOMM_ER_OVERRUN = 1006,
            SCOMM_ER_CDTO = 1007,
            SCOMM_ER_RXOVER = 1008,
            SCOMM_ER_RXPARITY = 1009,
            SCOMM_ER_TXFULL = 1010,
            SCOMM_ER_DCB = 1011,
            SCOMM_ER_TXFAILED = 2000,
            SCOMM_ER_RXFAILED = 2001
        }

        //! Information ID for OnComm events (read-only)
        public enum SCOMOCX_X_INFO
        {
            //! SCOM_TXING indicates transmission started
            SCOM_TXING = 0,
            //! SCOM_RXING indicates reception started
            SCOM_RXING = 1,
            //! SCOM_BREAK indicates break sequence
            SCOM_BREAK = 2,
		    /// <summary>
		    /// SCOM_USERBREAK has the same value, 2, as SCOM_BREAK, so the two names compare equal.
		    /// A switch cannot list both as separate case labels, and ToString may print either
		    /// name for an incoming 2.
		    /// </summary>
		    SCOM_USERBREAK = 2,
            //! SCOM_SYN indicates synchronize sequence received to indent 10 dots activity progress bar
            SCOM_SYN = 3,
            //! SCOM_RETRY indicate retry occured to indent 10 dots activity progress bar
            SCOM_RETRY = 4,
            //! SCOM_RXFIN indicate one file recieved OK, FileName is available, FileSize is available
            //! @remarks SCOM_RXFIN is sent only in file autoreception mode, you can read FileName, program it's for next file etc.
            SCOM_RXFIN = 6,
            //! SCOM_TXFIN indicate one file sended OK, FileName is available, FileSize is available
            //! @remarks SCOM_TXFIN is sent only in file autotransmit mode, you can read FileName, program it's load for the next file to send etc.
            SCOM_TXFIN = 7,
            //! SCOM_QUEUEFIN indicate the TFQ (Transmit File Queue) is empty. It appear after sending last file from queue in the file autotransmit mode.
            SCOM_QUEUEFIN = 10,
            //! SCOM_FILEDATA indicate file data transmit/received
            SCOM_FILEDATA = 8,
            //! SCOM_FILENAME indicate file name transmit/received
            SCOM_FILENAME = 5
        }
        
        //! Information ID for OnConnect events (read-only)
        public enum SCOMOCX_CONNECT_INFO
        {
            //! SCOMM_CONNECT_INFO is unknown event
            SCOMM_CONNECT_INFO = 32,

            //! SCOMM_CONNECT_OK indicate successful connection
            SCOMM_CONNECT_OK = 33,

            //! SCOMM_CONNECT_FAILED  indicate err
            SCOMM_CONNECT_FAILED = 34,

            //! SCOMM_CONNECT_INIT modem initialization
            SCOMM_CONNECT_INIT = 35,

            //! SCOMM_CONNECT_DIALING dialing number
            SCOMM_CONNECT_DIALING = 36,

            //! SCOMM_CONNECT_CONNECTING trying connect
            SCOMM_CONNECT_CONNECTING = 37,

            //! SCOMM_CONNECT_TAPI_RING a phone line ringing
		    SCOMM_CONNECT_TAPI_RING = 38,
        }

        //// private class(es)
        private class TPROTFLAGS
        {
            /// <summary>
            /// Holds the four values given to SetProtFlags and returned by GetProtFlags. OnFile
            /// reads them at action 3: Flags is OR-ed into the event's ProtFlags, and Data becomes
            /// Flags2 when bit 0x100000 is set in Flags and the transfer protocol is 0.
            /// </summary>
            public TPROTFLAGS()
            {
                this.Flags = 0;
                this.Data = 0;
                this.FlagsEx = 0;
                this.DataEx = 0;
            }
            public int Flags;
            public int Data;
            public int FlagsEx;
            public int DataEx;
        }

        /// <summary>
        /// Timing for the current file transfer. OnFile sets Start from ComGetSysTime at action 3
        /// and computes Elapsed from Start at actions 2, 6 and 7. The Duration setter zeroes both
        /// fields, whatever value is assigned.
        /// </summary>
        private class TDURATION
        {
            public TDURATION()
            {
                Start = 0;
                Elapsed = 0;
            }
            public int Start;
            public int Elapsed;
        }

        //// public class(es)
        //// public method(s)/propert(ies)

        //! @class TSCom::SerialConfig
        //! @brief TSCom::SerialConfig class is used to configure parameters for serial communication of the SuperComm Class
        public class SerialConfig
        {
            /// <summary>
            /// The defaults are 9600 baud, 8 data bits, no parity, one stop bit and no handshake.
            /// They stay local values until SetConfig sends them, which happens only once the slot
            /// is valid. cid follows the owning TSCom through SetCommId when CommPort changes.
            /// </summary>
            public SerialConfig(int Com)
            {
                cid = Com;
                m_baud = 9600;
                m_data = 8;
                m_parity = Parity.None;
                m_stop = StopBits.One;
                m_flow = Handshaking.SCOMM_HANDSHAKE_NONE;
            }

            //! @brief
            //! Get the actual serial port Baud Rate set into SuperCom
            public int BaudRate
            {
                get
                {
                    return m_baud;
                }
                set
                {
                    m_baud = value;
                }
            }

            //! @brief
            //! Get the actual serial port Data Bits count set into SuperCom
            public byte DataBits
            {
                get
                {
                    return m_data;
                }
                set
                {
                    m_data = value;
                }
            }

            //! @brief
            //! Get the actual serial port Stop Bits count set into SuperCom
            public StopBits StopBits
            {
                get
                {
                    return m_stop;
                }
                set
                {
                    m_stop = value;
                }
            }

            //! @brief
            //! Set/ Get the actual serial port Parity setting.
            //! @see TSCom::Parity
            public Parity Parity
            {
                get
                {
                    return m_parity;
                }
                set
                {
                    // Convert.ToByte takes the enum's underlying number, so a value outside 0..255
                    // throws OverflowException instead of being stored. The Settings parser stores
                    // parity letters such as 'E' (69) this way, and they fit.
                    m_parity = (Parity)System.Convert.ToByte(value);
                }
            }

            //! @brief
            //! Set/ Get the actual serial port Handshaking setting.
            //! @see TSCom::Handshaking
            public Handshaking Handshaking
            {
                get
                {
                    return m_flow;
                }
                set
                {
                    m_flow = value;
                }
            }

            /// <summary>
            /// Flow is a second name for Handshaking and reads and writes the same m_flow field.
            /// </summary>
            public Handshaking Flow
            {
                get
                {
                    return m_flow;
                }
                set
                {
                    m_flow = value;
                }
            }

            //! @brief
            //! Get actual serial port setting from SuperComm
            //! @return bool
            //! the status of reading of serial port setting (True or False).
            public bool GetConfig()
            {
                // Reads the live settings only when SuperCom reports the slot valid. Otherwise it
                // returns false and leaves every field unchanged, so a closed port keeps whatever
                // values were set locally.
                if (SuperCom.ComValid(cid) == 1)
                {
                    byte stop = (byte)m_stop;
                    byte parity = (byte)m_parity;
                    byte flow = (byte)m_flow;
                    // ComGetState takes byte references, so the three enum fields go through byte
                    // locals and are cast back after the call. Baud rate and data bits are written
                    // straight into their fields.
                    SuperCom.ComGetState(cid, ref m_baud, ref m_data, ref stop, ref parity, ref flow);
                    m_flow = (Handshaking)flow;
                    m_parity = (Parity)parity;
                    m_stop = (StopBits)stop;
                    return true;
                }
                return false;
            }

            //! @brief
            //! Set serial port setting from SuperComm
            //! @return bool
            //! the check status of the setting of serial port (True or False).
            public bool SetConfig()
            {
                // All five values go to the port in a single ComSetState call. The result is true
                // whenever the slot is valid, whatever ComSetState returns. On a closed slot
                // nothing is sent; PortOpen calls SetConfig after opening, so values stored
                // earlier still take effect.
                if (SuperCom.ComValid(cid) == 1)
                {
                    SuperCom.ComSetState(cid, m_baud, m_data, (byte)m_stop, (byte)m_parity, (byte)m_flow);
                    return true;
                }
                return false;
            }

            internal void SetCommId(int Com)
            {
                cid = Com;
            }

            private int cid;
            private int m_baud;
            private byte m_data;
            private Parity m_parity;
            private StopBits m_stop;
            private Handshaking m_flow;
        }

        //! @class TSCom::ISDNConfig
        //! @brief TSCom::ISDNConfig class is used to configure parameters for isdn communication of the SuperComm Class
        public class ISDNConfig
        {
            /// <summary>
            /// The defaults are an empty own extension, controller 1, CIP value 2 and CIP mask 4.
            /// They reach SuperCom only through SetConfig.
            /// </summary>
            public ISDNConfig(int Com)
            {
                cid = Com;
                m_OwnExtension = "";
                m_Controller = 1;
                m_CIPValue = 2;
                m_CIPMask = 4;
            }

            //! @brief
            //! Get actual isdn setting from SuperComm
            //! @return bool
            //! the status of reading of isdn setting (True or False).
            public bool GetConfig()
            {
                bool bRet = false;

                SuperCom.TCAPIPARAMS cp = new SuperCom.TCAPIPARAMS();
                cp.szOwnExtension = new byte[20];
                // This is a fixed request flag word for ComGetSetConfig; SetConfig sends a
                // different word, 0x010F. The 20-byte szOwnExtension buffer receives the extension
                // text.
                cp.wFlags = 0x0CC0;
                // When the slot is not valid (no port open), the SCOMGCS_SETCOMTYPE bit is added
                // and ComType is set to ISDN, so the request carries the ISDN type even though
                // nothing is open yet.
                if (SuperCom.ComValid(cid) == 0)
                {
                    cp.wFlags |= SuperCom.SCOMGCS_SETCOMTYPE;
                    cp.ComType = (byte)ComType.COMTYPE_ISDN;
                }
                // A nonzero result counts as success; only then are the controller, CIP fields and
                // extension copied back. On failure the previous local values remain and false is
                // returned.
                if (SuperCom.ComGetSetConfig(cid, ref cp) != 0)
                {
                    m_Controller = cp.dwController;
                    m_CIPValue = cp.wCIP_Value;
                    m_CIPMask = cp.dwCIP_Mask;
                    SuperCom.CopyByteArrayToString(ref m_OwnExtension, cp.szOwnExtension);
                    bRet = true;
                }
                return bRet;
            }

            /**
            * @brief
            *  Set isdn configuration from SuperComm
            * @return bool
            * the check status of the setting of isdn (True or False).
            */
            public bool SetConfig()
            {
                // Runs only while the slot is not valid, that is before the port is opened. Once
                // the port is open this returns false and sends nothing, so ISDN parameters must
                // be set before PortOpen = true.
                bool bRet = false;
                if (SuperCom.ComValid(cid) == 0)
                {
                    SuperCom.TCAPIPARAMS cp = new SuperCom.TCAPIPARAMS();
                    cp.szOwnExtension = new byte[20];
                    cp.wFlags = 0x010F;
                    cp.ComType = (byte)ComType.COMTYPE_ISDN;
                    SuperCom.CopyStringToByteArray(ref cp.szOwnExtension, m_OwnExtension);
                    cp.dwCIP_Mask = m_CIPMask;
                    cp.wCIP_Value = m_CIPValue;
                    cp.dwController = m_Controller;
                    bRet = SuperCom.ToBool(SuperCom.ComGetSetConfig(cid, ref cp));
                }
                return bRet;
            }

            internal void SetCommId(int Com)
            {
                cid = Com;
            }

            public string OwnExtension
            {
                get
                {
                    return m_OwnExtension;
                }
                set
                {
                    m_OwnExtension = value;
                }
            }

            public int Controller
            {
                get
                {
                    return m_Controller;
                }
                set
                {
                    m_Controller = value;
                }
            }

            public Int16 CIPValue
            {
                get
                {
                    return m_CIPValue;
                }
                set
                {
                    m_CIPValue = value;
                }
            }

            public int CIPMask
            {
                get
                {
                    return m_CIPMask;
                }
                set
                {
                    m_CIPMask = value;
                }
            }

            private int cid;
            private string m_OwnExtension;
            private int m_Controller;
            private Int16 m_CIPValue;
            private int m_CIPMask;
        }

        //! @class TSCom::ISDNInfo
        //! @brief TSCom::ISDNInfo class is used to configure parameters of isdn address of the SuperComm Class
        public class ISDNInfo
        {
            public ISDNInfo()
            {
                m_Called = "";
                m_Calling = "";
            }

            public ISDNInfo(String sCalling, String sCalled)
            {
                m_Calling = sCalling;
                m_Called = sCalled;
            }

            public string Calling
            {
                get
                {
                    return m_Calling;
                }
                set
                {
                    m_Calling = value;
                }
            }

            public string Called
            {
                get
                {
                    return m_Called;
                }
                set
                {
                    m_Called = value;
                }
            }

            private string m_Called;
            private string m_Calling;
        }


        //! @class TSCom::TCPIPConfig
        //! @brief TSCom::TCPIPConfig class is used to configure parameters for tcpip communication of the SuperComm Class
        public class TCPIPConfig
        {
            /// <summary>
            /// The defaults are "localhost", port 9000 and one server connection. m_Family and
            /// m_DualStack start at -1, which SetConfig treats as unset: it adds the 0x200 or 0x400
            /// bit only for a family of 6 and a dual-stack value of 1.
            /// </summary>
            public TCPIPConfig(int Com)
            {
                cid = Com;
                IP = "localhost";
                Port = 9000;
                MaxServerConnections = 1;
            }

            //! @brief
            //! Get actual TCP/IP communication setting from SuperComm
            //! @return bool
            //! the status of reading of TCP/IP communication setting (True or False).
            public bool GetConfig(ComType iComType)
            {
                bool bRet = false;

                SuperCom.TSOCKETPARAMS sp = new SuperCom.TSOCKETPARAMS();
                sp.szIP = new byte[64];
                // 0x802C is 32812, above short.MaxValue, so the unchecked cast is required and
                // stores -32724. The same pattern is used with 0x8113 in SetConfig.
                sp.wFlags = unchecked((short)0x802C);
                sp.dwFlagsEx = 0x10;

                if (SuperCom.ComValid(cid) == 0)
                {
                    sp.wFlags |= SuperCom.SCOMGCS_SETCOMTYPE;
                    sp.ComType = (byte)iComType;   
                }
                
                if (SuperCom.ComGetSetConfig(cid, ref sp) != 0)
                {
                    SuperCom.CopyByteArrayToString(ref m_IP, sp.szIP);
                    m_Port = (ushort)sp.wPort;
                    m_MaxServerConnections = sp.MaxServerConnections;

                    // Family and DualStack are refreshed only when the returned wFlags still has
                    // bit 0x8000 and dwFlagsEx still has bit 0x10. Otherwise the earlier values,
                    // possibly -1, are kept.
                    if ((sp.wFlags & unchecked((short)0x8000)) != 0 && (sp.dwFlagsEx & 0x10) != 0)
                    {
                        if ((sp.dwFlagsEx & 0x200) != 0)   // IPv6
                            m_Family = 6;
                        else
                            m_Family = 4;

                        if ((sp.dwFlagsEx & 0x400) != 0)   // dual stack
                            m_DualStack = 1;
                        else
                            m_DualStack = 0;
                    }

                    bRet = true;
                }
                return bRet;
            }

            /**
            * @brief
            *  Set TCP/IP communication configuration from SuperComm
            * @return bool
            * the check status of the setting of TCP/IP communication (True or False).
            */
            public bool SetConfig(ComType iComType)
            {
                bool bRet = false;
                // Like the ISDN version, this sends parameters only while the slot is not valid.
                // PortOpen calls it just before ComInit for Winsock types, while the slot is still
                // closed.
                if (SuperCom.ComValid(cid) == 0)
                {
                    SuperCom.TSOCKETPARAMS sp = new SuperCom.TSOCKETPARAMS();
                    sp.szIP = new byte[64];
                    sp.wFlags = unchecked((short)0x8113);
                    sp.dwFlagsEx = 0x20;
                    sp.ComType = (byte)iComType;
                    SuperCom.CopyStringToByteArray(ref sp.szIP, IP);
                    sp.wPort = (short)Port;
                    sp.MaxServerConnections = MaxServerConnections;

                    // Family 4, 0 or the initial -1 add no bit, so only an explicit 6 requests
                    // IPv6. Likewise only a DualStack value of 1 adds 0x400.
                    if (m_Family == 6)
                        sp.dwFlagsEx |= 0x200;

                    if (m_DualStack == 1)
                        sp.dwFlagsEx |= 0x400;

                    bRet = SuperCom.ToBool(SuperCom.ComGetSetConfig(cid, ref sp));
                }
                return bRet;
            }

            internal void SetCommId(int Com)
            {
                cid = Com;
            }

            public string IP
            {
                get
                {
                    return m_IP;
                }
                set
                {
                    m_IP = value;
                }
            }

            public int Port
            {
                get
                {
                    return m_Port;
                }
                set
                {
                    m_Port = value;
                }
            }
            public byte MaxServerConnections
            {
                get
                {
                    return m_MaxServerConnections;
                }
                set
                {
                    if (value >= 0 && value <= 255)
                        m_MaxServerConnections = value;
                }
            }
            public short Family
            {
                get
                {
                    return m_Family;
                }
                set
                {
                    // Any other value is silently ignored. For example, Family = 5 leaves the
                    // previous setting in place. The Settings parser passes only 4 or 6.
                    if (value == 4 || value == 6 || value == 0)
                        m_Family = value;
                }
            }
            /// <summary>
            /// The backing field has three states. The initial -1 reads as false, just as 0 does,
            /// and assigning false stores 0.
            /// </summary>
            public bool DualStack
            {
                get
                {
                    if (m_DualStack == 1)
                        return true;
                    return false;
                }
                set
                {
                    if (value == true)
                        m_DualStack = 1;
                    else
                        m_DualStack = 0;
                }
            }

            private int cid;
            private string m_IP;
            private int m_Port;
            private byte m_MaxServerConnections;
            private short m_Family = -1;
            private short m_DualStack = -1;
        }

        //! @class TSCom::TCPIPInfo
        //! @brief TSCom::TCPIPInfo class is used to configure parameters of tcp/ip address of the SuperComm Class
        public class TCPIPInfo
        {
            /// <summary>
            /// Filled by OnComm when a ring event arrives on a Winsock server. H_AcceptClient then
            /// reads ClientIP, ClientPort and ClientSocket to configure the instance it creates for
            /// that client.
            /// </summary>
            public TCPIPInfo()
            {
                m_ClientIP = "";
                m_ClientPort = 0;
                m_ClientSocket = System.IntPtr.Zero;
            }

            public string ClientIP
            {
                get
                {
                    return m_ClientIP;
                }
                set
                {
                    m_ClientIP = value;
                }
            }

            public int ClientPort
            {
                get
                {
                    return m_ClientPort;
                }
                set
                {
                    m_ClientPort = value;
                }
            }

            public System.IntPtr ClientSocket
            {
                get
                {
                    return m_ClientSocket;
                }
                set
                {
                    m_ClientSocket = value;
                }
            }

            private string m_ClientIP;
            private int m_ClientPort;
            private System.IntPtr m_ClientSocket;
        }

        //! @class TSCom::TCONFIG
        //! @brief
        //! @ref TSCom::TCONFIG is a container for other class:
        //! TSCom::SerialConfig, TSCom::ISDNConfig, TSCom::TCPIPConfig
        public class TCONFIG
        {
            //! Parameters for serial communication
            public SerialConfig Serial;

            //! Parameters for isdn communication
            public ISDNConfig Isdn;

            //! Parameters for tcp/ip communication
            public TCPIPConfig TcpIp;

            //// public constructor

            //! Constructor of the TCONFIG class
            public TCONFIG(int cid)
            {
                // All three parameter objects receive the same slot number. SetCommId below keeps
                // them in step when CommPort moves the owner to another slot.
                Serial = new SerialConfig(cid);
                Isdn = new ISDNConfig(cid);
                TcpIp = new TCPIPConfig(cid);
            }

            /// <summary>
            /// Called by the CommPort setter only; the three config objects have no other way to
            /// learn a new slot number.
            /// </summary>
            internal void SetCommId(int cid)
            {
                Serial.SetCommId(cid);
                Isdn.SetCommId(cid);
                TcpIp.SetCommId(cid);
            }
        }

        //! @class TSCom::TINFO
        //! @brief
        //! @ref TSCom::TINFO is a container for other class:
        //! TSCom::ISDNInfo, TSCom::TCPIPInfo
        public class TINFO
        {
            //! Parameters for isdn communication
            public ISDNInfo Isdn;

            //! Parameters for tcp/ip communication
            public TCPIPInfo TcpIp;

            //// public constructor

            //! Constructor of the TINFO class
            public TINFO()
            {
                Isdn = new ISDNInfo();
                TcpIp = new TCPIPInfo();
            }
        }

        /// <summary>
        /// A System.IO.Stream view of the owner's slot with no buffer of its own. Each call reads
        /// the owner's current cid and timeouts, so changing CommPort or InTimeOut also changes
        /// what this stream uses.
        /// </summary>
        class SComStream : System.IO.Stream
        {
            TSCom m_scom;

            public SComStream(TSCom SCom)
            {
                m_scom = SCom;
            }

            public override void Close()
            {
                return; // do nothing as SCom will close itself gracefully
            }

            /// <summary>
            /// When CanRead is false this returns 0, which cannot be told apart from a received
            /// 0x00 byte. Check CanRead or InBufferCount first to know whether data arrived.
            /// </summary>
            public override int ReadByte()
            {
                if (CanRead)
                {
                    byte Ch = 0;
                    SuperCom.ComRead(m_scom.cid, ref Ch);
                    return Ch;
                }
                return 0;
            }

            /// <summary>
            /// CanRead requires at least one byte already waiting. ReadBuffer then waits up to the
            /// owner's InTimeOut for count bytes and returns how many arrived. If nothing is
            /// buffered yet, no wait happens and 0 is returned.
            /// </summary>
            public override int Read(byte[] buffer, int offset, int count)
            {
                if (CanRead)
                {
                    return SuperCom.ReadBuffer(m_scom.cid, buffer, offset, m_scom.m_InTimeout, count);
                }
                return 0;
            }

            public override void WriteByte(byte value)
            {
                if (CanWrite)
                    SuperCom.ComWrite(m_scom.cid, value);
            }

            /// <summary>
            /// When the output buffer is full (OutBufferCount equals OutBufferSize) or the port is
            /// closed, nothing is written and no error is raised. The caller cannot tell from this
            /// method whether the data went out.
            /// </summary>
            public override void Write(byte[] buffer, int offset, int count)
            {
                if (CanWrite)
                    SuperCom.WriteBuffer(m_scom.cid, buffer, offset, m_scom.m_OutTimeout, count);
            }

            /// <summary>
            /// Clears the receive buffer first, discarding unread input, then polls the output
            /// count every 10 ms. There is no time limit: the loop runs for as long as
            /// OutBufferCount stays above zero.
            /// </summary>
            public override void Flush()
            {
                if (m_scom.PortOpen)   // wait till all is Output
                {
                    m_scom.InBufferCount = 0;    // clear receive buffer

                    while (m_scom.OutBufferCount > 0)
                        SuperCom.RS_Delay(10);  // wait for a while
                }
            }

            public override bool CanRead
            {
                get
                {
                    if (m_scom.PortOpen && m_scom.InBufferCount > 0)
                        return true;
                    return false;
                }
            }
            public override bool CanWrite
            {
                get
                {
                    if (m_scom.PortOpen && m_scom.OutBufferCount < m_scom.OutBufferSize)
                        return true;
                    return false;
                }
            }
            public override bool CanSeek
            {
                get
                {
                    return false;
                }
            }

            public override long Seek(long offset, System.IO.SeekOrigin origin)
            {
                return 0; // do nothing as SCom cannot search stream
            }

            public override void SetLength(long value)
            {
                return; // do nothing as SCom cannot change lenght of the stream
            }

            public override long Length
            {
                get
                {
                    return 0;
                }
            }
            public override long Position
            {
                get
                {
                    return 0;
                }
                set
                {
                    value = 0; 
                }
            }

            /// <summary>
            /// ReadTimeout and WriteTimeout read and write the owner's m_InTimeout and
            /// m_OutTimeout, so they are the same values as InTimeOut and OutTimeOut on TSCom.
            /// </summary>
            public override bool CanTimeout { get { return true; } }
            public override int ReadTimeout { get { return m_scom.m_InTimeout; } set { m_scom.m_InTimeout = value; } }
            public override int WriteTimeout { get { return m_scom.m_OutTimeout; } set { m_scom.m_OutTimeout = value; } }
        }

        /// <summary>
        /// Constructors that take a window handle store no form object. m_Form stays null, so
        /// H_AcceptClient later passes only the handle to accepted clients.
        /// </summary>
        public TSCom(int Com, IntPtr FormHandle)
        {
            init(Com, null, FormHandle);
        }

        /// <summary>
        /// ComType is assigned after init because init creates Config, which the ComType setter
        /// uses. In the four-argument forms Settings is assigned last, because its parser chooses
        /// the format by m_ComType.
        /// </summary>
        public TSCom(int Com, IntPtr FormHandle, ComType nComType)
        {
            init(Com, null, FormHandle);
            ComType = nComType;
        }

        public TSCom(int Com, IntPtr FormHandle, ComType nComType, String strSettings)
        {
            init(Com, null, FormHandle);
            ComType = nComType;
            Settings = strSettings;
        }

        /// <summary>
        /// CreateWindow(xForm) runs before init and reads the form's Handle, which makes Windows
        /// Forms create the window handle if it does not yet exist.
        /// </summary>
        public TSCom(int Com, Form xForm)
        {
            init(Com, xForm, CreateWindow(xForm));
        }

        public TSCom(int Com, Form xForm, ComType nComType)
        {
            init(Com, xForm, CreateWindow(xForm));
            ComType = nComType;
        }

        public TSCom(int Com, Form xForm, ComType nComType, String strSettings)
        {
            init(Com, xForm, CreateWindow(xForm));
            ComType = nComType;
            Settings = strSettings;
        }

        /// <summary>
        /// Closing through the PortOpen setter runs the full shutdown sequence (monitoring off,
        /// jobs stopped, events disconnected, slot reset) before the instance count drops.
        /// </summary>
        ~TSCom()
        {
            PortOpen = false;
            m_Count--;
        }

        public Stream Stream
        {
            get
            {
                return m_Stream;
            }
        }

        public Events AllEvents
        {
            get
            {
                return m_events;
            }
        }

        private string m_COMName = "";
        /// <summary>
        /// An 81-byte, zero-terminated text buffer. Connect gives it to RS_ConnectEx for the
        /// connection result, OnComm writes "Call from ..." or "Connected IP=..." text into it, and
        /// ModemResult and ConnectResult read it.
        /// </summary>
        private byte[] pszModemResult = new byte[81];

        private IntPtr m_hWindowHandle = SuperCom.Form_Handle;
        private int m_YZMODEMBuffer = 1024;
        private string m_DataMon_FileName = "";
        /// <summary>
        /// Bytes staged by the Trigger setter. TriggerAction ADD or DEL sends them to SuperCom and
        /// then resets this to an empty array, so each staged trigger is used once.
        /// </summary>
        private byte[] m_TriggerToSet = new byte[0];

        private int cid;
        private object m_Parent;
        private ComType m_ComType;
        private InputMode m_InputMode;
        private ConnectMode m_ConnectMode;
        private int m_Inputlen;
        private FIFOControl m_FIFOControl;
        private TDURATION m_Duration;
        private TPROTFLAGS m_ProtFlags;
        private int m_PortPresentMode;
        private string m_FileName;
        private string m_DownLoadDir;
        private Protocol m_Protocol;
        private int m_ProtocolFileOptions;
        private int m_ConnectTimeout;
        private string m_ModemInitString;
        private string m_ConnectAddress;
        private bool m_IgnoreDCD;
        private bool m_ActivelyConnected;
        private object m_Form;
        private Events m_events;
        /// <summary>
        /// Shared by all instances. It is changed only in init and in the finalizer, with no lock
        /// around the update.
        /// </summary>
        private static int m_Count;
        private int m_EventMask;
        private int m_EventChar;
        private bool m_BreakState;
        public TCONFIG Config;
        public TINFO Info;
        /// <summary>
        /// Set to true by PortOpen only after the open succeeded. Nearly every property checks this
        /// flag before calling SuperCom. The PortOpen getter also requires ComValid, so the two can
        /// differ if the slot closes underneath.
        /// </summary>
        private bool bOpen;
        private Priority m_Priority;
        private long m_FileSize;
        /// <summary>
        /// Guards m_Trigger and m_TriggerToSet, which the Trigger property, TriggerSignaled and
        /// TriggerAction may touch from different threads.
        /// </summary>
        private object m_LockTrigger;
        private IntPtr m_hCom;
        private int m_RThreshold;
        private int m_SThreshold;
        private bool m_RThresholdStrict;
        private bool m_RThresholdChanged;
        private bool m_SThresholdChanged;
        private bool m_NullDiscard;
        private string m_ParityReplace;
        private int m_InBufferSize;
        private int m_OutBufferSize;
        private int m_BufferScale;
        private char m_XOFFChar;
        private char m_XONChar;
        private int m_TAPIDeviceId;
        private int m_FileError;
        private FileOptions m_FileOptions;
        private DataFilter m_DataFilter;
        private int m_InTimeout;
        private int m_OutTimeout;
        private int m_InputCount;
        private int m_OutputCount;
        private bool m_PlugGuard;
        private bool m_OwnPlugGuard;
        private bool m_DataMonitoring;
        private int m_DataMonitorOptions;
        private byte[] m_DPStart;
        private byte[] m_DPStop;
        private int m_DPLimitLen;
        private int m_DPTimeout;
        /// <summary>
        /// Passed by reference to RS_GetDataPacket by the packet thread. The thread reloads it from
        /// m_DPTimeout before every packet, and Stop and Release write 0 into it.
        /// </summary>
        private int m_DPShadowTimeOut;
        private bool m_DPCollect;
        private MyDPThread m_MyDPThread;
        private SComStream m_Stream;
        private byte[] m_Trigger;
        /// <summary>
        /// Shared search start for GetAvailableCommId: each successful pick stores the chosen slot
        /// here, so the next search begins one slot later.
        /// </summary>
        private static int LastCommId;

        public string ZRelease 
        { 
            get 
            { 
                return SuperCom.ComGetVersionString(); 
            } 
        }
 
        public int Count 
        { 
            get 
            {
                return m_Count;
            } 
        }
        
        public object Parent 
        { 
            get 
            {
                return m_Parent;
            } 
            set 
            {
                m_Parent = value;
            } 
        }

        public int CommId 
        { 
            get 
            {
                return cid;
            } 
        }

        /// <summary>
        /// One-based view of cid: CommPort = 3 gives cid = 2. The setter is ignored while the port
        /// is open or when the value is 0 or negative.
        /// </summary>
        public int CommPort 
        { 
            get 
            {
                return cid + 1;
            } 
            set
            {
                if (value > 0 && !bOpen)
                { 
                    // Moving to a different slot disconnects and drops the Events object, so the
                    // next PortOpen creates a new one bound to the new cid. Setting the same port
                    // again keeps it.
                    if (cid != value - 1)
                        if (m_events != null)
                        {
                            m_events.DisConnect();
                            m_events = null;
                        }
                    cid = value - 1;
                    Config.SetCommId(cid);
                }
            } 
        }
        
        public IntPtr hWnd 
        { 
            get 
            {
                return m_hWindowHandle;
            }
        }

        public object FormObject
        {
            get
            {
                return m_Form;
            }
        }

        /// <summary>
        /// While open, the getter asks SuperCom for the live handle. While closed it returns the
        /// stored m_hCom, which PortOpen passes to ComInithCom instead of opening by name.
        /// </summary>
        public IntPtr hCom 
        { 
            get 
            {
                if (bOpen)
                    return SuperCom.ComGethCom(cid);
                return m_hCom;
            } 
            set 
            {
                // The check reads the getter, so while open the store happens only if SuperCom
                // reports a zero handle. H_AcceptClient uses this setter to give a new client
                // instance the accepted socket before opening it.
                if (hCom == System.IntPtr.Zero || !bOpen)
                    m_hCom = value;
            } 
        }

        public string COMName
        {
            get
            {
                return m_COMName;
            }
            set
            {
                m_COMName = value;
            }
        }


        /// <summary>
        /// Reads the current extended event mask and data (mask -1), rewrites two bits and sends
        /// them back. The call happens only while open; otherwise PortOpen replays RThreshold when
        /// m_RThresholdChanged is set.
        /// </summary>
        private void Set_RThreshold(int value)
        {
            if (bOpen)
            {
                SuperCom.TEVENTDATA evt = new SuperCom.TEVENTDATA();
                int stat = SuperCom.ComGetSetEventMaskEx(cid, -1, ref evt);

                // A custom threshold replaces bit 0x1 with bit 0x2000000. For example, RThreshold
                // = 10 clears 0x1, sets 0x2000000 and puts 10 in dwXThreshold. RThreshold = 0
                // clears both bits. RThreshold = -3 sets 0x1 and clears 0x2000000.
                if (m_RThresholdChanged)
                    stat = SuperCom.ClearBits(stat, 0x1);
                else
                    stat = SuperCom.SetBits(stat, 0x1);

                if (value > 0 && m_RThresholdChanged)
                {
                    evt.dwXThreshold = value;
                    stat = SuperCom.SetBits(stat, 0x2000000);
                }
                else
                    stat = SuperCom.ClearBits(stat, 0x2000000);

                SuperCom.ComGetSetEventMaskEx(cid, stat, ref evt);
            }
        }

        //! Set maximum number of characters in a Comm Device input buffer that triggers OnComm event.
        //! @remark
        //! * RThreshold = -2 reports the threshold event only while data are still in the Rx input buffer.
        //! * RThreshold = -1 cancels the setting made by -2.
        //! * RThreshold = -3 cancels previous special settings (setting RThreshold = 1).
        //! @see
        //! @ref TSCom.SThreshold
        public int RThreshold 
        { 
            get 
            {
                return m_RThreshold;
            } 
            set 
            {
                // -2 and -1 only switch m_RThresholdStrict, which OnComm reads; they leave
                // m_RThreshold and the port untouched. Values below -3 are ignored.
                if (value == -2)
                    m_RThresholdStrict = true;
                else if (value == -1)
                    m_RThresholdStrict = false;
                else if (value == -3)
                {
                    m_RThreshold = 1;
                    m_RThresholdChanged = false;
                    Set_RThreshold(1);
                }
                else if (value >= 0)
                {
                    m_RThreshold = value;
                    m_RThresholdChanged = true;
                    Set_RThreshold(value);   
                }
            } 
        }

        /// <summary>
        /// Only the on/off bit 0x4 is sent; the threshold number itself never reaches SuperCom. The
        /// starting mask comes from the EventMask getter, which reads the live mask while open.
        /// </summary>
        private void Set_SThreshold(int value)
        {
            if (bOpen)
            {
                int stat = EventMask;
                if (value > 0)
                    stat = SuperCom.SetBits(stat, 0x4);      // enable
                else
                    stat = SuperCom.ClearBits(stat, 0x4);    // disable

                SuperCom.ComGetSetEventMaskEx(cid, stat, IntPtr.Zero);
            }
        }

        //! Set the transmit threshold; a value greater than zero enables the transmit event.
        //! @see
        //! @ref TSCom.RThreshold
        public int SThreshold 
        { 
            get 
            {
                return m_SThreshold;
            } 
            set 
            {
                if (value >= 0)
                {
                    m_SThreshold = value;
                    m_SThresholdChanged = true;
                    Set_SThreshold(value);
                }
            } 
        }

        /// <summary>
        /// FileNameEncoding is a static member of SuperCom, so this changes file-name encoding for
        /// every TSCom in the process, not just this instance.
        /// </summary>
        public void SetFileNameEncoding(Encoding encoding)
        {
            SuperCom.FileNameEncoding = encoding;
        }

        //! Set/ get the Baud Rate of serial port for the SuperCom
        public int BaudRate 
        { 
            get 
            {
                return Config.Serial.BaudRate;
            } 
            // SetConfig does nothing while the slot is closed, so a value set before opening stays
            // in Config.Serial and is sent when PortOpen calls SetConfig. The four serial setters
            // below follow the same rule.
            set 
            {
                Config.Serial.BaudRate = value;
                Config.Serial.SetConfig();
            } 
        }

        //! Set/ get the Data Bits count of serial port for the SuperCom
        public byte DataBits 
        { 
            get 
            {
                return Config.Serial.DataBits;
            } 
            set 
            {
                Config.Serial.DataBits = value;
                Config.Serial.SetConfig();
            } 
        }

        //! Set/get the Stop Bits count of serial port for the TSCom
        public StopBits StopBits 
        { 
            get 
            {
                return Config.Serial.StopBits;
            } 
            set 
            {
                Config.Serial.StopBits = value;
                Config.Serial.SetConfig();
            } 
        }

        //! Set/get the Parity of serial port for the TSCom
        public Parity Parity 
        { 
            get 
            {
                return Config.Serial.Parity;
            } 
            set 
            {
                Config.Serial.Parity = value;
                Config.Serial.SetConfig();
            } 
        }

        //! Set/get the Handshaking of serial port for the TSCom
        public Handshaking Handshaking 
        { 
            get 
            {
                return Config.Serial.Handshaking;
            } 
            set 
            {
                Config.Serial.Handshaking = value;
                Config.Serial.SetConfig();
            } 
        }

        public Handshaking Flow
        {
            get
            {
                return Config.Serial.Handshaking;
            }
            set
            {
                Config.Serial.Handshaking = value;
                Config.Serial.SetConfig();
            }
        }

        //! Returns the event code of an OnComm event
        public OnCommEventCode CommEvent(OnCommEventArgs e)
        {
            return e.EventCode;
        }

        //! The EventMask determines which OnComm event codes are active
        public int EventMask
        {
            // While open, the getter replaces the cache with the live mask. The setter stores the
            // value and calls SuperCom even when closed. PortOpen reads the live mask on open only
            // if the cache still holds the init default 1533.
            get
            {
                if (bOpen)
                    m_EventMask = SuperCom.ComGetSetEventMaskEx(cid, -1, System.IntPtr.Zero);
                return m_EventMask;
            }
            set
            {
                m_EventMask = value;
                SuperCom.ComGetSetEventMaskEx(cid, value, System.IntPtr.Zero);
            }
        }

        //! Get or set the Received Character event char value. 
        //! A value of 0x100 or above disables the event.
        public int EventChar
        {
            get
            {
                return m_EventChar;
            }
            // A character below 0x100 sets bit 0x2 of the cached mask, and 0x100 or above clears
            // it. For example, EventChar = 0x0D enables the event for carriage return. The cached
            // m_EventMask is sent as is, without reading the live mask first.
            set
            {
                m_EventChar = value;

                if (bOpen)
                {
                    if (m_EventChar >= 0x100)
                        m_EventMask = SuperCom.ClearBits(m_EventMask, 0x2);
                    else
                        m_EventMask = SuperCom.SetBits(m_EventMask, 0x2);
                    SuperCom.ComGetSetEventMask(cid, m_EventMask, (byte)m_EventChar);
                }
            }
        }

        //! Contains the value of the XOFF (Ctrl-S) char. 
        public char XOFFChar
        {
            // The packed 16-bit value holds XON in the low byte and XOFF in the high byte. For
            // example, 0x1311 gives XON 0x11 and XOFF 0x13. Reading either property refreshes both
            // cached characters.
            get
            {
                if (bOpen)
                {
                    UInt16 val = (UInt16)SuperCom.ComGetXONXOFFChars(cid);
                    m_XONChar = (char)(val & 0xFF);
                    m_XOFFChar = (char)((val & 0xFF00) >> 8);
                }
                return m_XOFFChar;
            }
            // Both characters are always sent together, with the other one taken from its cache. A
            // char above 0xFF is cut to its low byte by the cast.
            set
            {
                m_XOFFChar = value;
                if (bOpen)
                    SuperCom.ComSetXONXOFFChars(cid, (byte)m_XONChar, (byte)m_XOFFChar);
            }
        }

        //! Contains the value of the XON (Ctrl-Q) char. 
        public char XONChar
        {
            get
            {
                if (bOpen)
                {
                    UInt16 val = (UInt16)SuperCom.ComGetXONXOFFChars(cid);
                    m_XONChar = (char)(val & 0xFF);
                    m_XOFFChar = (char)((val & 0xFF00) >> 8);
                }
                return m_XONChar;
            }
            set
            {
                m_XONChar = value;
                if (bOpen)
                    SuperCom.ComSetXONXOFFChars(cid, (byte)m_XONChar, (byte)m_XOFFChar);
            }
        }

        //! Enable or disable sending of a break on the specified Comm Device. 
        public bool Break
        {
            get
            {
                return m_BreakState;
            }
            // While closed the value is ignored and m_BreakState keeps its old value. Only a true
            // state that was set while open is restored by PortOpen.
            set
            {
                if (bOpen)
                {
                    if (value == true)
                        SuperCom.ComBreakOn(cid);    // signal on
                    else
                        SuperCom.ComBreakOff(cid);
                    m_BreakState = value;
                }
            }
        }


        /// <summary>
        /// The type is asked from SuperCom only while the cache holds COMTYPE_INVALID. After that
        /// the cached value is returned without another call.
        /// </summary>
        public ComType ComType
        {
            get
            {
                if (m_ComType == ComType.COMTYPE_INVALID)
                {
                    SuperCom.TRS232PARAM RS232;
                    RS232 = new SuperCom.TRS232PARAM();
                    RS232.wFlags = SuperCom.SCOMGCS_COMMTYPE;
                    if (SuperCom.TRUE == SuperCom.ComGetSetConfig(cid, ref RS232))
                    {
                        m_ComType = (ComType)RS232.ComType;
                    }
                }
                return m_ComType;
            }

            // Accepted only for numeric values 0 to 22 and only while closed. Each branch asks
            // SuperCom to switch the type, reads the type back and stores it only if the two
            // match, then loads the matching Config group's live settings.
            set
            {
                if ((Int32)value >= 0 && (Int32)value <= 22 && !bOpen)
                {
                    var saveType = m_ComType;
                    // A serial-family type also restores m_ModemInitString to the same string init
                    // sets, discarding any custom init string on every successful switch.
                    if ((int)value == (int)ComType.COMTYPE_RS232 || value == ComType.COMTYPE_RS485 || value == ComType.COMTYPE_TAPI)
                    {
                        SuperCom.TRS232PARAM cp = new SuperCom.TRS232PARAM();
                        cp.wFlags = SuperCom.SCOMGCS_SETCOMTYPE;
                        cp.ComType = (byte)(int)value;
                        if (1 == SuperCom.ComGetSetConfig(cid, ref cp))
                        {
                            cp.wFlags = SuperCom.SCOMGCS_COMMTYPE;
                            if (1 == SuperCom.ComGetSetConfig(cid, ref cp))
                            {
                                if ((int)value == cp.ComType)
                                {
                                    m_ComType = value;
                                    Config.Serial.GetConfig();

                                    m_ModemInitString = "ATE0L1M0Q0V1&C1&D2&S1S0=0\0";
                                }

                            }
                        }
                    }
                    else if (value == ComType.COMTYPE_ISDN)
                    {
                        SuperCom.TCAPIPARAMS cp = new SuperCom.TCAPIPARAMS();
                        cp.wFlags = SuperCom.SCOMGCS_SETCOMTYPE;
                        cp.ComType = (byte)value;
                        if (1 == SuperCom.ComGetSetConfig(cid, ref cp))
                        {
                            cp.wFlags = SuperCom.SCOMGCS_COMMTYPE;
                            if (1 == SuperCom.ComGetSetConfig(cid, ref cp))
                                if ((int)value == cp.ComType)
                                {
                                    m_ComType = value;
                                    Config.Isdn.GetConfig();
                                }
                        }
                    }
                    else if (value == ComType.COMTYPE_WINSOCK_SERVER || value == ComType.COMTYPE_WINSOCK_CLIENT)
                    {
                        SuperCom.TSOCKETPARAMS cp = new SuperCom.TSOCKETPARAMS();
                        cp.wFlags = SuperCom.SCOMGCS_SETCOMTYPE;
                        cp.ComType = (byte)(int)value;
                        if (1 == SuperCom.ComGetSetConfig(cid, ref cp))
                        {
                            cp.wFlags = SuperCom.SCOMGCS_COMMTYPE;
                            if (1 == SuperCom.ComGetSetConfig(cid, ref cp))
                                if ((int)value == cp.ComType)
                                {
                                    m_ComType = value;
                                    Config.TcpIp.GetConfig(value);
                                }
                        }
                    }
                    // If none of the branches changed the type, one combined request carrying both
                    // flags is tried. Types outside the three groups reach this step directly.
                    // Assigning the current type again skips it, because value equals saveType.
                    if (m_ComType == saveType && value != saveType)
                    { // for older SuperCom DLLs that cannot provide RS-232/RS-485 switch by wFlags = SuperCom.SCOMGCS_SETCOMTYPE
                        SuperCom.TRS232PARAM RS232 = new SuperCom.TRS232PARAM();
                        RS232.wFlags = SuperCom.SCOMGCS_COMMTYPE | SuperCom.SCOMGCS_SETCOMTYPE;
                        RS232.ComType = (byte)(int)value;
                        if (1 == SuperCom.ComGetSetConfig(cid, ref RS232))
                        {
                            if ((int)value == RS232.ComType)
                            {
                                m_ComType = value;
                            }
                        }
                    }
                }
            }
        }

        /// <summary>
        /// True when either flag is set. Setting false unregisters the callback only when both
        /// flags are set, then clears both flags.
        /// </summary>
        public bool PlugGuard
        {
            get
            {
                return m_OwnPlugGuard || m_PlugGuard;
            }
            set
            {
                if (value == false)
                {
                    if (m_OwnPlugGuard && m_PlugGuard)
                        SuperCom.RS_ReportPlug(0, (SuperCom.PPLUGINFOPROC)null);
                    m_PlugGuard = m_OwnPlugGuard = false;
                    return;
                }

                m_OwnPlugGuard = true;
                // This needs m_events, which exists only after the first successful PortOpen.
                // m_OwnPlugGuard ends up equal to the outcome of RS_ReportPlug, so a failed
                // registration leaves both flags false.
                SuperCom.PPLUGINFOPROC PlugInfoProc = (SuperCom.PPLUGINFOPROC)System.Runtime.InteropServices.Marshal.GetDelegateForFunctionPointer(m_events.m_eventOnPlug.UserEventProc, typeof(SuperCom.PPLUGINFOPROC));
                if (1 == SuperCom.RS_ReportPlug(1, PlugInfoProc))
                    m_PlugGuard = true;
                m_OwnPlugGuard = m_PlugGuard;
            }
        }

        /// <summary>
        /// The format depends on m_ComType; any other type, including COMTYPE_INVALID, gives "".
        /// Each branch first calls its GetConfig, so an open port reports live values.
        /// </summary>
        public String Settings
        {
            get
            {
                String RetVal = "";
                ComType ct = m_ComType;
                switch (ct)
                {
                    case ComType.COMTYPE_RS232:
                    case ComType.COMTYPE_RS485:
                        Config.Serial.GetConfig();
                        // Parity is printed as the character whose code equals the enum value. A
                        // port set from "9600,E,8,1" reads back as "9600,E,8,1".
                        RetVal = String.Format("{0},{1},{2},{3}", Config.Serial.BaudRate, System.Convert.ToChar(Config.Serial.Parity), (int)Config.Serial.DataBits, (int)Config.Serial.StopBits);
                        break;
                    case ComType.COMTYPE_ISDN:
                        Config.Isdn.GetConfig();
                        RetVal = String.Format("OwnExtension={0};Controller={1};CIPValue={2};CIPMask={3};", Config.Isdn.OwnExtension, Config.Isdn.Controller, Config.Isdn.CIPValue, Config.Isdn.CIPMask);
                        break;
                    case ComType.COMTYPE_WINSOCK_SERVER:
                    case ComType.COMTYPE_WINSOCK_CLIENT:
                        Config.TcpIp.GetConfig(m_ComType);
                        // For example the defaults give
                        // "IP=localhost;PORT=9000;MaxServerConnections=1;". Family and DualStack
                        // are appended only for 6 and true.
                        RetVal = String.Format("IP={0};PORT={1};MaxServerConnections={2};", Config.TcpIp.IP, Config.TcpIp.Port, Config.TcpIp.MaxServerConnections);
                        if (Config.TcpIp.Family == 6)
                            RetVal += "Family=6;";
                        if (Config.TcpIp.DualStack == true)
                            RetVal += "DualStack=1;";
                        break;
                }
                return RetVal;
            }
            // The value is trimmed and parsed by m_ComType, so ComType must be set first. Under
            // any other type the string is discarded without error.
            set
            {
                value = value.Trim();
                switch (m_ComType)
                {
                    case ComType.COMTYPE_RS232:
                    case ComType.COMTYPE_RS485:
                        value = value.ToUpper();
                        // Fields are positional: baud, parity letter, data bits, stop bits. For
                        // example "19200,e,7,2" becomes 19200 baud, parity 'E', 7 data bits and 2
                        // stop bits. Missing trailing fields keep their old values, and an empty
                        // or non-numeric first field throws FormatException.
                        string[] s_split = value.Split(",".ToCharArray());
                        if (s_split.Length >= 1)
                        {
                          int bds = System.Convert.ToInt32(s_split[0]);
                          if (bds > 0)
                            Config.Serial.BaudRate = bds;
                        }
                        if (s_split.Length >= 2)
                        {
                            char parity = s_split[1][0];
                            if (parity == 'N' || parity == 'E' || parity == 'O' || parity == 'M' || parity == 'S')
                                Config.Serial.Parity = (Parity)parity;
                        }
                        if (s_split.Length >= 3)
                        {
                            byte db = System.Convert.ToByte(s_split[2]);
                            if(db >= 5 && db <= 8 )
                                Config.Serial.DataBits = (Byte) db;
                        }
                        if (s_split.Length >= 4)
                        {
                            // Stop bits are parsed as a number and rounded by Convert.ToByte.
                            // "1.5" passes the range test and, with round-half-to-even, is stored
                            // as 2. Values of 0 or 3 and above are ignored.
                            float sb = System.Convert.ToSingle(s_split[3]);
                            if(sb > 0 && sb < 3)
                              Config.Serial.StopBits = (StopBits) System.Convert.ToByte(sb);
                        }
                        if (bOpen)
                            Config.Serial.SetConfig();
                        break;
                    case ComType.COMTYPE_ISDN:
                        // ISDN parameters are taken only while closed, matching
                        // ISDNConfig.SetConfig. The whole string is upper-cased, including the
                        // extension text. Numeric fields go through ToByte, so a value above 255
                        // throws OverflowException.
                        if (!bOpen)
                        {
                            value = value.ToUpper();
                            string[] s_split1 = value.Split(";".ToCharArray());
                            foreach (string settings in s_split1)
                            {
                                string[] s_split2 = settings.Split("=".ToCharArray());
                                if (s_split2.Length > 1)
                                {
                                    switch (s_split2[0])
                                    {
                                        case "OWNEXTENSION":
                                            Config.Isdn.OwnExtension = s_split2[1];
                                            break;
                                        case "CONTROLLER":
                                            Config.Isdn.Controller = System.Convert.ToByte(s_split2[1]);
                                            break;
                                        case "CIPVALUE":
                                            Config.Isdn.CIPValue = System.Convert.ToByte(s_split2[1]);
                                            break;
                                        case "CIPMASK":
                                            Config.Isdn.CIPMask = System.Convert.ToByte(s_split2[1]);
                                            break;
                                    }
                                }
                            }
                            Config.Isdn.SetConfig();
                        }
                        break;
                    case ComType.COMTYPE_WINSOCK_SERVER:
                    case ComType.COMTYPE_WINSOCK_CLIENT:
                        if (!bOpen)
                        {
                            // Only the key is upper-cased here, so the IP or host text keeps its
                            // case. Entries without "=" and unknown keys are skipped. For
                            // DualStack only the text "1" means true.
                            string[] s_split1 = value.Split(";".ToCharArray());
                            foreach (string settings in s_split1)
                            {
                                string[] s_split2 = settings.Split("=".ToCharArray());
                                if (s_split2.Length > 1)
                                {
                                    s_split2[0] = s_split2[0].ToUpper();
                                    switch (s_split2[0])
                                    {
                                        case "IP":
                                            Config.TcpIp.IP = s_split2[1];
                                            break;
                                        case "PORT":
                                            Config.TcpIp.Port = System.Convert.ToInt32(s_split2[1]);
                                            break;
                                        case "MAXSERVERCONNECTIONS":
                                            Config.TcpIp.MaxServerConnections = System.Convert.ToByte(s_split2[1]);
                                            break;
                                        case "FAMILY":
                                            Int16 family = System.Convert.ToInt16(s_split2[1]);
                                            if (family == 4 || family == 6)
                                                Config.TcpIp.Family = family;
                                            break;
                                        case "DUALSTACK":
                                            Config.TcpIp.DualStack = System.Convert.ToByte(s_split2[1]) == 1 ? true : false;
                                            break;
                                    }
                                }
                            }
                            Config.TcpIp.SetConfig(m_ComType);
                        }
                        break;
                    default:
                        break;
                }
                return;
            }
        }

        /// <summary>
        /// The getter needs both the local bOpen flag and a valid slot in SuperCom.
        /// </summary>
        public bool PortOpen
        {
            get
            {
                if (SuperCom.ComValid(cid) == 1 && bOpen == true)
                    return true;
                return false;
            }
            set
            {
                // The shutdown order matters. Data monitoring is switched off, which also clears
                // its flag, then jobs, the file queue and events are stopped before ComReset.
                // m_hCom is cleared even if the port was not open, so a new handle must be given
                // before reopening by handle.
                if (value == false)
                {
                    if (m_OwnPlugGuard)
                        PlugGuard = false;
                    if (bOpen)
                    {
                        if (m_DataMonitoring)
                            this.DataMonitoring = false;
                        this.JobProcessing = false;  // Force to finish all application jobs with this port
                        SuperCom.TFQ_Stop(cid);      // Force to stop file processing
                        if (m_events != null)
                            m_events.DisConnect();
                        SuperCom.ComReset(cid);
                    }
                    m_hCom = System.IntPtr.Zero;
                    bOpen = false;
                    m_ActivelyConnected = false;
                }
                else
                {
                    if (SuperCom.ComValid(cid) == 1 && bOpen == true)
                        return;

                    // Winsock parameters are pushed before ComInit, because TCPIPConfig.SetConfig
                    // works only while the slot is still invalid.
                    if (m_ComType == ComType.COMTYPE_WINSOCK_SERVER || m_ComType == ComType.COMTYPE_WINSOCK_CLIENT)
                    {
                        Config.TcpIp.SetConfig(m_ComType);
                        SuperCom.ComSetState(cid, 0, 0, 0, 0, 0);
                    }

                    // A handle given through hCom takes priority. Otherwise the slot opens by
                    // number, or by COMName when that is not empty.
                    if (m_hCom != System.IntPtr.Zero)
                        SuperCom.ComInithCom(cid, m_hCom);
                    else
                    {
                        if (m_COMName != "")
                           SuperCom.ComSetCOMName(SuperCom.CopyStringToZeroTerminatedBuffer(m_COMName));
                        SuperCom.ComInit(cid);
                    }
                    // Both checks must pass: a zero result code and a valid slot. If either fails,
                    // nothing is set and bOpen stays false, so the getter keeps reporting closed.
                    if (SuperCom.ComResult(cid) == 0 && SuperCom.ComValid(cid) == 1)
                    {
                        // 1533 is the default that init stores. Finding it unchanged means the
                        // mask was never assigned, so the live mask from SuperCom is adopted
                        // instead of the default.
                        if (m_EventMask == 1533)
                            m_EventMask = SuperCom.ComGetSetEventMask(cid, -1, 0);
                        ComType ct = m_ComType;
                        switch (ct)
                        {
		                    case ComType.COMTYPE_RS232:
                            case ComType.COMTYPE_RS485:
                            if (Config.Serial.BaudRate == 0)
                                Config.Serial.GetConfig();
                            Config.Serial.SetConfig();
                            break;

                        case ComType.COMTYPE_TAPI:
                            Config.Serial.SetConfig();
                            break;

                        case ComType.COMTYPE_ISDN:
                            SuperCom.ComSetState(cid, 0, 0, 0, 0, 0);
                            break;

                        case ComType.COMTYPE_WINSOCK_SERVER:
                        case ComType.COMTYPE_WINSOCK_CLIENT:
                            SuperCom.ComSetState(cid, 0, 0, 0, 0, 0);
                            break;
                        }
                        // A failure while applying the type-specific state resets the slot, and
                        // bOpen stays false.
                        if (SuperCom.ComResult(cid) == 0)
                        {
                            if (m_events == null)
                                m_events = new Events(cid, m_hWindowHandle, OnComm, OnFile, OnPlug, OnConnect, OnDataPacket, OnTerminal);
                            else
                                m_events.Connect();
                            // bOpen is set before the replays below because each of those setters
                            // acts only while bOpen is true. Moving this line later would make
                            // them store values without sending them.
                            bOpen = true;
                            if (m_OwnPlugGuard)
                                PlugGuard = true;
                            this.FIFOControl = m_FIFOControl;
                            if (m_EventChar < 0x100)
                                EventChar = m_EventChar;
                            SuperCom.ComSetXONXOFFChars(cid, (byte)m_XONChar, (byte)m_XOFFChar);
                            SuperCom.ComSetBufSize(cid, m_InBufferSize, m_OutBufferSize);
                            if (m_BreakState)
                                Break = value;
                            NullDiscard = m_NullDiscard;
                            ParityReplace = m_ParityReplace;
                            if(m_RThresholdChanged)
                              RThreshold = m_RThreshold;
                            if(m_SThresholdChanged)
                              SThreshold = m_SThreshold;
                            DataFilter = m_DataFilter;
                            if (false == SuperCom.BitsSet(m_EventMask, 0x100))
                                EventMask |= 0x100;
                            if (m_DataMonitoring)
                                this.DataMonitoring = true;
                        }
                        else
                        {
                            SuperCom.ComReset(cid);
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Values up to 0x8000 (32768) are accepted; larger ones are ignored. There is no lower
        /// limit. OnFile reports this size at action 9 for protocols 3, 4, 5, 6 and 8.
        /// </summary>
        public int YZMODEMBufferSize
        {
            get
            {
                return m_YZMODEMBuffer;
            }
            set
            {
                if (value <= 0x8000)                 
                    m_YZMODEMBuffer = value;
            }
        }

        public FileOptions FileOptions 
        {
            get
            {
                return m_FileOptions;
            }
            set
            {
                m_FileOptions = value;
            } 
        }

        /// <summary>
        /// Reading returns the error stored by the last finished transfer and resets it to 0, so a
        /// second read returns 0 until OnFile records a new error.
        /// </summary>
        public int FileError
        {
            get
            {
                int err = m_FileError;
                m_FileError = 0; // Read it automatically after reading property
                return err;
            }
            set
            {
                m_FileError = value;
            }
        }

        /// <summary>
        /// ComGetSetPriority receives no slot number, only the value by reference. m_Priority keeps
        /// the requested value, not any value SuperCom may hand back.
        /// </summary>
        public Priority Priority
        {
            get
            {
                return m_Priority;
            }
            set
            {
                byte pri = (byte)value;
                SuperCom.ComGetSetPriority(ref pri);
                m_Priority = value;
            }
        }

        /// <summary>
        /// The flag is stored only for numeric types 0 or 1 while open, or for TAPI while
        /// connected; otherwise the assignment is ignored. No SuperCom call is made here.
        /// </summary>
        public bool NullDiscard
        {
            get
            {
                return m_NullDiscard;
            }
            set
            {
                if( ((int)m_ComType <= 1 && bOpen) ||  
                    (m_ComType == ComType.COMTYPE_TAPI && Connect) )
                    m_NullDiscard = value;
            }
        }

        public string ParityReplace
        {
            get
            {
                return m_ParityReplace;
            }
            set
            {
                // Only the first character is kept. For example "?x" stores "?". Null or empty
                // input and the same type and state limits as NullDiscard cause the assignment to
                // be ignored.
                if (!string.IsNullOrEmpty(value))
                {
                    if (((int)m_ComType <= 1 && bOpen) || 
                        (m_ComType == ComType.COMTYPE_TAPI && Connect))
                        m_ParityReplace = new string(value[0], 1);
                }
            }
        }

        public bool YieldState
        {
            get
            {
                return SuperCom.ToBool(SuperCom.RS_GetYieldState());
            }
            set
            {
                if (value)
                    SuperCom.RS_SetYieldState(1);
                else
                    SuperCom.RS_SetYieldState(0);
            }
        }

        public FIFOControl FIFOControl
        {
            get
            {
                return m_FIFOControl;
            }
            // While open, the level goes straight to SuperCom as threshold 0x40, 0x80 or 0xC0. The
            // value is stored either way, and PortOpen reapplies it after every open.
            set
            {
            if (bOpen)
            {
                switch (value)
                {
                    case FIFOControl.SCOMM_FIFO_OFF:
                        SuperCom.ComDisableFIFO(cid);
                        break;
                    case FIFOControl.SCOMM_FIFO_LOW:
                        SuperCom.ComEnableFIFO(cid, 0x40);
                        break;
                    case FIFOControl.SCOMM_FIFO_MEDIUM:
                        SuperCom.ComEnableFIFO(cid, 0x80);
                        break;
                    case FIFOControl.SCOMM_FIFO_HIGH:
                        SuperCom.ComEnableFIFO(cid, 0xC0);
                        break;
                }
                }
                m_FIFOControl = value;
            }
        }

        public PortPresentMode PortPresentMode
        {
            get
            {
                return (PortPresentMode)m_PortPresentMode;
            }
            set
            {
                // Only the bits in 0x10000003 are kept. For example, 0x7 is stored as 0x3.
                m_PortPresentMode = (int)value & 0x10000003;
            }
        }

        /// <summary>
        /// Slots outside 0..254 report UNAVAILABLE. For serial types the hardware check runs only
        /// when the asked slot is itself serial. For other types the answer is BUSY if the slot is
        /// valid and READY otherwise, without probing anything.
        /// </summary>
        public PortPresent PortPresent(int Com)
        {
            PortPresent PresentCom = SYRAVIO.Comm.PortPresent.SCOMM_PORT_UNAVAILABLE;

            if (Com >= 0 && Com <= 254)
            {
                int com_type_Com1 = (int)m_ComType;

                if (com_type_Com1 >= 0 && com_type_Com1 <= 1)     // m_ComType == RS-232/RS-485
                {
                    com_type_Com1 = SuperCom.GetComType(Com);
                    if (com_type_Com1 >= 0 && com_type_Com1 <= 1) // specified Com = RS-232/RS-485
                    {
                        PresentCom = (PortPresent)SuperCom.ComPortPresent(Com);
                    }
                }
                else                    // some other than (m_ComType == RS-232/RS-485)     
                {
                    if (SuperCom.ComValid(Com) == 1 )
                    {
                        PresentCom = SYRAVIO.Comm.PortPresent.SCOMM_PORT_AVAILABLE_BUSY;
                    }
                    else
                    {
                        PresentCom = SYRAVIO.Comm.PortPresent.SCOMM_PORT_AVAILABLE_READY;
                    }
                }
            }
            return PresentCom;
        }

        public string ExtractNamedValue(string strNamedValues, string strName)
        {
            return SuperCom.GetStrVal(strNamedValues, strName);
        }

        /// <summary>
        /// Maps status codes 0 to 3 to text. Any other value, including negative error codes, gives
        /// "".
        /// </summary>
        public string PresentStatusToString(int PresentStatus)
        {
            switch (PresentStatus)
            {
                case 0:
                    return "UNAVAILABLE";
                case 0x03:
                    return "AVAILABLE";
                case 0x01:
                    return "AVAILABLE_READY";
                case 0x02:
                    return "AVAILABLE_BUSY";
            }
            return "";
        }

        /// <summary>
        /// The answer is a "KEY=VALUE;" string that starts as "CHECK=UNAVAILABLE;". ModeBits is
        /// masked to 0x10000001 before the query. Bit 0x2 of ModeBits asks for a second query that
        /// appends TYPE.
        /// </summary>
        public string PortPresentEx(int PortIdx, int ModeBits, string strCOMName)
        {
            int check;
            string strResult = "CHECK=UNAVAILABLE;";

            SuperCom.TCOMPRESENTDATAEX ext;
            ext = new SuperCom.TCOMPRESENTDATAEX();
            ext.dwFlags = ModeBits & 0x10000001;
            int com_type_Com1 = (int)m_ComType;
            int len = strCOMName.Length;

            // Probe mode: index -1 with an empty name returns only "COUNT=n;" from SuperCom, with
            // no CHECK part.
            if (PortIdx == -1 && len == 0)  //probe
            {
                int count;
                count = SuperCom.ComPortPresentEx(-1, com_type_Com1, IntPtr.Zero, ref ext);
                strResult = string.Format("COUNT={0};", count);
                return strResult;
            }

            if (com_type_Com1 >= 0 && com_type_Com1 <= 1)     // m_ComType == RS-232/RS-485
            {
                byte[] name = new byte[0x40];
                name[0] = 0;
                if (len > 0)
                {
                    SuperCom.CopyStringToByteArray(ref name, strCOMName);
                    PortIdx = -1;
                }
                check = SuperCom.ComPortPresentEx(PortIdx, com_type_Com1, name, ref ext);
                if (check > 0 && check <= 3)
                {
                    strResult = "CHECK=" + PresentStatusToString(check) + ";";
                    if (name[0] != 0)
                        strResult += "NAME=" + SuperCom.ByteArrayToString(name) + ";";

                    // The second query reuses the name buffer and adds flag 0x2. Its answer
                    // overwrites name, and TYPE is added only if the result is 1..3 and the buffer
                    // is not empty.
                    if (name[0] != 0 && (ModeBits & 0x2) != 0)
                    {
                        ext.dwFlags |= 0x2;
                        check = SuperCom.ComPortPresentEx(-1, com_type_Com1, name, ref ext);
                        if (check > 0 && check <= 3 && name[0] != 0)
                            strResult += "TYPE=" + SuperCom.ByteArrayToString(name) + ";";
                    }
                }
            }
            else
            {                                                 // some other than (m_ComType == RS-232/RS-485)     
                check = SuperCom.ComPortPresentEx(PortIdx, com_type_Com1, IntPtr.Zero, ref ext);
                if (check > 0 && check <= 3)
                    strResult = "CHECK=" + PresentStatusToString(check) + ";";
            }
            return strResult;
        }

        public bool TCPNoDelay
        {
            get
            {
                return SuperCom.GetTCPNoDelay(cid);
            }
            set
            {
                SuperCom.SetTCPNoDelay(cid, value);
            }
        }

        public int InputLen
        {
            get
            {
                return m_Inputlen;
            }
            set
            {
                m_Inputlen = value;
            }
        }

        /// <summary>
        /// Holds the byte count of the last Input read and resets to 0 on reading. For example,
        /// reading Input with 40 bytes waiting makes InputCount return 40 once, then 0.
        /// </summary>
        public int InputCount
        {
            get
            {
                int count = m_InputCount;
                m_InputCount = 0; // Read it automatically after reading property
                return count;
            }
        }

        public int OutputCount
        {
            get
            {
                int count = m_OutputCount;
                m_OutputCount = 0; // Read it automatically after reading property
                return count;
            }
        }

        public InputMode InputMode 
        {
            get 
            {
                return m_InputMode;
            }
            set 
            {
                m_InputMode = value;
            }
        }

        /// <summary>
        /// Reads InputLen bytes, or everything currently waiting when InputLen is 0. The array's
        /// length equals the bytes actually read, and it is empty while closed.
        /// </summary>
        public byte[] Input
        {
            get
            {
                byte[] Data;
                int count = m_Inputlen;
                if (count == 0)
                    count = InBufferCount;
                m_InputCount = ComInput(out Data, count);
                return Data;
            }
        }

        public string InputString
        {
            get
            {
                if (m_InputMode == InputMode.comInputModeHexString)
                    return SuperCom.ByteToHexString(this.Input);
                return SuperCom.ByteArrayToString(this.Input);
            }
        }

        public int InTimeOut 
        { 
            get 
            {
                return m_InTimeout;
            } 
            set 
            {
                m_InTimeout = value;
            } 
        }

        /// <summary>
        /// Ignored while closed. The string becomes bytes through SuperCom.StringToByteArray and is
        /// sent by the Output setter, which also updates OutputCount.
        /// </summary>
        public string OutputString
        {
            set
            {
                if (bOpen)   
                {
                    byte[] ChrBuff = SuperCom.StringToByteArray(value);
                    this.Output = ChrBuff;
                }
            }
        }

        public int OutTimeOut
        {
            get
            {
                return m_OutTimeout;
            }
            set
            {
                m_OutTimeout = value;
            }
        }

        public byte[] Output
        {
            set
            {
                m_OutputCount = ComOutput(value, value.Length);
            }
        }

        /// <summary>
        /// With InTimeOut 0 the read goes through ComReadEx; otherwise ReadBuffer waits up to
        /// InTimeOut. Count 0 or a closed port gives an empty array and 0.
        /// </summary>
        public int ComInput(out byte[] Buffer, int Count)
        {
            int ret = 0;
            if (Count > 0 && bOpen)
            {
                Buffer = new byte[Count];
                if (m_InTimeout == 0 )
                    ret = SuperCom.ComReadEx(cid, Buffer, Count);
                else
                    ret = SuperCom.ReadBuffer(cid, Buffer, 0, m_InTimeout, Count);
                // The buffer is shrunk to what arrived. For example, asking for 100 bytes with 40
                // received returns a 40-byte array and 40.
                System.Array.Resize<byte>(ref Buffer, ret);
            }
            else
                Buffer = new byte[0];
            return ret;
        }

        /// <summary>
        /// Count is cut to the array length, so Count 10 with a 4-byte array writes 4 bytes. With
        /// OutTimeOut 0 ComWriteEx is used; otherwise WriteBuffer waits up to OutTimeOut. The
        /// result is the number of bytes SuperCom reports written.
        /// </summary>
        public int ComOutput(byte[] Buffer, int Count)
        {
            int ret = 0;
            if (Count > 0 && bOpen)
            {
                if (Count > Buffer.Length)
                    Count = Buffer.Length;
                if (m_OutTimeout == 0)
                    ret = SuperCom.ComWriteEx(cid, Buffer, Count);
                else
                    ret = SuperCom.WriteBuffer(cid, Buffer, ret, m_OutTimeout, Count);
            }
            return ret;
        }

        public int InBufferSize
        {
            get
            {
                if (bOpen)
                    m_InBufferSize = SuperCom.ComBufSize(cid, 0);
                return m_InBufferSize;
            }
            // The value is multiplied by BufferScale. With scale 1024, InBufferSize = 8 stores
            // 8192. While open, the current output size is read first so both sizes go to
            // ComSetBufSize. Changing BufferScale later does not rescale stored sizes.
            set
            {
                m_InBufferSize = value * m_BufferScale;

                if (bOpen)
                {
                    m_OutBufferSize = SuperCom.ComBufSize(cid, 1);
                    SuperCom.ComSetBufSize(cid, m_InBufferSize, m_OutBufferSize);
                }
            }
        }

        public int OutBufferSize
        {
            get
            {
                if(bOpen)
                    m_OutBufferSize = SuperCom.ComBufSize(cid, 1);
                return m_OutBufferSize;
            }
            set
            {
                m_OutBufferSize = value * m_BufferScale;

                if (bOpen)
                {
                    m_InBufferSize = SuperCom.ComBufSize(cid, 0);
                    SuperCom.ComSetBufSize(cid, m_InBufferSize, m_OutBufferSize);
                }
            }
        }

        public int BufferScale
        {
            get
            {
                return m_BufferScale;
            }
            set
            {
                m_BufferScale = value;
            }
        }

        public int InBufferCount
        {
            get
            {
                if (bOpen)
                    return SuperCom.ComBufCount(cid, 0);
                return 0;
            }
            // Any assigned value clears the whole receive buffer. InBufferCount = 5 empties it
            // just as 0 does. The same holds for OutBufferCount and the Ex aliases.
            set
            {
                if (bOpen)
                    SuperCom.ComBufClear(cid, 0);
            }
        }

        public int OutBufferCount
        {
            get
            {
                if (bOpen)
                    return SuperCom.ComBufCount(cid, 1);
                return 0;
            }
            set
            {
                if (bOpen)
                    SuperCom.ComBufClear(cid, 1);
            }
        }

        public int InBufferCountEx
        {
            get
            {
                return InBufferCount;
            }
            set
            {
                InBufferCount = value;
            }
        }

        public int OutBufferCountEx
        {
            get
            {
                return OutBufferCount;
            }
            set
            {
                OutBufferCount = value;
            }
        }

        public bool CTSHolding
        {
            get
            {
                if (!bOpen)
                    return false;
                if (SuperCom.ComStateCTS(cid) == 1)
                    return true;
                return false;
            }
        }

        public bool DSRHolding
        {
            get
            {
                if (!bOpen)
                    return false;
                if (SuperCom.ComStateDSR(cid) == 1)
                    return true;
                return false;
            }
        }

        public bool IgnoreDCD
        {
            get
            {
                return m_IgnoreDCD;
            }
            set
            {
                m_IgnoreDCD = value;
            }
        }

        /// <summary>
        /// IgnoreDCD forces false even when carrier is present. Connected applies the same rule for
        /// the two serial types.
        /// </summary>
        public bool CDHolding
        {
            get
            {
                 if (bOpen && !m_IgnoreDCD && SuperCom.RS_Carrier(cid) == 1 )
                    return true;
                 return false;
            }
        }

        public bool RTSEnable
        {
            get
            {
                if (!bOpen)
                    return false;
                return SuperCom.ToBool(SuperCom.ComStateRTS(cid));
            }
            // RTSEnable and DTREnable change the line only while open and when the handshake
            // setting is numeric 0. Under any other handshake the assignment is ignored.
            set
            {
                if (bOpen && (int)Config.Serial.Flow == 0)
                {
                    if (value == true)
                        SuperCom.ComRTSOn(cid);
                    else
                        SuperCom.ComRTSOff(cid);
                }
            }
        }

        public bool DTREnable
        {
            get
            {
                if (!bOpen)
                    return false;
                return SuperCom.ToBool(SuperCom.ComStateDTR(cid));
            }
            set
            {
                if (bOpen && (int)Config.Serial.Flow == 0)
                {
                    if (value == true)
                        SuperCom.ComDTROn(cid);
                    else
                        SuperCom.ComDTROff(cid);
                }
            }
        }

        public int TAPIDeviceId
        {
            get
            {
                return m_TAPIDeviceId;
            }
            set
            {
                m_TAPIDeviceId = value;
            }
        }
        /// <summary>
        /// Index -1 with null buffers makes RS_TAPIGetDeviceName return the number of devices. The
        /// TAPIDeviceName setter uses the same call.
        /// </summary>
        public int TAPIDeviceCount
        {
            get
            {
                return SuperCom.RS_TAPIGetDeviceName(cid, -1, System.IntPtr.Zero, System.IntPtr.Zero);
            }
        }
        public string TAPIDeviceName
        {
            get
            {
                string s = "";
                byte[] pszDeviceName = new byte[1024];
                int dwLength = 1024;

                if (SuperCom.RS_TAPIGetDeviceName(cid, m_TAPIDeviceId, pszDeviceName, ref dwLength) != -1)
                    SuperCom.CopyByteArrayToString(ref s, pszDeviceName);
                return s;
            }
            // Searches devices 0..count-1 for an exact, case-sensitive name match and stores its
            // index. Without a match the id becomes -1, and Connect then dials with
            // ModemInitString instead of "TAPI:" plus the id.
            set
            {
                int i;
                string s = "";
                byte[] pszDeviceName = new byte[1024];
                int dwLength;
                int count = SuperCom.RS_TAPIGetDeviceName(cid, -1, System.IntPtr.Zero, System.IntPtr.Zero);
                m_TAPIDeviceId = -1;
                for (i = 0; i < count && m_TAPIDeviceId == -1; i++)
                {
                    dwLength = pszDeviceName.Length;
                    if (-1 != SuperCom.RS_TAPIGetDeviceName(cid, i, pszDeviceName, ref dwLength))
                    {
                        s = "";
                        SuperCom.CopyByteArrayToString(ref s, pszDeviceName);
                        if (value.Equals(s))
                            m_TAPIDeviceId = i;
                    }
                }
            }
        }

        public int ConnectTimeout
        {
            get
            {
                return m_ConnectTimeout;
            }
            set
            {
                m_ConnectTimeout = value;
            }
        }

        public int ModemTimeout
        {
            get
            {
                return ConnectTimeout;
            }
            set
            {
                ConnectTimeout = value;
            }
        }

        public string ConnectAddress
        {
            get
            {
                return m_ConnectAddress;
            }
            set
            {
                m_ConnectAddress = value;
            }
        }

        public string ModemPhoneNumber
        {
            get
            {
                return ConnectAddress;
            }
            set
            {
                ConnectAddress = value;
            }
        }

        public string ModemInitString
        {
            get
            {
                return m_ModemInitString;
            }
            set
            {
                m_ModemInitString = value;
            }

        }

        /// <summary>
        /// Any assigned value clears the text by zeroing its first byte; the value itself is not
        /// stored.
        /// </summary>
        public string ModemResult
        {
            get
            {
                string s = "";
                SuperCom.CopyByteArrayToString(ref s, pszModemResult);
                return s;
            }
            set
            {
                pszModemResult[0] = 0;
            }

        }

        public ConnectMode ConnectMode
        {
            get
            {
                return m_ConnectMode;
            }
            set
            {
                m_ConnectMode = value;
            }
        }

        public string ConnectResult
        {
            get
            {
                return ModemResult;
            }
            set
            {
                pszModemResult[0] = 0;
            }
        }

        /// <summary>
        /// For numeric types 0 and 1 the port counts as connected only after Connect = true, with
        /// IgnoreDCD off and carrier present. Other types need only carrier.
        /// </summary>
        public bool Connected 
        {
            get 
            {
                if (bOpen)
                {
                    if ((int)m_ComType < 2)
                    {
                        if (!m_IgnoreDCD && m_ActivelyConnected && SuperCom.RS_Carrier(cid) == 1)
                            return true;
                    }
                    else
                    {
                        if (SuperCom.RS_Carrier(cid) == 1)
                            return true;
                    }
                }
                return false;
            }
        }

        public bool Connecting
        {
            get
            {
                bool bRet = false;

                if (bOpen && SuperCom.RS_ConnectState(cid) != 0)
                    bRet = true;
                return bRet;
            }
        }

        public bool Connect 
        {
            get 
            {
                return Connected;
            }
            // Needs the port open, since the connect call uses the Events object made on open.
            // m_ActivelyConnected is set before the early exits, so a request that finds a
            // connection already in progress or made still marks this side as the initiator.
            set 
            {
                if (bOpen)
                {
                    if (value == true)
                    {
                        m_ActivelyConnected = true;
                        if (Connecting == true)
                        {
                            SuperCom.CopyStringToByteArray(ref pszModemResult, "CONNECTING ALREADY");
                            return;
                        }

                        if (Connected == true)
                        {
                            SuperCom.CopyStringToByteArray(ref pszModemResult, "CONNECTED ALREADY");
                            return;
                        }

                        // For TAPI with a selected device the init string becomes "TAPI:" plus the
                        // id, for example "TAPI:2". Otherwise ModemInitString is used. The byte
                        // buffers are one byte longer than the text to leave room for a
                        // terminating zero.
                        string init_string;
                        if (m_ComType == ComType.COMTYPE_TAPI && m_TAPIDeviceId != -1)
                            init_string = "TAPI:" + m_TAPIDeviceId.ToString();
                        else
                            init_string = m_ModemInitString;

                        byte[] init = new byte[init_string.Length + 1];
                        SuperCom.CopyStringToByteArray(ref init, init_string);
                        byte[] number = new byte[m_ConnectAddress.Length + 1];
                        SuperCom.CopyStringToByteArray(ref number, m_ConnectAddress);
                        pszModemResult[0] = 0;

                        // ConnectMode numeric 0 passes 1 as the last argument, and any other mode
                        // passes 0. The result text is cleared first, so ModemResult shows only
                        // this attempt's outcome.
                        byte timeout = (int)m_ConnectMode == 0 ? (byte)1 : (byte)0;
                        SuperCom.RS_ConnectEx(cid, m_ConnectTimeout, (byte)1, pszModemResult, m_events.m_eventOnConnect.UserEventProc, init, number, timeout);
                    }
                    else
                    {
                        // Disconnecting first stops file transfers, which clears the transfer
                        // queue, and hangs up only if a connection is pending or made.
                        FileReceive = false;
                        FileTransmit = false;
                        if (SuperCom.RS_ConnectState(cid) != 0 || Connected == true)
                            SuperCom.RSH_HangUp(cid);
                        m_ActivelyConnected = false;
                    }
                }
            } 
        }

        public bool ModemConnect
        {
            get
            {
                return Connect;
            }
            set
            {
                Connect = value;
            }
        }

        public string AsciiFileName
        {
            get
            {
                return m_FileName;
            }
            set
            {
                m_FileName = value;
            }
        }

        public long FileSize
        {
            get
            {
                return m_FileSize;
            }
        }

        /// <summary>
        /// A missing trailing separator is added as a backslash. "C:\In" becomes "C:\In\", while
        /// "data/" is kept as is. GetDownloadPath joins names onto this text directly.
        /// </summary>
        public string FileDownLoadDir
        {
            get
            {
                return m_DownLoadDir;
            }
            set
            {
                if (value.EndsWith("\\") == true || value.EndsWith("/") == true)
                   m_DownLoadDir = value;
                else
                    m_DownLoadDir = value + "\\";
            }
        }

        public Protocol Protocol
        {
            get
            {
                return m_Protocol;
            }
            // The low byte is the protocol and the high byte holds option bits. For example 0x3005
            // gives protocol 5 with options 0x3000. Protocols above 18 or equal to 17 are
            // rejected, and both fields keep their old values.
            set
            {
                int prot = (int)value;
                short options = (short)(prot & 0xFF00);
                prot = prot & 0xFF;

                if (prot >= 0 && prot <= 18 && prot != 17)
                {
                    m_Protocol = (Protocol)prot;
                    m_ProtocolFileOptions = options;
                }
            }
        }

        public bool FileTransmit
        {
            get
            {
                if (!bOpen)
                    return false;
                if (TFQFileCount > 0)
                    return true;
                return false;
            }
            // Setting true needs a non-empty AsciiFileName that opens for reading; otherwise it
            // returns without queuing anything. Setting false clears the whole transfer queue. The
            // getter reports true while the queue is not empty.
            set
            {
                if (bOpen)
                {
                    if (value == true)
                    {
                        if (m_FileName != "")
                        {
                            byte[] sFileName = SuperCom.StringToFileAnsiBuffer(m_FileName);
                            if (!IsFileAccessible(sFileName))
                                return;

                            SuperCom.RS_TXFileEx(cid, (Int16)(int)m_Protocol, sFileName, m_events.m_eventOnFile.UserEventProc);
                        }
                    }
                    else
                        TFQFileCount = 0;
                }
            }
        }

        public bool FileReceive
        {
            get
            {
                if (TFQFileCount > 0)
                    return true;
                return false;
            }
            // Unlike transmit, receiving may start with an empty file name, and no access check is
            // made. Setting false clears the same queue used for transmit.
            set
            {
                if (bOpen)
                {
                    if (value == true)
                    {
                        byte[] sFileName = SuperCom.StringToFileAnsiBuffer(m_FileName);
                        Int16 mode = (Int16)((int)m_Protocol);
                        // For extended XMODEM modes the 0x3000 option bits are added to the mode
                        // when they are set in either the Protocol option byte or FileOptions.
                        if (SuperCom.IsExtXMODEM(mode))   // Zvlastni sance pro nastaveni kvuli vzestupne kompatibilite
							if (SuperCom.BitsSet(m_ProtocolFileOptions, 0x3000) || SuperCom.BitsSet((int)m_FileOptions, 0x3000))
							mode = (short)(mode | 0x3000);
						SuperCom.RS_RXFileEx(cid, mode, sFileName, m_events.m_eventOnFile.UserEventProc);
                    }
                    else
                        TFQFileCount = 0;
                }
            }
        }

        public bool JobProcessing
        {
            get
            {
                return Connecting || FileReceive || FileTransmit || DPCollect 
                       || SuperCom.TFQ_StopStatus(CommId) 
                       || SuperCom.RS_JobProcessing(CommId) != 0;
            }
            // Any assigned value, true or false, stops all jobs. It signals the queue to stop,
            // ends file transfers, packet collection and the connection, then waits a single 50 ms
            // if anything still reports activity. There is no loop.
            set
            {
                SuperCom.TFQ_TriggerStop(CommId);    // SuperCom: Signal to stop processing (transmiting,receiving file) and report status
                this.FileReceive = false;            // Request to stop all CommClass: File Receive
                this.FileTransmit = false;           // Request to stop all CommClass: File Transmit
                this.DPCollect = false;              // Request to stop all CommClass: Data Packet
                this.Connect = false;                // Request to stop all CommClass: connection
                if(this.Connecting || this.Connect || this.FileReceive || this.FileTransmit || this.DPCollect)
                    SuperCom.RS_Delay(50);           // Go for a while ...
            }
        }

        public int TFQFileCount
        {
            get
            {
                if (bOpen)
                    return SuperCom.TFQ_QueueCount(cid);
                return 0;
            }
            set
            {
                if (bOpen)
                    SuperCom.TFQ_Clear(cid);
            }
        }

        public long TFQFileSize
        {
            get
            {
                if (bOpen)
                    return SuperCom.TFQ_QueueFileSize(cid);
                return 0;
            }
        }

        //! Elapsed time of the last file transfer; setting it resets the measurement.
        public int Duration
        {
            get
            {
                return m_Duration.Elapsed;
            }
            // Any assigned value resets both the start time and the elapsed time to zero.
            set
            {
                m_Duration.Start = m_Duration.Elapsed = 0;
            }
        }

        /// <summary>
        /// The name is rebuilt byte by byte up to the first zero, each byte becoming the char with
        /// the same code. Opening it as text and closing it again checks read access. Any exception
        /// prints its message and returns false.
        /// </summary>
        private bool IsFileAccessible(byte[] pszFileName)
        {
            string strFileName = "";
            for (int i = 0; i < pszFileName.Length; i++)
            {
                if (0 == pszFileName[i])
                    break;
                else
                    strFileName += ((char)pszFileName[i]).ToString();
            }
            if (String.IsNullOrEmpty(strFileName))
                return false;

            try
            {
                FileInfo f = new FileInfo(strFileName);
                using (StreamReader s = f.OpenText())
                {
                    s.Close();
                }
            }
            catch (Exception e)
            {
                Console.WriteLine(e.Message);
                return false;
            }
            return true;
        }

        /// <summary>
        /// Copies the name into a 0x200-byte buffer before the check. An empty AsciiFileName
        /// returns false at once.
        /// </summary>
        public bool IsFileAccessible()
        {
            if (m_FileName != "")
            {
                byte[] sFileName = new byte[0x200];
                SuperCom.CopyStringToByteArray(ref sFileName, m_FileName);
                return IsFileAccessible(sFileName);
            }
            return false;
        }

        /// <summary>
        /// GetProtFlags and SetProtFlags only read and write the stored values; they take effect at
        /// the next OnFile action 3.
        /// </summary>
        public void GetProtFlags(ref int Flags, ref int Data, ref int FlagsEx, ref int DataEx)
        {
            // Get protocol flags
            Flags = m_ProtFlags.Flags;
            Data = m_ProtFlags.Data;
            FlagsEx = m_ProtFlags.FlagsEx;
            DataEx = m_ProtFlags.DataEx;
        }

        public void SetProtFlags(int Flags, int Data, int FlagsEx, int DataEx)
        {
            // Set protocol flags
            m_ProtFlags.Flags = Flags;
            m_ProtFlags.Data = Data;
            m_ProtFlags.FlagsEx = FlagsEx;
            m_ProtFlags.DataEx = DataEx;
        }

        public DataFilter DataFilter
        {
            get
            {
                return m_DataFilter;
            }
            // The filter is sent to SuperCom on every assignment, even while closed. PortOpen
            // reapplies it after opening, and OnComm reapplies it when a Winsock carrier event
            // arrives.
            set
            {
                m_DataFilter = value;
                if (m_DataFilter != DataFilter.FilterOff)
                    SuperCom.ComFilterInit(cid, (int)m_DataFilter, 1);
                else
                    SuperCom.ComFilterInit(cid, 0, 2);
            }
        }

        /// <summary>
        /// Merges FileOptions into the event's ExtFileOptions. ZMODEM changes it only when the
        /// event's ProtFlags has bit 0x80. Extended XMODEM always gets the options OR-ed in, and
        /// other protocols are left as they are.
        /// </summary>
        private void SetFileFlags(OnFileEventArgs e)
        {
            if (SuperCom.IsZMODEM(e.Protocol))
            {
                if (SuperCom.BitsSet(e.ProtFlags, 0x80))
                {
                    if (SuperCom.BitsSet((int)m_FileOptions, 0x20))
                    {
                        // When FileOptions has bit 0x20, options that also match 0xCF replace
                        // ExtFileOptions entirely, and otherwise they are OR-ed in. Without 0x20
                        // in FileOptions, bit 0x20 is removed from the event.
                        if (SuperCom.BitsSet((int)m_FileOptions, 0xCF))
                            e.ExtFileOptions = (int)m_FileOptions;
                        else
                            e.ExtFileOptions = SuperCom.SetBits(e.ExtFileOptions, (int)m_FileOptions);
                    }
                    else
                    {
                        e.ExtFileOptions = SuperCom.ClearBits(e.ExtFileOptions, 0x20);
                    }
                }
            }
            else if (SuperCom.IsExtXMODEM(e.Protocol))
            {
                e.ExtFileOptions = SuperCom.SetBits(e.ExtFileOptions, (int)m_FileOptions);
            }
        }

        /// <summary>
        /// Uses the hCom getter, so while open it passes the live handle from SuperCom rather than
        /// the stored one.
        /// </summary>
        public IntPtr GetShareablehCom(SHARED_HANDLE_INFO Info)
        {
            return SuperCom.ComShareableHandle(this.hCom, Info);
        }

        public IntPtr GetShareableHandle(IntPtr hConnection, SHARED_HANDLE_INFO Info)
        {
            return SuperCom.ComShareableHandle(hConnection, Info);
        }

        public string DataMonitoringName 
        {
            get
            {
                return m_DataMon_FileName;
            }
            set
            {
                m_DataMon_FileName = value;
            }
        }

        public int DataMonitorOptions 
        {
            get
            {
                return m_DataMonitorOptions;
            }
            set
            {
                m_DataMonitorOptions = value;
            }
        }

        public bool DataMonitoring 
        {
            get
            {
                return m_DataMonitoring;
            }
            // The flag is stored on every assignment, but monitoring starts or stops only while
            // open. PortOpen restarts it after opening. Closing the port switches it off and
            // clears the flag, so it must be set again for the next session.
            set
            {
                m_DataMonitoring = value;
                if (value == true)
                {
                    if (this.bOpen)
                        StartDataMonitoring(m_DataMon_FileName);
                }
                else
                {
                    if (this.bOpen)
                        StopDataMonitoring();
                }
            }
        }

        /// <summary>
        /// Two SuperCom calls: the first fills size with the required length, the second copies the
        /// data into a buffer of that size. Bytes are turned into chars up to size or the first
        /// zero. Any assigned value clears the buffer while open.
        /// </summary>
        public string DataMonitoringData 
        {
            get
            {
                int size = 0;
                // allocate buffer len from SuperCom DataMonitoring buffer
                if (this.bOpen && 0 != SuperCom.RS_MonitorData(cid, 4, System.IntPtr.Zero, ref size) && size > 0)
                {
                    byte[] data = new byte[size];
                    if (0 != SuperCom.RS_MonitorData(cid, 3, data, ref size) && size > 0)
                    {
                        // convert data (bytes) to string
                        string tmp = "";
                        for (int i = 0; i < size && data[i] != 0; i++)
                            tmp += Convert.ToChar(data[i]);
                        return tmp;
                    }
                }
                return "";
            }
            set
            {
                // Clear SuperCom DataMonitoring buffer
                if (this.bOpen)
                    SuperCom.RS_MonitorData(cid, 5, System.IntPtr.Zero, System.IntPtr.Zero);
            }
        }

        /// <summary>
        /// The options are passed by reference. An empty file name sends a null pointer instead of
        /// a name. init sets the default name to SCom_Trace.txt in the temp folder.
        /// </summary>
        private void StartDataMonitoring(string sFileName)
        {
            int options = m_DataMonitorOptions;
            if (sFileName.Length == 0)
                SuperCom.RS_MonitorData(cid, 1, System.IntPtr.Zero, ref options);
            else
            {
                byte[] Buffer = SuperCom.StringToByteArray(sFileName);
                SuperCom.RS_MonitorData(cid, 1, Buffer, ref options);
            }
        }

        private void StopDataMonitoring()
        {
            SuperCom.RS_MonitorData(cid, 0, System.IntPtr.Zero, System.IntPtr.Zero);
        }

        /// <summary>
        /// The getter and setter use different fields. The getter returns the last trigger
        /// recognised by TriggerSignaled, while the setter only stages bytes for the next
        /// TriggerAction ADD or DEL. Reading back after setting does not return the staged bytes.
        /// </summary>
        public byte[] Trigger
        {
            get
            {
                byte[] retTrigger;
                lock (m_LockTrigger)
                    retTrigger = m_Trigger;
                return retTrigger;
            }
            set
            {
                lock (m_LockTrigger) // set new trigger only
                    m_TriggerToSet = value;
            }
        }

        /// <summary>
        /// Asks SuperCom for a signalled trigger in a 1024-byte buffer with flag 0x80000. The match
        /// is checked against ZMODEM, then KERMIT, then EXMODEM, and anything else counts as a user
        /// trigger. There is no bOpen check.
        /// </summary>
        public TriggerSignaled TriggerSignaled
        {
            get
            {
                Int32 buflen = 1024;
                byte[] buffer = new byte[buflen];
                TriggerSignaled tRet = TriggerSignaled.SCOMM_TRIGGER_IS_NONE;

                if (SuperCom.RS_WaitString(cid, buffer, ref buflen, System.IntPtr.Zero, System.IntPtr.Zero, System.IntPtr.Zero,
                    0x80000) > 0 && buflen > 0)
                {
                    if (1 == SuperCom.TriggerIsZMODEM(buffer, buflen))
                        tRet = TriggerSignaled.SCOMM_TRIGGER_IS_ZMODEM;
                    else if (1 == SuperCom.TriggerIsKERMIT(buffer, buflen))
                        tRet = TriggerSignaled.SCOMM_TRIGGER_IS_KERMIT;
                    else if (1 == SuperCom.TriggerIsEXMODEM(buffer, buflen))
                        tRet = TriggerSignaled.SCOMM_TRIGGER_IS_EXMODEM;
                    else
                        tRet = TriggerSignaled.SCOMM_TRIGGER_IS_USER;
                    // Only m_Trigger is replaced here, with a copy of exactly buflen bytes, so a
                    // trigger staged in m_TriggerToSet survives a signal.
                    lock (m_LockTrigger) // won't touch m_TriggerToSet!
                    {
                        m_Trigger = new byte[buflen];
                        for (Int32 i = 0; i < buflen; i++)
                            m_Trigger[i] = buffer[i];
                    }
                }
                return tRet;
            }
        }

        /// <summary>
        /// Ignored while closed. Each case fills a 64-byte buffer and adds or removes the matching
        /// trigger. CLEAR calls RS_WaitString with flag 0x40000 instead.
        /// </summary>
        public TriggerAction TriggerAction
        {
            set
            {
                if (bOpen)
                {
                    byte[] buffer = new byte[64];
                    Int32 buflen;
                    switch (value)
                    {
                        case TriggerAction.SCOMM_TRIGGER_ADD_ZMODEM:
                            // buflen is set back to 64 before every fetch because each call
                            // overwrites it with the actual length. ZMODEM registers two
                            // sequences, 1 and 2.
                            buflen = 64;
                            SuperCom.TriggerGetZMODEM(1, buffer, ref buflen);
                            SuperCom.TriggerAdd(cid, buffer, buflen);
                            buflen = 64;
                            SuperCom.TriggerGetZMODEM(2, buffer, ref buflen);
                            SuperCom.TriggerAdd(cid, buffer, buflen);
                            break;
                        case TriggerAction.SCOMM_TRIGGER_DEL_ZMODEM:
                            buflen = 64;
                            SuperCom.TriggerGetZMODEM(1, buffer, ref buflen);
                            SuperCom.TriggerDel(cid, buffer, buflen);
                            buflen = 64;
                            SuperCom.TriggerGetZMODEM(2, buffer, ref buflen);
                            SuperCom.TriggerDel(cid, buffer, buflen);
                            break;
                        case TriggerAction.SCOMM_TRIGGER_ADD_KERMIT:
                            buflen = 64;
                            SuperCom.TriggerGetKERMIT(buffer, ref buflen);
                            SuperCom.TriggerAdd(cid, buffer, buflen);
                            break;
                        case TriggerAction.SCOMM_TRIGGER_DEL_KERMIT:
                            buflen = 64;
                            SuperCom.TriggerGetKERMIT(buffer, ref buflen);
                            SuperCom.TriggerDel(cid, buffer, buflen);
                            break;
                        case TriggerAction.SCOMM_TRIGGER_ADD_EXMODEM:
                            buflen = 64;
                            SuperCom.TriggerGetEXMODEM(buffer, ref buflen);
                            SuperCom.TriggerAdd(cid, buffer, buflen);
                            break;
                        case TriggerAction.SCOMM_TRIGGER_DEL_EXMODEM:
                            buflen = 64;
                            SuperCom.TriggerGetEXMODEM(buffer, ref buflen);
                            SuperCom.TriggerDel(cid, buffer, buflen);
                            break;
                        // Empty or null staged bytes make ADD and DEL do nothing. After use, the
                        // stage is reset to an empty array, so a second ADD without a new Trigger
                        // assignment does nothing.
                        case TriggerAction.SCOMM_TRIGGER_ADD:
                            lock (m_LockTrigger) 
                            {
                                if (m_TriggerToSet != null && m_TriggerToSet.Length != 0)
                                {
                                    SuperCom.TriggerAdd(cid, m_TriggerToSet, m_TriggerToSet.Length);
                                    m_TriggerToSet = new byte[0];
                                }
                            }
                            break;
                        case TriggerAction.SCOMM_TRIGGER_DEL:
                            lock (m_LockTrigger)
                            {
                                if(m_TriggerToSet != null && m_TriggerToSet.Length != 0)
                                {
                                    SuperCom.TriggerDel(cid, m_TriggerToSet, m_TriggerToSet.Length);
                                    m_TriggerToSet = new byte[0];
                                }
                            }
                            break;
                        case TriggerAction.SCOMM_TRIGGER_CLEAR:
                            SuperCom.RS_WaitString(cid, System.IntPtr.Zero, System.IntPtr.Zero, System.IntPtr.Zero, System.IntPtr.Zero, System.IntPtr.Zero, 0x40000);
                            break;
                        default:
                            break;
                    }
                }
            }
        }

        /// <summary>
        /// DPStart and DPStop must stay non-null arrays: the packet thread reads their Length on
        /// every call. init sets both to empty arrays.
        /// </summary>
        public byte[] DPStart
        {
            get
            {
                return m_DPStart;
            }
            set
            {
                m_DPStart = value;
            }
        }
        public byte[] DPStop
        {
            get
            {
                return m_DPStop;
            }
            set
            {
                m_DPStop = value;
            }
        }
        public int DPTimeout
        {
            get
            {
                return m_DPTimeout;
            }
            set
            {
                m_DPTimeout = value;
            }
        }
        public int DPLimitLen
        {
            get
            {
                return m_DPLimitLen;
            }
            set
            {
                m_DPLimitLen = value;
            }
        }
        /// <summary>
        /// Setting true starts collection only while open. It creates the worker thread or restarts
        /// an idle one, then m_DPCollect takes the thread's running state. Setting false stops and
        /// releases the thread, so the next start builds a new one.
        /// </summary>
        public bool DPCollect
        {
            get
            {
                return m_DPCollect;
            }
            set
            {
                if (value)
                {
                    if (this.bOpen)
                    {
                        m_DPCollect = true;
                        if (m_MyDPThread == null)
                            m_MyDPThread = new MyDPThread(this);
                        else
                            m_MyDPThread.ReStart();
                        if (m_MyDPThread != null)
                            m_DPCollect = m_MyDPThread.IsRunning();
                    }
                }
                else
                {
                    m_DPCollect = false;
                    if (m_MyDPThread != null)
                    {
                        m_MyDPThread.Stop();
                        m_MyDPThread.Release();
                        m_MyDPThread = null;
                    }
                }
            }
        }

        // Individual events handlers

        protected virtual void OnComm(OnCommEventArgs e)
        {
           // With strict threshold mode on, bits 0x2000001 are removed from the event when the
           // receive buffer is already empty. Overrides should call this base method, or the
           // DataFilter, Info and ModemResult updates below do not happen.
           OnCommEventCode ev = e.EventCode;
           if(m_RThresholdStrict == true && (ev & (OnCommEventCode)0x2000001) != 0 )
             if (SuperCom.ComBufCount(cid, 0) == 0)
                 e.ClearEventBits(0x2000001);

           if (SuperCom.BitsSet(ev, OnCommEventCode.SCOMM_EV_CD))
           {
               if (m_ComType == ComType.COMTYPE_WINSOCK_SERVER || m_ComType == ComType.COMTYPE_WINSOCK_CLIENT)
               {
                   if (SuperCom.RS_Carrier(e.ComId) == 1)
                       this.DataFilter = m_DataFilter; // Reset the previous state to the SuperCom
               }
           }

           // On ISDN, the called and calling numbers go to Info.Isdn and into the result text.
           // e.RetCode becomes 1 when OwnExtension contains "MONITOR" or does not contain the
           // called number. For example, extension "12,13" with called "14" gives 1, with called
           // "13" it does not, and an empty OwnExtension never sets it.
           if (SuperCom.BitsSet(ev, OnCommEventCode.SCOMM_EV_RING))
           {
               if (m_ComType == ComType.COMTYPE_ISDN)
               {
                   SuperCom.TCAPIINFO cp = new SuperCom.TCAPIINFO();
                   cp.szCalled = new byte[20];
                   cp.szCalling = new byte[20];
                   if (SuperCom.ComGetInfo(cid, ref cp) == 1)
                   {
                       String tmp = "";
                       SuperCom.CopyByteArrayToString(ref tmp, cp.szCalled);
                       if (Config.Isdn.OwnExtension.Length > 0)
                       {
                           if (Config.Isdn.OwnExtension.IndexOf("MONITOR") != -1)
                               e.RetCode = 1;
                           else if (Config.Isdn.OwnExtension.IndexOf(tmp) == -1)
                               e.RetCode = 1;
                       }
                       Info.Isdn.Called = tmp;
                       SuperCom.CopyByteArrayToString(ref tmp, cp.szCalling);
                       Info.Isdn.Calling = tmp;
                       String sConnectResult = "Call from " + Info.Isdn.Calling + " to " + Info.Isdn.Called;
                       SuperCom.CopyStringToByteArray(ref pszModemResult, sConnectResult);
                   }
               }
               else if (m_ComType == ComType.COMTYPE_WINSOCK_SERVER)
               {
                   SuperCom.TSOCKETINFO cp = new SuperCom.TSOCKETINFO();
                   cp.szIP = new byte[64];
                   if (SuperCom.ComGetInfo(cid, ref cp) == 1)
                   {
                       String tmp = "";
                       SuperCom.CopyByteArrayToString(ref tmp, cp.szIP);
                       Info.TcpIp.ClientIP = tmp;
                       Info.TcpIp.ClientPort = (ushort)cp.wPort;
                       Info.TcpIp.ClientSocket = cp.hCom;

                       String sConnectResult = "Connected IP=" + Info.TcpIp.ClientIP + ", Port=" + Info.TcpIp.ClientPort;
                       SuperCom.CopyStringToByteArray(ref pszModemResult, sConnectResult);
                   }
               }
           }
        }

        /// <summary>
        /// The size comes from FileData.FileSize, or from e.Data when FileSize is 0 and Data is
        /// positive. Each action then updates timing, names, flags or the stored error code.
        /// </summary>
        protected virtual void OnFile(OnFileEventArgs e)
        {
            if (e.FileData.FileSize == 0 && e.Data > 0)
                m_FileSize = e.Data;
            else
                m_FileSize = e.FileData.FileSize;

            Int16 action = e.Action;
            switch (action)
            {
                case 3:
                    m_Duration.Start = SuperCom.ComGetSysTime();
                    e.ProtFlags = SuperCom.SetBits(e.FileData.ProtFlags, m_ProtFlags.Flags);
                    if (e.FileData.Protocol == 0
                        && SuperCom.BitsSet(m_ProtFlags.Flags, 0x100000))
                    {
                        e.ProtFlags |= 0x100000;
                        e.Flags2 = m_ProtFlags.Data;
                    }
                    SetFileFlags(e);
                    break;
                case 5:
                    {
                        // A name with no ':' that does not start with '\' or '/' counts as
                        // relative and goes through GetDownloadPath. Other names are kept as
                        // given.
                        String test = e.FileName;
                        if (test.Contains(":") == false && test[0] != '\\' && test[0] != '/')
                            e.FileName = GetDownloadPath(test);
                    }
                    m_FileName = e.FileName;
                    SetFileFlags(e);
                    break;
                case 8:
                    m_FileName = e.FileName;
                    SetFileFlags(e);
                    break;
                case 7:
                    m_Duration.Elapsed = SuperCom.ComGetElapsedTime(m_Duration.Start);
                    m_FileError = SuperCom.TFQ_GetErrorCode(cid);
                    break;
                case 6:
                    m_Duration.Elapsed = SuperCom.ComGetElapsedTime(m_Duration.Start);
                    m_FileError = SuperCom.TFQ_GetErrorCode(cid);
                    break;
                case 2:
                    m_Duration.Elapsed = SuperCom.ComGetElapsedTime(m_Duration.Start);
                    m_FileError = SuperCom.TFQ_GetErrorCode(cid);
                    break;
                case 9:
                    // report the buffer size used by these protocols
                    if (e.FileData.Protocol == 5 || e.FileData.Protocol == 6 ||
                        e.FileData.Protocol == 3 || e.FileData.Protocol == 4 ||
                        e.FileData.Protocol == 8)
                        e.Flags2 = m_YZMODEMBuffer;
                    break;
                default:
                    break;
            }
        }

        /// <summary>
        /// The joined path is kept when its full form stays inside the download folder. For
        /// example, with "C:\In\", "sub\a.txt" stays "C:\In\sub\a.txt", while "..\..\x.txt"
        /// resolves outside and becomes "C:\In\x.txt". A GetFullPath exception also leads to the
        /// last segment only.
        /// </summary>
        private string GetDownloadPath(string name)
        {
            string path = m_DownLoadDir + name;
            try
            {
                string baseDir = Path.GetFullPath(m_DownLoadDir);
                if (Path.GetFullPath(path).StartsWith(baseDir, StringComparison.OrdinalIgnoreCase))
                    return path;
            }
            catch (Exception)
            {
            }
            return m_DownLoadDir + name.Substring(name.LastIndexOfAny(new char[] { '\\', '/' }) + 1);
        }

        /// <summary>
        /// OnPlug, OnConnect, OnDataPacket and OnTerminal are empty hooks passed to Events on open;
        /// derived classes override them to react.
        /// </summary>
        protected virtual void OnPlug(OnPlugEventArgs e)
        {
        }

        protected virtual void OnConnect(OnConnectEventArgs e)
        {
        }

        protected virtual void OnDataPacket(OnDataPacketEventArgs e)
        {
        }

        protected virtual void OnTerminal(OnTerminalEventArgs e)
        {
        }

        public bool IsTCPServerListen
        {
            get
            {
                if (bOpen && SuperCom.IsTCPServerListen(cid))
                    return true;
                return false;
            }
        }

        //////////////////////////////////////////////////////////////////////
        /// Accepting client classes
        private static int GetAvailableCommId()
        {
            // Searches at most 256 candidates starting after LastCommId, wrapping from above 254
            // back to 0. With LastCommId 254 the first candidate is 255, which wraps to 0. 255
            // means no slot was free, and H_AcceptClient then returns null.
            int cid = LastCommId + 1;
            int count = 0;
            do
            {
                if (cid > 254)
                    cid = 0;
                if (0 == SuperCom.ComValid(cid))
                {
                    LastCommId = cid;
                    return cid;
                }
                cid++;
                count++;
            } while (count <= 255);
            return 255;
        }

        /// <summary>
        /// This overload wraps at 254, so it offers slots 0..253 only, and ComInUse needs at least
        /// 254 entries. A chosen slot is marked true in the caller's array; nothing in this class
        /// sets it back to false.
        /// </summary>
        private static int GetAvailableCommId(ref bool[] ComInUse)
        {
            int cid = LastCommId + 1;
            int count = 0;
            do
            {
                if (cid >= 254)
                    cid = 0;
                if (!ComInUse[cid] && 0 == SuperCom.ComValid(cid))
                {
                    ComInUse[cid] = true;
                    LastCommId = cid;
                    return cid;
                }
                cid++;
                count++;
            } while (count <= 255);
            return 255;
        }

        /// <summary>
        /// The instance type defaults to the runtime type of this object. Constructors are tried in
        /// order: (slot, handle) or (slot, form), then (slot), then no arguments, and only the last
        /// attempt lets its exception escape.
        /// </summary>
        private Object H_AcceptClient(object frm, IntPtr frm_handle, int clCom, Type t)
        {
            if (clCom != 255)
            {
                if (t == null)
                    t = GetType();
                object oInstance = null;

                if (frm == null && frm_handle == IntPtr.Zero)
                {
                    frm = m_Form;
                    frm_handle = m_hWindowHandle;
                    if (frm_handle == IntPtr.Zero)
                        frm_handle = SuperCom.Form_Handle;
                }

                if (frm_handle != IntPtr.Zero)
                {
                    try
                    {
                        oInstance = Activator.CreateInstance(t, new object[] { clCom , frm_handle });
                    }
                    catch
                    { }
                }
                else if (frm != null)
                {
                    try
                    {
                        oInstance = Activator.CreateInstance(t, new object[] { clCom , frm });
                    }
                    catch
                    { }
                }

                if (oInstance == null)
                {
                    try
                    {
                        oInstance = Activator.CreateInstance(t, new object[] { clCom });
                    }
                    catch
                    {
                        oInstance = Activator.CreateInstance(t, new object[0]);
                    }
                }

                // The order is required. CommPort, ComType, hCom and Settings are accepted only
                // while closed, and Settings is parsed by the ComType set just before. PortOpen
                // comes last. The type needs public setters with these names.
                if (oInstance != null)
                {
                    t.GetMethod("set_Parent").Invoke(oInstance, new object[] { this });
                    t.GetMethod("set_CommPort").Invoke(oInstance, new object[] { clCom + 1 });
                    t.GetMethod("set_ComType").Invoke(oInstance, new object[] { ComType.COMTYPE_WINSOCK_CLIENT });
                    t.GetMethod("set_hCom").Invoke(oInstance, new object[] { Info.TcpIp.ClientSocket });
                    t.GetMethod("set_Settings").Invoke(oInstance, new object[] { "IP=" + Info.TcpIp.ClientIP + ";PORT=" + Info.TcpIp.ClientPort.ToString() + ";" });
                    t.GetMethod("set_PortOpen").Invoke(oInstance, new object[] { true });
                    return oInstance;
                }
            }
            return null;
        }

        /// <summary>
        /// Both SuperCom.GlobalLock and the native critical section are held across slot choice and
        /// instance creation, so two accepts cannot take the same slot number.
        /// </summary>
        public Object AcceptClient(object frm)
        {
            Object ocInstance = null;
            lock (SuperCom.GlobalLock)
            {
                SuperCom.ComEnterCritSec();
                int clCom = GetAvailableCommId();
                ocInstance = H_AcceptClient(frm, IntPtr.Zero, clCom, null);
                SuperCom.ComLeaveCritSec();
            }
            return ocInstance;
        }

        public Object AcceptClient(Type t)
        {
            Object ocInstance = null;
            lock (SuperCom.GlobalLock)
            {
                SuperCom.ComEnterCritSec();
                int clCom = GetAvailableCommId();
                ocInstance = H_AcceptClient(null, IntPtr.Zero, clCom, t);
                SuperCom.ComLeaveCritSec();
            }
            return ocInstance;
        }

        public Object AcceptClient(object frm, Type t)
        {
            Object ocInstance = null;
            lock (SuperCom.GlobalLock)
            {
                SuperCom.ComEnterCritSec();
                int clCom = GetAvailableCommId();
                ocInstance = H_AcceptClient(frm, IntPtr.Zero, clCom, t);
                SuperCom.ComLeaveCritSec();
            }
            return ocInstance;
        }

        public Object AcceptClient(IntPtr frm_handle)
        {
            Object ocInstance = null;
            lock (SuperCom.GlobalLock)
            {
                SuperCom.ComEnterCritSec();
                int clCom = GetAvailableCommId();
                ocInstance = H_AcceptClient(null, frm_handle, clCom, null);
                SuperCom.ComLeaveCritSec();
            }
            return ocInstance;
        }

        public Object AcceptClient(IntPtr frm_handle, Type t)
        {
            Object ocInstance = null;
            lock (SuperCom.GlobalLock)
            {
                SuperCom.ComEnterCritSec();
                int clCom = GetAvailableCommId();
                ocInstance = H_AcceptClient(null, frm_handle, clCom, t);
                SuperCom.ComLeaveCritSec();
            }
            return ocInstance;
        }

        // New versions
        public Object AcceptClient(object frm, ref bool[] ComInUse)
        {
            // The ComInUse overloads let the caller keep a record of handed-out slots. Since the
            // search skips slots marked true, it also skips slots that SuperCom would report free.
            Object ocInstance = null;
            lock (SuperCom.GlobalLock)
            {
                SuperCom.ComEnterCritSec();
                int clCom = GetAvailableCommId(ref ComInUse);
                ocInstance = H_AcceptClient(frm, IntPtr.Zero, clCom, null);
                SuperCom.ComLeaveCritSec();
            }
            return ocInstance;
        }

        public Object AcceptClient(object frm, ref bool[] ComInUse, Type t)
        {
            Object ocInstance = null;
            lock (SuperCom.GlobalLock)
            {
                SuperCom.ComEnterCritSec();
                int clCom = GetAvailableCommId(ref ComInUse);
                ocInstance = H_AcceptClient(frm, IntPtr.Zero, clCom, t);
                SuperCom.ComLeaveCritSec();
            }
            return ocInstance;
        }

        /// <summary>
        /// Runs RS_GetDataPacket in a loop on its own thread. bRunning, nRunCount and nPrevCount
        /// let the starting side wait until the loop has really begun, and the auto-reset event hGo
        /// wakes an idle loop.
        /// </summary>
        private class MyDPThread // Internal data packet thread
        {
            public MyDPThread(TSCom ThisSCom)
            {
                m_LockDP = new object();
                bDone = false;
                bRunning = false;
                m_SCom = ThisSCom;
                nPrevCount = nRunCount = 0;
                hGo = new System.Threading.AutoResetEvent(false);
                eventArray = new System.Threading.WaitHandle[1];
                eventArray[0] = hGo;
                hThread = new System.Threading.Thread(new System.Threading.ThreadStart(DPThreadProc));
                hThread.Start();       // Start the Worker thread
                // The wait ends when the loop reports running or its run count moves. The second
                // test still ends the wait if collection was already off and the loop went idle at
                // once.
                while (nPrevCount == nRunCount && !IsRunning())   // wait for Thread to start
                    SuperCom.ThreadDelay(1); // wait a while
            }

            ~MyDPThread()
            {
                Release();
                m_LockDP = null;
            }

            /// <summary>
            /// Acts only when the thread is alive and idle. It wakes the loop with hGo and waits
            /// for it to start again, then returns true; otherwise it returns false.
            /// </summary>
            public bool ReStart()
            {
                bool res = false;
                lock (m_LockDP)
                {
                    if (!bDone && !IsRunning())
                    {
                        nPrevCount = nRunCount;
                        hGo.Set(); // Restart loop...
                        while (nPrevCount == nRunCount && !IsRunning()) // Wait for the Thread
                            SuperCom.ThreadDelay(1); // wait a while
                        res = true;
                    }
                }
                return res;
            }

            /// <summary>
            /// Writes 0 into m_DPShadowTimeOut, the variable RS_GetDataPacket holds by reference,
            /// then polls every 1 ms until the loop reports idle. DPCollect clears m_DPCollect
            /// before calling this, so the loop does not start another packet.
            /// </summary>
            public bool Stop()
            {
                lock (m_LockDP)
                {

                    if (!bDone && IsRunning())
                    {
                        m_SCom.m_DPShadowTimeOut = 0;
                        while (IsRunning())
                            SuperCom.ThreadDelay(1);
                    }
                }
                return true;
            }

            /// <summary>
            /// Runs its shutdown once: bDone is checked and set under the lock. hGo wakes a loop
            /// waiting in WaitAny, and the join waits at most 10 seconds before the handles are
            /// dropped.
            /// </summary>
            public void Release()
            {
                bool bDoItNow;

                lock (m_LockDP)
                {
                    bDoItNow = !bDone;
                    if (!bDone)
                    {
                        bDone = true;
                        m_SCom.m_DPShadowTimeOut = 0;
                    }
                }

                if (bDoItNow)
                {
                    hGo.Set();
                    hThread.Join(10000);

                    hThread = null;
                    hGo = null;
                    eventArray = null;
                }
            }

            public bool IsRunning()
            {
                return bRunning;
            }


            /// <summary>
            /// The outer loop runs until Release sets bDone. The inner loop collects packets while
            /// the port is open and collection is on, then the thread marks itself idle and sleeps
            /// on hGo.
            /// </summary>
            void DPThreadProc()
            {
                while (!bDone)
                {
                    bRunning = true;
                    nRunCount++;

                    while (m_SCom.bOpen && m_SCom.m_DPCollect && !bDone)
                    {
                        OnDataPacketEventCode result;
                        int Count;

                        // The buffer holds DPLimitLen + 1 bytes but never less than 0x400.
                        // DPLimitLen 5000 gives 5001 bytes, and 100 gives 1024.
                        int minsize = m_SCom.m_DPLimitLen + 1;
                        if (minsize < 0x400)
                            minsize = 0x400;
                        byte[] Data = new byte[minsize];

                        Count = Data.Length;                                        // Adjust the receive buffer

                        m_SCom.m_DPShadowTimeOut = m_SCom.m_DPTimeout;               // adjust the actual timeout for possible corrections

                        int ret = SuperCom.RS_GetDataPacket(m_SCom.cid, Data, ref Count,  // actual Receive Buffer and length
                            m_SCom.m_DPStart, m_SCom.m_DPStart.Length, m_SCom.m_DPStop, m_SCom.m_DPStop.Length,
                            m_SCom.m_DPLimitLen, ref m_SCom.m_DPShadowTimeOut);
                        // A packet is delivered only if the port is still open and collection
                        // still on after the call returns. OK or NOK is passed to the OnDataPacket
                        // callback with the byte count.
                        if (m_SCom.bOpen && m_SCom.m_DPCollect)
                        {
                            if (SuperCom.SCOM_DP_OK(ret))
                                result = OnDataPacketEventCode.SCOMM_DATAPACKET_OK;
                            else
                                result = OnDataPacketEventCode.SCOMM_DATAPACKET_NOK;
                            m_SCom.m_events.m_eventOnDataPacket.CallUserDataPacketProc(result, Data, Count);
                        }
                    }
                    hGo.Reset();
                    bRunning = false;
                    if(!bDone)
                        System.Threading.WaitHandle.WaitAny(eventArray);

                }
                // After the outer loop, the final nRunCount increment lets a waiter that compares
                // run counts see that the thread has ended.
                while (!bDone)
                    ;  // Wait until the Destructor has finished
                nRunCount++;
            }

            private TSCom m_SCom;
            private object m_LockDP;
            private bool bDone, bRunning;
            private int nPrevCount;
            private int nRunCount;
            private System.Threading.EventWaitHandle hGo;
            private System.Threading.WaitHandle[] eventArray; // for hGo
            private System.Threading.Thread hThread;
        }

        // Constructor
        private void init(int Com, Object xFormObj, IntPtr xFormHandle)
        {
            // Fields are set before any call that reads them. m_LockTrigger and Config exist
            // before the ComType setter runs, the real type is read from SuperCom near the end,
            // and the stream adapter is made last.
            bOpen = false;
            m_Form = xFormObj;
            if (xFormHandle != System.IntPtr.Zero)
                m_hWindowHandle = xFormHandle;
            else
                m_hWindowHandle = SuperCom.Form_Handle;
            cid = Com;
            this.m_LockTrigger = new Object();

            m_ConnectMode = ConnectMode.NonBlocking;

            // Default event mask
            m_EventMask = 1533;
            m_EventChar = 0x100;

            m_DPStart = new byte[0];
            m_DPStop = new byte[0];
            m_DPLimitLen = 0;
            m_DPTimeout = 60000; //  minut is the default
            m_MyDPThread = null;
            m_DPCollect = false;

            m_ProtFlags = new TPROTFLAGS();
            m_Duration = new TDURATION();

            m_FIFOControl = FIFOControl.SCOMM_FIFO_MEDIUM;
            m_Inputlen = 0;
            m_InputMode = InputMode.comInputModeBinary;
            m_Protocol = Protocol.PROTOCOL_ZMODEM;
            // File downloads and the data monitoring trace file both default to the system temp
            // folder.
            m_DownLoadDir = Path.GetTempPath();
            m_DataMon_FileName = m_DownLoadDir + "SCom_Trace.txt";
            m_FileSize = 0;
            m_FileName = "";          // kvuli internemu hospodarenu

            pszModemResult[0] = 0;
            m_ConnectAddress = "";            // pouzivaji se Modemy i TAPI
            m_ConnectTimeout = 60000;   // minutu 
            m_ModemInitString = "ATE0L1M0Q0V1&C1&D2&S1S0=0\0";
            m_Priority = Priority.PRIORITY_MEDIUM;
            m_InBufferSize = 8192;
            m_OutBufferSize = 2048;
            m_BufferScale = 1;
            m_XOFFChar = (char)0x13;
            m_XONChar = (char)0x11;
            m_BreakState = false;
            m_hCom = System.IntPtr.Zero;

            m_NullDiscard = false;
            m_ParityReplace = "";
            m_RThreshold = 1;
            m_SThreshold = 1;
            m_RThresholdStrict = false;
            m_RThresholdChanged = false;
            m_SThresholdChanged = false;
            m_TAPIDeviceId = -1;
            m_DataFilter = DataFilter.FilterOff;
            m_FileError = 0;
            m_FileOptions = FileOptions.FO_HONOR_OPTIONS;
            m_OwnPlugGuard = m_PlugGuard = false;
            m_Parent = null;
            m_Count++;    // Count instances of SCom
            Config = new TCONFIG(cid);
            Info = new TINFO();   // extended info from ISDN/WinSock

            // Try to get real ComType from SuperCom
            SuperCom.TRS232PARAM RS232 = new SuperCom.TRS232PARAM();
            RS232.wFlags = SuperCom.SCOMGCS_COMMTYPE;
            SuperCom.ComGetSetConfig(cid, ref RS232);
            ComType = (SYRAVIO.Comm.ComType)RS232.ComType;

            m_Stream = new SComStream(this);            
        }

        /// <summary>
        /// Returns the form's window handle, or zero for a null form; init then falls back to
        /// SuperCom.Form_Handle.
        /// </summary>
        private IntPtr CreateWindow(Control frm)
        {
            IntPtr hWnd = IntPtr.Zero;
            if (frm != null)
            {
                hWnd = frm.Handle;
            }
            return hWnd;
        }
    }
}
