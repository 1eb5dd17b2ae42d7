/*
 * Defines enumerations that name the option values for serial, network and modem-style
 * communication: port kinds, handshake bits, event masks, file-transfer protocols and options,
 * data filters, priorities and timeouts. The file holds only constants, with no state or methods,
 * and callers pass these values wherever the communication layer expects them. Several enums give
 * one value more than one name. Some enums are bit masks and others are plain counted codes, so
 * check an enum's values before combining its members with OR.
 */
namespace SYRAVIO.Comm
{
    /// <summary>
    /// The values are not contiguous: the serial kinds sit at 0 to 2, ISDN at 10, the two socket
    /// roles at 21 and 22, and COMTYPE_INVALID at 0xFF (255).
    /// </summary>
    public enum ComType
    {
        COMTYPE_INVALID = 0xFF,
        COMTYPE_RS232 = 0,
        COMTYPE_RS485 = 1,
        COMTYPE_ISDN = 10,
        COMTYPE_TAPI = 2,
        COMTYPE_WINSOCK_SERVER = 21,
        COMTYPE_WINSOCK_CLIENT = 22
    }

    public enum ConnectMode
    {
        NonBlocking, Blocking
    }

    /// <summary>
    /// Each flag is a base value shifted left by 16 bits, so all flags sit in the upper half of the
    /// int. For example, 0x0100 &lt;&lt; 16 is 0x01000000 and 0x1000 &lt;&lt; 16 is 0x10000000.
    /// FilterOff (0) means no bit is set.
    /// </summary>
    public enum DataFilter
    {
        FilterOff = 0,
        FLAG_DATA_FILTER_RX_STRIP_NULL = 0x0100 << 16,
        FLAG_DATA_FILTER_TX_STRIP_NULL = 0x0200 << 16,
        FLAG_DATA_FILTER_TX_ADD_NULL = 0x0400 << 16,
        FLAG_DATA_FILTER_TX_DOUBLE_FF = 0x0800 << 16,
        FLAG_DATA_FILTER_RX_STRIP_FF = 0x1000 << 16
    }

    public enum FIFOControl
    {
        SCOMM_FIFO_OFF = 0,
        SCOMM_FIFO_LOW = 1,
        SCOMM_FIFO_MEDIUM = 2,
        SCOMM_FIFO_HIGH = 3
    }

    public enum FileOptions
    {
        FO_HONOR_DIR = 0x0010,
        FO_HONOR_OPTIONS = 0x0020,
        FO_ZM_RESUME = 0x0040,
        FO_ZM_SKIP_IF_ABSENT = 0x0080,
        FO_ZM_TXNORZ = 0x0100,
        FO_XMODEM_REQ_FILE_INFO = 0x1000,
        /// <summary>
        /// FO_XMODEM_REQ_FILE and FO_KERMIT_REQ_FILE are both 0x3000, and both include the
        /// FO_XMODEM_REQ_FILE_INFO bit 0x1000.
        /// </summary>
        FO_XMODEM_REQ_FILE = 0x2000 | 0x1000,
        FO_KERMIT_REQ_FILE = 0x2000 | 0x1000,
        /// <summary>
        /// From here on the members are counted codes 1 to 8, not single bits. They all fit in the
        /// low four bits, below FO_HONOR_DIR (0x0010).
        /// </summary>
        FO_ZM_RX_NEWER_OR_LONGER = 0x0001,
        FO_ZM_RX_IF_CRC = 0x0002,
        FO_ZM_RX_APPEND = 0x0003,
        FO_ZM_RX_REPLACE = 0x0004,
        FO_ZM_RX_NEWER = 0x0005,
        FO_ZM_RX_IF_DIFFERENT = 0x0006,
        FO_ZM_RX_IF_ABSENT = 0x0007,
        FO_ZM_RX_CHANGE_NAME = 0x0008
    }

    /// <summary>
    /// These use the same bit values as the matching Handshaking members: 0x10 for RTS and 0x80 for
    /// XON/XOFF.
    /// </summary>
    public enum Handshake
    {
        None = 0x00,
        RequestToSend = 0x10,
        RequestToSendXOnXOff = 0x80
    }

    /// <summary>
    /// Pairs such as RTS and CTS, or DTR and DSR, share one value, so converting a value back to a
    /// name can give either alias. Every combined XON/XOFF member, including DTRXONXOFF and
    /// DSRXONXOFF, equals 0x90.
    /// </summary>
    public enum Handshaking
    {
        SCOMM_HANDSHAKE_NONE = 0x00,
        SCOMM_HANDSHAKE_XONXOFF = 0x80,
        SCOMM_HANDSHAKE_RTS = 0x10,
        SCOMM_HANDSHAKE_CTS = 0x10,
        SCOMM_HANDSHAKE_RTSXONXOFF = 0x10 | 0x80,
        SCOMM_HANDSHAKE_CTSXONXOFF = 0x10 | 0x80,
        SCOMM_HANDSHAKE_DTR = 0x20,
        SCOMM_HANDSHAKE_DSR = 0x20,
        SCOMM_HANDSHAKE_DTRXONXOFF = 0x10 | 0x80,
        SCOMM_HANDSHAKE_DSRXONXOFF = 0x10 | 0x80
    }

    public enum InputMode
    {
        comInputModeText,    // Text characters are copied directly into the buffer. 
        comInputModeBinary,
        comInputModeHexString
    }

    /// <summary>
    /// Most members are single-bit masks, so several can be tested against one event word.
    /// SCOMM_EV_CD and SCOMM_EV_RLSD share 0x0020.
    /// </summary>
    public enum OnCommEventCode
    {
        SCOMM_EV_SEND = 0x0004,
        SCOMM_EV_RECEIVE = 0x0001,
        SCOMM_EV_CTS = 0x0008,
        SCOMM_EV_DSR = 0x0010,
        SCOMM_EV_CD = 0x0020,
        SCOMM_EV_RING = 0x0100,
        SCOMM_EV_CHAR = 0x0002,
        SCOMM_EV_TRIGGER = 0x08000000,
        /// <summary>
        /// 0x80000000 does not fit in a positive int, so the unchecked cast gives the sign bit,
        /// which is the negative value int.MinValue.
        /// </summary>
        SCOMM_EV_3964 = unchecked((int)0x80000000),
        SCOMM_EV_RLSD = 0x0020,
        SCOMM_EV_BREAK = 0x0040,
        SCOMM_EV_RX80FULL = 0x0400,
        SCOMM_EV_TXCACHE_EMPTY = 0x01000000,
        SCOMM_EV_RXCOUNT = 0x02000000,
        ev_RXPACKET = 0x04000000,
        SC64_RxPacketByBufferFull = 0x20000000
    }

    public enum OnDataPacketEventCode
    {
        SCOMM_DATAPACKET_ERR = 0x0000,
        SCOMM_DATAPACKET_OK = 0x0001,
        SCOMM_DATAPACKET_NOK = 0x0002
    }

    public enum OnPlugEventCode
    {
        SCOMM_PORT_STATE_NOTHING = 0,
        SCOMM_PORT_STATE_PLUGGED = 1,
        SCOMM_PORT_STATE_UNPLUGGED = 2,
        SCOMM_NETWORK_STATE_PLUGGED = 11,
        SCOMM_NETWORK_STATE_UNPLUGGED = 12
    }

    /// <summary>
    /// The underlying values are character codes, so casting a member to char gives its letter; for
    /// example, (char)Parity.Even is 'E'. PARITY_VALUE and Parity hold identical values.
    /// </summary>
    public enum PARITY_VALUE
    {
        NONE = 'N',
        EVEN = 'E',
        ODD = 'O',
        MARK = 'M',
        SPACE = 'S'
    }

    public enum Parity
    {
        None = 'N',
        Even = 'E',
        Odd = 'O',
        Mark = 'M',
        Space = 'S'
    }

    public enum PortPresent
    {
        SCOMM_PORT_UNAVAILABLE = 0,       // this port seems to be not exists.
        SCOMM_PORT_AVAILABLE_READY = 1,   // this port is present and ready to communication.
        SCOMM_PORT_AVAILABLE_BUSY = 2     // this port is present but is busy for communication
    }

    /// <summary>
    /// The Flags attribute marks these as combinable bits, and SCOMM_PORT_NO_OPTION_SET is the
    /// empty set.
    /// </summary>
    [System.Flags]
    public enum PortPresentMode
    {
        SCOMM_PORT_NO_OPTION_SET = 0x00000000,  // no option is set  
        SCOMM_PORT_NO_BUSYCHECK = 0x00000001,   // is no signal needed  
        SCOMM_PORT_GET_TYPE_NAME = 0x00000002,   // give the name of the porttype as returndata
        SCOMM_PORT_USE_SEARCH_2 = 0x10000000   // use the search-method_2  
    }

    public enum Priority
    {
        PRIORITY_VERY_LOW = 0,
        PRIORITY_LOW = 1,
        PRIORITY_MEDIUM = 2,
        PRIORITY_HIGH = 3,
        PRIORITY_VERY_HIGH = 4,
        PRIORITY_ULTRA_HIGH = 5,
        PRIORITY_DEFAULT = 15
    }

    public enum Protocol
    {
        PROTOCOL_ASCII = 0,
        PROTOCOL_XMODEM = 1,
        PROTOCOL_XMODEMCRC = 2,
        PROTOCOL_YMODEM = 3,
        PROTOCOL_YMODEMBATCH = 4,
        PROTOCOL_ZMODEM = 5,
        PROTOCOL_ZMODEM_SAFE = 6,
        PROTOCOL_3964 = 7,
        PROTOCOL_YMODEMBATCH_G = 8,
        PROTOCOL_KERMIT = 9,
        PROTOCOL_ZMODEM_SAVE = PROTOCOL_ZMODEM_SAFE,
        ZMODEM = PROTOCOL_ZMODEM,
        ZMODEM32 = PROTOCOL_ZMODEM_SAFE,
        /// <summary>
        /// PROTOCOL_XMODEM1K equals PROTOCOL_YMODEM (3). It is a different value from
        /// PROTOCOL_XMODEM_1K (14).
        /// </summary>
        PROTOCOL_XMODEM1K = PROTOCOL_YMODEM,
        /// <summary>
        /// EXMODEM_START (10) and EXMODEM_END (16) bound the seven extended XMODEM block sizes. A
        /// check of start &lt;= value &lt;= end selects PROTOCOL_XMODEM_32K through
        /// PROTOCOL_XMODEM_01K.
        /// </summary>
        EXMODEM_START = 10, // Range of Ext. Modems
        PROTOCOL_XMODEM_32K = 10,
        PROTOCOL_XMODEM_64K = 11,
        PROTOCOL_XMODEM_8K = 12,
        PROTOCOL_XMODEM_2K = 13,
        PROTOCOL_XMODEM_1K = 14,
        PROTOCOL_XMODEM_05K = 15,
        PROTOCOL_XMODEM_01K = 16,
        XMODEMG = PROTOCOL_XMODEM_32K,
        XMODEM1KExt = PROTOCOL_XMODEM_01K,
        PROTOCOL_EXMODEM_32K = PROTOCOL_XMODEM_32K,
        PROTOCOL_EXMODEM_64K = PROTOCOL_XMODEM_64K,
        PROTOCOL_EXMODEM_8K = PROTOCOL_XMODEM_8K,
        PROTOCOL_EXMODEM_2K = PROTOCOL_XMODEM_2K,
        PROTOCOL_EXMODEM_1K = PROTOCOL_XMODEM_1K,
        PROTOCOL_EXMODEM_05K = PROTOCOL_XMODEM_05K,
        PROTOCOL_EXMODEM_01K = PROTOCOL_XMODEM_01K,
        EXMODEM_END = PROTOCOL_EXMODEM_01K,
        PROTOCOL_BIN = 18
    }

    public enum SCOMM_RTHRESHOLD_MODE
    {
        SCOMM_STD_RTHRESHOLD = - 1,		// Standard handling
        SCOMM_STRICT_RTHRESHOLD = - 2,	// Strict handling
        SCOMM_DEFAULT_RTHRESHOLD = - 3	// User defined handling
    }

    public enum SHARED_HANDLE_INFO
    {
        SH_HANDLE_ALLOC,
        SH_HANDLE_ALLOC2,
        SH_HANDLE_FREE
    }

    public enum SNGStatus
    {
        SNG_STATUS_FAILURE_CABLE = 0x0010,
        SNG_STATUS_FAILURE_ETHERNET = 0x0020,
        SNG_STATUS_FAILURE_ADDRESS = 0x0040,
        SNG_STATUS_FAILURE_ROUTING = 0x0080
    }

    public enum StopBits
    {
        None = 0,
        One = 1,          // It is the default value.
        OnePointFive = 2,
        /// <summary>
        /// Two is an alias of OnePointFive, so both names map to 2.
        /// </summary>
        Two = OnePointFive
    }

    /// <summary>
    /// Values are in milliseconds; for example, SEC0_05 is 50 and SEC_10 is 10 * 1000 = 10000.
    /// </summary>
    public enum Timeouts
    {
        SEC0_01 = 10,
        SEC0_05 = 50,
        SEC0_1 = 100,
        SEC0_5 = 500,
        SEC_1 = 1000,
        SEC_2 = 2000,
        SEC_3 = 3000,
        SEC_4 = 4000,
        SEC_5 = 5000,
        SEC_10 = 10 * 1000,
        SEC_20 = 20 * 1000,
        SEC_30 = 30 * 1000,
        SEC_40 = 40 * 1000,
        SEC_50 = 50 * 1000,
        SEC_60 = 60 * 1000
    }

    /// <summary>
    /// Actions come in add/delete pairs for each trigger kind, with a single clear action at 2.
    /// </summary>
    public enum TriggerAction
    {
        SCOMM_TRIGGER_ADD = 0,
        SCOMM_TRIGGER_DEL = 1,
        SCOMM_TRIGGER_CLEAR = 2,
        SCOMM_TRIGGER_ADD_ZMODEM = 3,
        SCOMM_TRIGGER_DEL_ZMODEM = 4,
        SCOMM_TRIGGER_ADD_KERMIT = 5,
        SCOMM_TRIGGER_DEL_KERMIT = 6,
        SCOMM_TRIGGER_ADD_EXMODEM = 7,
        SCOMM_TRIGGER_DEL_EXMODEM = 8
    }

    public enum TriggerSignaled
    {
        SCOMM_TRIGGER_IS_NONE = 0,
        SCOMM_TRIGGER_IS_USER = 1,
        SCOMM_TRIGGER_IS_ZMODEM = 2,
        SCOMM_TRIGGER_IS_KERMIT = 3,
        SCOMM_TRIGGER_IS_EXMODEM = 4
    }

}
