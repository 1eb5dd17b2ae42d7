/*
 * Declares SuperCom as a flat binding layer: named constants (port indexes, control bytes, error
 * codes and bit masks for events, protocols, sockets, CAPI, queues and terminals), followed by
 * static extern methods that forward each call to a native export in SUPERCOM.DLL, SCMON.DLL,
 * PROTOCOL.DLL or TERMINAL.DLL. The declarations here hold no state beyond constants. The
 * constants supply the flag, action and result values exchanged with the extern calls. Many
 * exports are declared several times with different parameter types, so one native function can
 * take a managed array, a delegate, a struct by reference or a raw IntPtr. The runtime loads each
 * DLL on the first call into it, so a missing library or export only shows up then, as
 * DllNotFoundException or EntryPointNotFoundException.
 */
using System;
using System.Runtime.InteropServices;

namespace SYRAVIO.Comm
{
    public partial class SuperCom
	{
		#region Description

        /// <summary>
        /// These are descriptive strings only; none of the DllImport attributes below reads them.
        /// </summary>
        public const string sName = "SuperCom .NET Class Library";
        /// <summary>
        /// The DllImport attributes spell the library as the literal "SUPERCOM.DLL" instead of
        /// using this constant, so editing sDLLName does not change which file the runtime loads.
        /// Windows matches the two spellings without regard to case.
        /// </summary>
        public const string sDLLName = @"supercom.dll";
        public const string sDLLComment = "SYRAVIO Data Communication Library - SuperCom";

        #endregion

        #region [Data Type Definitions]

        /// <summary>
        /// Byte-sized false and true, 0 and 1. They suit the byte flag arguments below, such as
        /// bRunThreaded or bSetTrigger, because the declarations use byte where bool might be
        /// expected.
        /// </summary>
        public const byte IS_FALSE = 0;
        public const byte IS_TRUE = 1;

        /// <summary>
        /// Port indexes are zero-based: the name gives the port number and the value is one less,
        /// so COM_1 is 0 and COM_16 is 15. Values of this form fit the int Com parameters of the
        /// extern methods.
        /// </summary>
        public const Int32 COM_1 = 0;
        public const Int32 COM_2 = 1;
        public const Int32 COM_3 = 2;
        public const Int32 COM_4 = 3;
        public const Int32 COM_5 = 4;
        public const Int32 COM_6 = 5;
        public const Int32 COM_7 = 6;
        public const Int32 COM_8 = 7;
        public const Int32 COM_9 = 8;
        public const Int32 COM_10 = 9;
        public const Int32 COM_11 = 10;
        public const Int32 COM_12 = 11;
        public const Int32 COM_13 = 12;
        public const Int32 COM_14 = 13;
        public const Int32 COM_15 = 14;
        public const Int32 COM_16 = 15;
        /// <summary>
        /// This is the highest named index. COM_255 and LAST_COM are both 254, which is port 255
        /// under the minus-one rule.
        /// </summary>
        public const Int32 COM_255 = 254;
        public const Int32 LAST_COM = 254;
        /// <summary>
        /// This is the count of indexes 0 through 254, one more than LAST_COM. A loop over every
        /// port runs while the index is below MAX_COM.
        /// </summary>
        public const Int32 MAX_COM = 255;

        /// <summary>
        /// 0xFF is 255, which equals MAX_COM and is one past LAST_COM, so it lies outside the valid
        /// range 0 to 254.
        /// </summary>
        public const Int32 INVALID_COMMID = 0xFF;

        /// <summary>
        /// This has the same value, 512, as SC_MAXPATH further down.
        /// </summary>
        public const Int32 MAX_PATH = 512;

        /// <summary>
        /// Single-byte ASCII control codes for building and parsing raw byte streams. Some of them
        /// share a value under two names.
        /// </summary>
        public const byte SOH = 0x01;
        public const byte STX = 0x02;
        public const byte BREAK = 0x03;
        public const byte EOT = 0x04;
        public const byte ACK = 0x06;
        public const byte BEL = 0x07;
        public const byte BS = 0x08;
        public const byte TAB = 0x09;
        public const byte LF = 0x0A; // new line
        public const byte FF = 0x0C;
        public const byte CR = 0x0D; // return
        /// <summary>
        /// XON and DC1 are two names for 0x11, and XOFF and DC3 below share 0x13, so either name
        /// compares equal to a received byte.
        /// </summary>
        public const byte XON = 0x11;
        public const byte DC1 = 0x11;
        public const byte XOFF = 0x13;
        public const byte DC3 = 0x13;
        public const byte NAK = 0x15;
        public const byte CAN = 0x18;
        /// <summary>
        /// EOF and SUB are both 0x1A.
        /// </summary>
        public const byte EOF = 0x1A;
        public const byte SUB = 0x1A;
        public const byte ESC = 0x1B;
        public const byte SP = 0x20;

        /// <summary>
        /// These negative result codes start at -9999 and count upward. Together with ERRGOTNAK
        /// through ERRTIMEOUTACK further down, they fill -9999 to -9987 without gaps, thirteen
        /// codes in all. ERRTIMEOUT is typed int and the rest Int32, which are the same type.
        /// </summary>
        public const int ERRTIMEOUT = (-9999);
        public const Int32 ERRCANCELED = (-9998);
        public const Int32 ERRBADLINE = (-9997);
        public const Int32 ERRGOTCAN = (-9996);
        public const Int32 ERRNOHEADER = (-9995);
        public const Int32 ERRBADSTRUCT = (-9994);
        public const Int32 ERRNOMEMORY = (-9993);
        public const Int32 ERRINVSETTINGS = (-9992);

        /// <summary>
        /// These short codes fall into three bands: 0 to 10 named for transfer steps, 32 to 38
        /// named for connection steps, and 128 for user-defined codes.
        /// </summary>
        public const short acTXING = 0;
        public const short acRXING = 1;
        public const short acUSERBREAK = 2;
        public const short acSYN = 3;
        public const short acRETRY = 4;
        public const short acFILENAME = 5;
        public const short acRXFIN = 6;
        public const short acTXFIN = 7;
        public const short acFILEDATA = 8;
        public const short acBUFFERSIZE = 9;
        public const short acQUEUEFIN = 10;
        /// <summary>
        /// The acCONNECT_ band starts at 32, so 11 to 31 carry no name.
        /// </summary>
        public const short acCONNECT_INFO = 32;
        public const short acCONNECT_OK = 33;
        public const short acCONNECT_FAILED = 34;
        public const short acCONNECT_INIT = 35;
        public const short acCONNECT_DIALING = 36;
        public const short acCONNECT_CONNECTING = 37;
        public const short acCONNECT_TAPI_RING = 38;
        public const short acUSER = 128;

        /// <summary>
        /// Protocol numbers are short, the same type as the short Protocol parameter of RS_TXFileEx
        /// and RS_RXFileEx further down.
        /// </summary>
        public const short PROTOCOL_ASCII = 0;
        public const short PROTOCOL_XMODEM = 1;
        public const short PROTOCOL_XMODEMCRC = 2;
        /// <summary>
        /// PROTOCOL_XMODEM1K and PROTOCOL_YMODEM both carry 3, so a comparison against either name
        /// matches the same number.
        /// </summary>
        public const short PROTOCOL_XMODEM1K = 3;
        public const short PROTOCOL_YMODEM = 3;
        public const short PROTOCOL_YMODEMBATCH = 4;
        public const short PROTOCOL_ZMODEM = 5;
        public const short PROTOCOL_ZMODEM_SAFE = 6;
        public const short PROTOCOL_3964 = 7;
        public const short PROTOCOL_YMODEM_G = 8;
        public const short PROTOCOL_KERMIT = 9;

        /// <summary>
        /// C# resolves constants regardless of textual order, so EXMODEM_START can use
        /// PROTOCOL_XMODEM_32K before its declaration; it evaluates to 10. With EXMODEM_END (16) it
        /// bounds an inclusive range of seven values. A protocol p is in that range when
        /// EXMODEM_START &lt;= p &amp;&amp; p &lt;= EXMODEM_END. For example, PROTOCOL_XMODEM_1K
        /// (14) passes, while PROTOCOL_XMODEM1K (3) does not.
        /// </summary>
        public const short EXMODEM_START = PROTOCOL_XMODEM_32K;
        public const short PROTOCOL_XMODEM_32K = 10;			// \  EXMODEM start
        public const short PROTOCOL_XMODEM_64K = 11;			// |
        public const short PROTOCOL_XMODEM_8K = 12;          // |  Xmodem block size
        public const short PROTOCOL_XMODEM_2K = 13;			// |
        public const short PROTOCOL_XMODEM_1K = 14;			// |
        public const short PROTOCOL_XMODEM_05K = 15;			// |
        public const short PROTOCOL_XMODEM_01K = 16;			// /

        /// <summary>
        /// The PROTOCOL_EXMODEM_ names are aliases with the same values 10 to 16, so either
        /// spelling selects the same protocol number.
        /// </summary>
        public const short PROTOCOL_EXMODEM_32K = PROTOCOL_XMODEM_32K;
        public const short PROTOCOL_EXMODEM_64K = PROTOCOL_XMODEM_64K;
        public const short PROTOCOL_EXMODEM_8K = PROTOCOL_XMODEM_8K;
        public const short PROTOCOL_EXMODEM_2K = PROTOCOL_XMODEM_2K;
        public const short PROTOCOL_EXMODEM_1K = PROTOCOL_XMODEM_1K;
        public const short PROTOCOL_EXMODEM_05K = PROTOCOL_XMODEM_05K;
        public const short PROTOCOL_EXMODEM_01K = PROTOCOL_XMODEM_01K;

        /// <summary>
        /// This is the upper end of the inclusive EXMODEM range: 16, the value of
        /// PROTOCOL_XMODEM_01K.
        /// </summary>
        public const short EXMODEM_END = PROTOCOL_XMODEM_01K;

        /// <summary>
        /// These numbers continue after the EXMODEM range, at 17 and 18.
        /// </summary>
        public const short PROTOCOL_HEIDENHAIN = 17;
        public const short PROTOCOL_BIN = 18;

        /// <summary>
        /// This equals PROTOCOL_BIN, the highest predefined number. PROTOCOL_USER at 64 leaves 19
        /// to 63 without a name.
        /// </summary>
        public const short LAST_PROTOCOL_DEFINED = 18;
        public const short PROTOCOL_USER = 64;

        /// <summary>
        /// Two zero-based sets reuse the same numbers under different names: 0 is CONNECT_CONNECTED
        /// here but CONNECT_STATE_IDLE in the set below. A returned value therefore has to be read
        /// against the set its call uses.
        /// </summary>
        public const short CONNECT_CONNECTED = 0;
        public const short CONNECT_USERBREAK = 1;
        public const short CONNECT_FAILED = 2;
        public const short CONNECT_THREAD_STARTED = 3;
        public const short CONNECT_THREAD_FAILED = 4;

        /// <summary>
        /// The state numbers rise in the order the names describe, from 0 to 4, so a range test
        /// such as state &gt;= CONNECT_STATE_DIAL separates later stages from idle and init.
        /// </summary>
        public const short CONNECT_STATE_IDLE = 0;      // idle
        public const short CONNECT_STATE_INIT = 1;      // in init
        public const short CONNECT_STATE_DIAL = 2;      // in dial
        public const short CONNECT_STATE_CONNECTING = 3;// in connection
        public const short CONNECT_STATE_CONNECTED = 4; // connected

        /// <summary>
        /// These are time spans in milliseconds. The name gives seconds, with an underscore for the
        /// decimal point, and the value is that span times 1000, so SEC0_05 is 50 and SEC_2 is
        /// 2000.
        /// </summary>
        public const int SEC0_01 = 10;
        public const int SEC0_05 = 50;
        public const int SEC0_1 = 100;
        public const int SEC0_2 = 200;
        public const int SEC0_3 = 300;
        public const int SEC0_4 = 400;
        public const int SEC0_5 = 500;
        public const int SEC_1 = 1000;
        public const int SEC_2 = 2000;
        public const int SEC_3 = 3000;
        public const int SEC_4 = 4000;
        public const int SEC_5 = 5000;
        public const int SEC_10 = 10000;
        public const int SEC_20 = 20000;
        public const int SEC_30 = 30000;
        public const int SEC_40 = 40000;
        public const int SEC_50 = 50000;
        /// <summary>
        /// The largest span, 60000 ms, fits easily in the Int32 wait parameters such as the
        /// WaitTime of RS_TXInTime.
        /// </summary>
        public const int SEC_60 = 60000;

        /// <summary>
        /// These are single-bit flags, 0x01 and 0x02, so they can be OR-ed together: both set gives
        /// 0x03.
        /// </summary>
        public const byte flRS485 = 0x01;
        public const byte flPORT_INIT = 0x02;

        /// <summary>
        /// Parity is given as a letter, but ComSetState, ComSetStateEx and ComSetDataStopParity
        /// take it as a byte, so callers cast it; for example, (byte)PARITY_NONE gives 78.
        /// </summary>
        public const char PARITY_NONE = 'N';
        public const char PARITY_EVEN = 'E';
        public const char PARITY_ODD = 'O';
        public const char PARITY_MARK = 'M';
        public const char PARITY_SPACE = 'S';                    // Tristateparity

        /// <summary>
        /// scOK is 0, and the error numbers here are positive: 1, 12 and 13, plus scINVIP (201) in
        /// the socket group.
        /// </summary>
        public const int scOK = 0;
        public const int scINVPORT = 1;
        public const int scINVBAUD = 12;
        public const int scINVFUNC = 13;

        /// <summary>
        /// These output bits combine by OR: DTR is bit 0, RTS bit 1 and OUT2 bit 3.
        /// </summary>
        public const byte SIGNAL_DTR = 0x01;
        public const byte SIGNAL_RTS = 0x02;
        public const byte SIGNAL_DTR_RTS = 0x03;
        public const byte SIGNAL_OUT2 = 0x08;
        public const byte SIGNAL_DTR_OUT2 = 0x09;
        public const byte SIGNAL_RTS_OUT2 = 0x0A;
        /// <summary>
        /// The combined names are precomputed ORs of the single bits. Here 0x01 | 0x02 | 0x08 =
        /// 0x0B, and SIGNAL_DTR_OUT2 above is 0x01 | 0x08 = 0x09.
        /// </summary>
        public const byte SIGNAL_DTR_RTS_OUT2 = 0x0B;
        /// <summary>
        /// SIGNAL_LOOP shares 0x10 with SIGNAL_CTS below, so a bit of 0x10 has to be read in the
        /// context of the call it goes to.
        /// </summary>
        public const byte SIGNAL_LOOP = 0x10;
        public const byte SIGNAL_NONE = 0x00;
        /// <summary>
        /// This is a second bit group: CTS 0x10, DSR 0x20 and XON 0x80. SIGNAL_NONE (0) is the
        /// empty combination.
        /// </summary>
        public const byte SIGNAL_CTS = 0x10;
        public const byte SIGNAL_DSR = 0x20;
        public const byte SIGNAL_DSR_CTS = 0x30;
        public const byte SIGNAL_XON = 0x80;
        /// <summary>
        /// 0x80 | 0x20 | 0x10 = 0xB0.
        /// </summary>
        public const byte SIGNAL_DSR_CTS_XON = 0xB0;

        /// <summary>
        /// Each bit marks one condition within a status byte and is tested with AND, as in (state
        /// &amp; PARITY_ERROR) != 0.
        /// </summary>
        public const byte RX_READY = 0x01;
        public const byte OVERRUN_ERROR = 0x02;
        public const byte PARITY_ERROR = 0x04;
        public const byte FRAMING_ERROR = 0x08;
        public const byte BREAK_DETECT = 0x10;
        public const byte TX_READY = 0x20;
        /// <summary>
        /// CLEAR_TO_SEND and DATA_SET_READY reuse 0x10 and 0x20 from BREAK_DETECT and TX_READY
        /// above. The same bit therefore means different things depending on which status byte it
        /// was read from.
        /// </summary>
        public const byte CLEAR_TO_SEND = 0x10;
        public const byte DATA_SET_READY = 0x20;
        public const byte RING_INDICATOR = 0x40;
        public const byte DATA_CARRIER_DETECT = 0x80;
        /// <summary>
        /// The change bits fill the low nibble, 0x01 to 0x08, and the level bits CLEAR_TO_SEND to
        /// DATA_CARRIER_DETECT fill the high nibble, 0x10 to 0x80, so both kinds fit in one byte
        /// without overlap.
        /// </summary>
        public const byte DELTA_CTS = 0x01;
        public const byte DELTA_DSR = 0x02;
        public const byte DELTA_RI = 0x04;
        public const byte DELTA_DCD = 0x08;

        /// <summary>
        /// These are three distinct values, 0, 1 and 2, chosen one at a time. They are not OR-ed,
        /// since brkChain is zero and could not be detected.
        /// </summary>
        public const byte brkChain = 0;
        public const byte brkDiscard = 1;
        public const byte brkNow = 2;

        /// <summary>
        /// The explicit "\0" makes the terminator part of the string. Converting it to bytes, for
        /// RSH_ModemInit or the byte[] forms of RS_ConnectEx, therefore yields a zero-terminated
        /// buffer, which byte[] marshaling would not add by itself.
        /// </summary>
        public const string HAYES_INIT_STRING = "ATE0L1M0Q0V1&C1&D2&S1S0=0" + "\0";
		/// <summary>
		/// This is identical to HAYES_INIT_STRING except for the digit after &amp;D: 0 here, 2
		/// there.
		/// </summary>
		public const string MODEM_SHARE_INIT_STRING = "ATE0L1M0Q0V1&C1&D0&S1S0=0" + "\0";
        /// <summary>
        /// Two byte-typed lengths, both 80.
        /// </summary>
        public const byte MAXMODEMRESULT = 80;
        public const byte MAXCONNECTRESULT = 80;

		/// <summary>
		/// Event bits, one per condition, combine by OR into the Int32 masks handed to
		/// ComGetSetEventMask and ComGetSetEventMaskEx.
		/// </summary>
		public const Int32 EV_RXCHAR = 0x00000001;						// Any Character received
		public const Int32 EV_RXFLAG = 0x00000002;						// Received Event character
		public const Int32 EV_TXEMPTY = 0x00000004;						// TxBuffer is empty
		public const Int32 EV_CTS = 0x00000008;							// CTS changed state
		public const Int32 EV_DSR = 0x00000010;							// DSR changed state
		public const Int32 EV_RLSD = 0x00000020;							// RLSD changed state
		public const Int32 EV_BREAK = 0x00000040;							// BREAK received
		public const Int32 EV_ERR = 0x00000080;							// Line status error occurred
		public const Int32 EV_RING = 0x00000100;							// Ring signal detected
		/// <summary>
		/// 0x400 follows 0x100 in this set; 0x200 carries no name here.
		/// </summary>
		public const Int32 EV_RX80FULL = 0x00000400;						// receive buffer is 80 percent full

		/// <summary>
		/// EV_RI is EV_RING (0x100) and EV_DCD is EV_RLSD (0x20), so testing either name of a pair
		/// tests the same bit.
		/// </summary>
		public const Int32 EV_RI = EV_RING;								// Ring Indicator
		public const Int32 EV_DCD = EV_RLSD;								// Data-Carrier-Detect

		/// <summary>
		/// These extended events use the upper bits 0x01000000 to 0x08000000, well away from the
		/// low range 0x1 to 0x400 above.
		/// </summary>
		public const Int32 EV_TXCACHE_EMPTY = 0x01000000;						// Internal TxCache is empty
		public const Int32 EV_RXCOUNT = 0x02000000;						// Receive buffer has x chars
		public const Int32 EV_CLOSE = 0x04000000;							// Connection closing
		/// <summary>
		/// Int32.MinValue is 0x80000000, the sign bit, so any mask that contains EV_3964 is
		/// negative. Test it with (mask &amp; EV_3964) != 0, not with mask &gt; 0.
		/// </summary>
		public const Int32 EV_3964 = Int32.MinValue;						// 3964(R) event
		public const Int32 EV_TRIGGER = 0x08000000;						// Set within ZModem and Kermit receive routines

		/// <summary>
		/// -1 has all 32 bits set in two's complement.
		/// </summary>
		public const Int32 ZEROEVENTMASK = -1;							// DefaultEventMask zero
		/// <summary>
		/// This works out to 0x5FD: 0x001 | 0x004 | 0x008 | 0x010 | 0x020 | 0x040 | 0x080 | 0x100 |
		/// 0x400. EV_RXFLAG (0x002) is the one low event it leaves out.
		/// </summary>
		public const Int32 STDEVENTMASK = (EV_RXCHAR | EV_TXEMPTY | EV_CTS | EV_DSR | EV_RLSD | EV_BREAK | EV_ERR | EV_RING | EV_RX80FULL);	// DefaultEventMask standard
		/// <summary>
		/// This works out to 0x485, from 0x001 | 0x004 | 0x080 | 0x400. It is a subset of
		/// STDEVENTMASK without the modem-line events CTS, DSR, RLSD, BREAK and RING.
		/// </summary>
		public const Int32 RS485EVENTMASK = (EV_RXCHAR | EV_TXEMPTY | EV_ERR | EV_RX80FULL);	// DefaultEventMask standard

		/// <summary>
		/// NULL and GET share 0xFFFF. RS_ProtStatus takes Int16 arguments, and 65535 does not fit a
		/// short, so passing these needs unchecked((short)PROTOCOL_STATUS_GET), which gives -1.
		/// </summary>
		public const Int32 PROTOCOL_STATUS_NULL = 0xFFFF;
		public const Int32 PROTOCOL_STATUS_GET = 0xFFFF;
		/// <summary>
		/// These are single bits, 0x1 to 0x8, that can be OR-ed together and fit a short without a
		/// cast.
		/// </summary>
		public const Int32 PROTOCOL_STATUS_STOP = 0x0001;
		public const Int32 PROTOCOL_STATUS_RUNNING = 0x0002;
		public const Int32 PROTOCOL_STATUS_VALUE = 0x0004;
		public const Int32 PROTOCOL_STATUS_DELAY = 0x0008;

		/// <summary>
		/// This direction pair, 0 and 1, is byte-typed like the BufDir parameters of the buffer
		/// functions below.
		/// </summary>
		public const byte DIR_INC = 0;
		public const byte DIR_OUT = 1;

        // OR combination for all flags
		public const Int32 SCOM_ONCOMM = (0x0001);
		public const Int32 SCOM_ONCONNECT = (0x0002);
		public const Int32 SCOM_ONFILE = (0x0004);
		public const Int32 SCOM_ONRXCHARS = (0x0008);
		public const Int32 SCOM_ONTXCHARS = (0x0010);
		public const Int32 SCOM_ONMONITOR = (0x0020);
		public const Int32 SCOM_ONPLUG = (0x0040);
		public const Int32 SCOM_ONTERMINAL = (0x0080);
		/// <summary>
		/// SCOM_DOEVENTS sits at 0x10000000, far above the eight flags 0x01 to 0x80, so it can be
		/// added to any combination of them without overlap.
		/// </summary>
		public const Int32 SCOM_DOEVENTS = 0x10000000;	

        /// <summary>
        /// The priorities run from 0 to 5, with MEDIUM and NORMAL sharing 2. PRIORITY_DEFAULT (15)
        /// lies outside that scale. ComGetSetPriority passes a byte by reference, so the native
        /// side can hand a value back in the same variable.
        /// </summary>
        public const byte PRIORITY_VERY_LOW = 0;
        public const byte PRIORITY_LOW = 1;
        public const byte PRIORITY_MEDIUM = 2;
        public const byte PRIORITY_NORMAL = 2;
        public const byte PRIORITY_HIGH = 3;
        public const byte PRIORITY_VERY_HIGH = 4;
        public const byte PRIORITY_ULTRA_HIGH = 5;
        public const byte PRIORITY_DEFAULT = 15;

        /// <summary>
        /// These byte values 0, 1 and 2 have the same type as the byte Action parameter of
        /// ComRS485.
        /// </summary>
        public const byte RS485DISABLE = 0x00;
        public const byte RS485ENABLE = 0x01;
        public const byte RS485STATUS = 0x02;

        /// <summary>
        /// These are short values 0 to 3, the type ComPortPresent returns.
        /// </summary>
        public const short PORT_UNAVAILABLE = 0;
        public const short PORT_AVAILABLE_READY = 1;
        public const short PORT_AVAILABLE_BUSY = 2;
        public const short PORT_AVAILABLE = 3;

        /// <summary>
        /// The values differ only in the two top bits (0x00, 0x40, 0x80, 0xC0), so pick one instead
        /// of OR-ing them. ComEnableFIFO takes its Threshold as a byte.
        /// </summary>
        public const byte THRESHOLD01 = 0;
        public const byte THRESHOLD04 = 0x40;
        public const byte THRESHOLD08 = 0x80;
        public const byte THRESHOLD14 = 0xC0;

        /// <summary>
        /// Distinct values 0 to 4, used one at a time.
        /// </summary>
        public const int infBREAK = 0;
        public const int infCONTINUE = 1;
        public const int infZRECOVERY = 2;
        public const int infCONTSESSION = 3;
        public const int infCLOSEFILE = 4;

        /// <summary>
        /// SC_MAXPATH matches MAX_PATH above at 512, and SC_SN_LEN is 128.
        /// </summary>
        public const int SC_MAXPATH = 512;
        public const int SC_SN_LEN = 128;

        // ZMODEM flags
        public const Int32 FLAG_ZMODEM_BITS = 0x00FF;
        /// <summary>
        /// Each ZMODEM flag is one bit inside FLAG_ZMODEM_BITS (0x00FF). That mask isolates this
        /// group from the YMODEM, ASCII and data-filter bits that can share the same Int32.
        /// </summary>
        public const Int32 FLAG_ZMODEM_FDX = 0x0001;
        public const Int32 FLAG_ZMODEM_OVIO = 0x0002;
        public const Int32 FLAG_ZMODEM_RES1 = 0x0004;
        public const Int32 FLAG_ZMODEM_RES2 = 0x0008;
        public const Int32 FLAG_ZMODEM_RES3 = 0x0010;
        public const Int32 FLAG_ZMODEM_CRC32 = 0x0020;
        /// <summary>
        /// 0x3F covers FDX through CRC32 (0x01 to 0x20) and leaves out LNAI (0x40) and EXTDATA
        /// (0x80), so flags &amp; ZMODEM_PROTOCOL_FLAGS keeps only the lower six bits.
        /// </summary>
        public const Int32 ZMODEM_PROTOCOL_FLAGS = 0x003F;
        public const Int32 FLAG_ZMODEM_LNAI = 0x0040;
        public const Int32 FLAG_ZMODEM_EXTDATA = 0x0080;

        // file options
        public const Int32 FO_ZM_ZF1_MASK = 0x008F;
        /// <summary>
        /// FO_ZM_ZF1_MASK (0x8F) keeps the low nibble, where the FO_ZM_RX_ numbers 1 to 8 sit as a
        /// count rather than as bits. It also keeps FO_ZM_SKIP_IF_ABSENT (0x80), and it drops
        /// FO_HONOR_DIR, FO_HONOR_OPTIONS and FO_ZM_RESUME. For example, FO_ZM_RX_REPLACE |
        /// FO_ZM_RESUME is 0x44, and 0x44 &amp; 0x8F is 0x04.
        /// </summary>
        public const Int32 FO_HONOR_DIR = 0x0010;
        public const Int32 FO_HONOR_OPTIONS = 0x0020;
        public const Int32 FO_ZM_RESUME = 0x0040;
        public const Int32 FO_ZM_SKIP_IF_ABSENT = 0x0080;
        /// <summary>
        /// These are numbers, not bits: FO_ZM_RX_APPEND (3) equals FO_ZM_RX_NEWER_OR_LONGER |
        /// FO_ZM_RX_IF_CRC. OR-ing two of them therefore yields a third value, so only one belongs
        /// in the low nibble at a time.
        /// </summary>
        public const Int32 FO_ZM_RX_NEWER_OR_LONGER = 1;
        public const Int32 FO_ZM_RX_IF_CRC = 2;
        public const Int32 FO_ZM_RX_APPEND = 3;
        public const Int32 FO_ZM_RX_REPLACE = 4;
        public const Int32 FO_ZM_RX_IF_DIFFERENT = 5;
        public const Int32 FO_ZM_RX_IF_ABSENT = 6;
        public const Int32 FO_ZM_RX_NEWER = 7;
        public const Int32 FO_ZM_RX_CHANGE_NAME = 8;
        /// <summary>
        /// 0x0100 lies outside FO_ZM_ZF1_MASK and has the same value as FLAG_YMODEM_USE_G below.
        /// </summary>
        public const Int32 FO_ZM_TXNORZ = 0x0100;

        // YMODEM flags
        public const Int32 FLAG_YMODEM_BITS = 0x0F00;
        /// <summary>
        /// The YMODEM flags are bits inside FLAG_YMODEM_BITS (0x0F00): 0x100, 0x200 and 0x800.
        /// Inside that mask, 0x400 carries no name.
        /// </summary>
        public const Int32 FLAG_YMODEM_USE_G = 0x0100;
        public const Int32 FLAG_YMODEM_LNAI = 0x0200;
        public const Int32 FLAG_SET_SYN_TIMEOUT = 0x0800;
        /// <summary>
        /// The hex literals exceed Int32.MaxValue, so unchecked is needed to store them. Each is
        /// the sign bit plus a size in the low bits: 0x80 is 128 and 0x400 is 1024, matching the
        /// number in the name.
        /// </summary>
        public const Int32 YMODEM_RX_BUFFER_128_CHK = unchecked((Int32)0x80000080);
        public const Int32 YMODEM_RX_BUFFER_1024_CHK = unchecked((Int32)0x80000400);

        /// <summary>
        /// XMODEM_REQ_FILE (0x3000) is 0x1000 | 0x2000, so it includes the XMODEM_REQ_FILE_INFO
        /// bit.
        /// </summary>
        public const short XMODEM_REQ_FILE_INFO = 0x1000;
        public const short XMODEM_REQ_FILE = 0x3000;
        /// <summary>
        /// This has the same value, 0x3000, as XMODEM_REQ_FILE.
        /// </summary>
        public const short KERMIT_REQ_FILE = 0x3000;

        // ASCII flags
        public const Int32 FLAG_ASCII_BITS = 0x00FFF000;
        /// <summary>
        /// The ASCII flags are single bits inside FLAG_ASCII_BITS (0x00FFF000), running from 0x1000
        /// up to FLAG_ASCII_TIMEOUT at 0x100000.
        /// </summary>
        public const Int32 FLAG_ASCII_STRIP_CR = 0x00001000;
        public const Int32 FLAG_ASCII_STRIP_LF = 0x00002000;
        public const Int32 FLAG_ASCII_STRIP_EOF = 0x00004000;
        public const Int32 FLAG_ASCII_STRIP_NULL = 0x00008000;
        public const Int32 FLAG_ASCII_ADD_LF_AFTER_CR = 0x00010000;
        public const Int32 FLAG_ASCII_ADD_CR_BEFORE_LF = 0x00020000;
        public const Int32 FLAG_ASCII_RX_CONTINUE_ON_EOF = 0x00040000;
        public const Int32 FLAG_ASCII_TX_STOP_ON_EOF = 0x00080000;
        public const Int32 FLAG_ASCII_TIMEOUT = 0x00100000;
        /// <summary>
        /// The reserved bits 0x02000000 to 0x08000000 lie outside FLAG_ASCII_BITS and inside the
        /// top byte covered by FLAG_DATA_FILTER_BITS.
        /// </summary>
        public const Int32 FLAG_ASCII_RES1 = 0x02000000;
        public const Int32 FLAG_ASCII_RES2 = 0x04000000;
        public const Int32 FLAG_ASCII_RES3 = 0x08000000;

        // data filter flags
        public const Int32 FLAG_DATA_FILTER_BITS = unchecked((Int32)0xFF000000);
        /// <summary>
        /// The data-filter flags use the top byte, 0xFF000000, which is stored with unchecked
        /// because it exceeds Int32.MaxValue. Each flag is one bit from 0x01000000 upward; for
        /// example, FLAG_DATA_FILTER_RX_STRIP_NULL | FLAG_DATA_FILTER_TX_DOUBLE_FF is 0x09000000.
        /// </summary>
        public const Int32 FLAG_DATA_FILTER_RX_STRIP_NULL = 0x01000000;
        public const Int32 FLAG_DATA_FILTER_TX_STRIP_NULL = 0x02000000;
        public const Int32 FLAG_DATA_FILTER_TX_ADD_NULL = 0x04000000;
        public const Int32 FLAG_DATA_FILTER_TX_DOUBLE_FF = 0x08000000;
        public const Int32 FLAG_DATA_FILTER_RX_STRIP_FF = 0x10000000;
        public const Int32 FLAG_DATA_FILTER_RES1 = 0x20000000;
        public const Int32 FLAG_DATA_FILTER_RES2 = 0x40000000;
        /// <summary>
        /// This is the top bit, 0x80000000, written as Int32.MinValue so that no unchecked cast is
        /// needed.
        /// </summary>
        public const Int32 FLAG_DATA_FILTER_RES3 = Int32.MinValue;

        /// <summary>
        /// DF_FILE is 0, so it cannot be detected with AND; it is what remains when none of the
        /// other DF_ bits is set.
        /// </summary>
        public const Int32 NULL_PREVIOUS = 0;
        public const Int32 DF_FILE = 0x00;
        public const Int32 DF_GLOBAL = 0x01;
        public const Int32 DF_DISABLE = 0x02;
        public const Int32 DF_PROT = 0x04;
        /// <summary>
        /// The DF_GET bits, 0x10 to 0x40, sit above the DF_ bits 0x01 to 0x04, so a get request and
        /// a setting can be told apart by masking.
        /// </summary>
        public const Int32 DF_GETFILE = 0x10;
        public const Int32 DF_GETGLOBAL = 0x20;
        public const Int32 DF_GETACTIVE = 0x40;

        // connection types
        public const byte INVALID_COMTYPE = 0xFF;
        /// <summary>
        /// INVALID_COMTYPE is 0xFF, outside every connection type assigned here (0 to 22).
        /// </summary>
        public const byte COMTYPE_RS232 = 0;
        /// <summary>
        /// RS232 and RS422 share 0, so a connection type of 0 does not tell them apart. Only the
        /// strings STR_VAL_COMTYPE_RS232 and STR_VAL_COMTYPE_RS422 further down differ.
        /// </summary>
        public const byte COMTYPE_RS422 = 0;
        public const byte COMTYPE_RS485 = 1;
        public const byte COMTYPE_TAPI = 2;
        /// <summary>
        /// CAPI and ISDN likewise share 10.
        /// </summary>
        public const byte COMTYPE_CAPI = 10;
        public const byte COMTYPE_ISDN = 10;
        /// <summary>
        /// These are the socket connection types, 20 to 22.
        /// </summary>
        public const byte COMTYPE_WINSOCK = 20;
        public const byte COMTYPE_WINSOCK_SERVER = 21;
        public const byte COMTYPE_WINSOCK_CLIENT = 22;

        /// <summary>
        /// A byte-typed length of 20.
        /// </summary>
        public const byte EXTENSIONSIZE = 20;

        /// <summary>
        /// These values equal SOCKET_PARAM_SET_COMTYPE, SOCKET_PARAM_GET_COMTYPE,
        /// CAPI_PARAM_SET_COMTYPE and CAPI_PARAM_GET_COMTYPE, so the comtype bits have the same
        /// value in all three parameter groups.
        /// </summary>
        public const short PARAM_SET_COMTYPE = 0x0100;
        public const short PARAM_GET_COMTYPE = 0x0200;
        /// <summary>
        /// 0x8000 does not fit a short, so the unchecked cast gives -32768, the sign bit of a
        /// short.
        /// </summary>
        public const short PARAM_EXT_STRUCT = unchecked((short)0x8000);

        // sockets
        public const byte scINVIP = 201;
        /// <summary>
        /// scINVIP (201) continues the positive sc error numbers, and MAX_IP_LEN is a byte length
        /// of 64.
        /// </summary>
        public const byte MAX_IP_LEN = 64;

        /// <summary>
        /// There is one short bit per request, from 0x0001 to 0x8000, and requests are OR-ed
        /// together; the RES names only reserve their bits.
        /// </summary>
        public const short SOCKET_PARAM_SET_IP = 0x0001;
        public const short SOCKET_PARAM_SET_PORT = 0x0002;
        public const short SOCKET_PARAM_GET_IP = 0x0004;
        public const short SOCKET_PARAM_GET_PORT = 0x0008;
        public const short SOCKET_PARAM_SET_MAX_CON = 0x0010;
        public const short SOCKET_PARAM_GET_MAX_CON = 0x0020;
        public const short SOCKET_PARAM_IS_SERVER_LISTEN = 0x0040;
        public const short SOCKET_PARAM_RES0080 = 0x0080;
        public const short SOCKET_PARAM_SET_COMTYPE = 0x0100;
        public const short SOCKET_PARAM_GET_COMTYPE = 0x0200;
        public const short SOCKET_PARAM_RES0400 = 0x0400;
        public const short SOCKET_PARAM_RES0800 = 0x0800;
        public const short SOCKET_PARAM_RES1000 = 0x1000;
        public const short SOCKET_PARAM_RES2000 = 0x2000;
        public const short SOCKET_PARAM_RES4000 = 0x4000;
        /// <summary>
        /// Like PARAM_EXT_STRUCT, this is -32768 after the unchecked cast. Widening it to Int32
        /// sign-extends it to 0xFFFF8000, so mask the result with 0xFFFF if only bit 15 is wanted.
        /// </summary>
        public const short SOCKET_PARAM_EXTENDED = unchecked((short)0x8000);

        /// <summary>
        /// This is a separate Int32 flag set whose values overlap the short set above: 0x0001 is
        /// SOCKET_PARAM_GET_CONNECT_TIME here but SOCKET_PARAM_SET_IP there. Values from the two
        /// sets are not combined in one argument.
        /// </summary>
        public const Int32 SOCKET_PARAM_GET_CONNECT_TIME = 0x0001;
        public const Int32 SOCKET_PARAM_GET_ALL_IP = 0x0002;
        public const Int32 SOCKET_PARAM_P2_STR_CONFIG = 0x0004;
        public const Int32 SOCKET_PARAM_GET_IP_OPTIONS = 0x0010;
        public const Int32 SOCKET_PARAM_SET_IP_OPTIONS = 0x0020;
        /// <summary>
        /// The IP option bits, 0x0200 to 0x0800, sit above the request bits 0x0001 to 0x0020 of
        /// this set.
        /// </summary>
        public const Int32 SOCKET_PARAM_IP_OPTION_V6 = 0x0200;
        public const Int32 SOCKET_PARAM_IP_OPTION_DUALSTACK = 0x0400;
        public const Int32 SOCKET_PARAM_IP_OPTION_NODELAY = 0x0800;

        /// <summary>
        /// These statuses share one scale with the CAPI values further down. It runs 0, 1 and 2
        /// here, then 3 to 5 from SC_STATUS_CONNECTED_L1 to SC_STATUS_DISCONNECTING_B3, and ends at
        /// 6, which is both SC_STATUS_CONNECTED and SC_STATUS_CONNECTED_B3.
        /// </summary>
        public const byte SC_STATUS_IDLE = 0;
        public const byte SC_STATUS_CONNECTING = 1;
        public const byte SC_STATUS_DISCONNECTING = 2;
        public const byte SC_STATUS_CONNECTED = 6;
        /// <summary>
        /// 0xFF marks an invalid status, outside the scale 0 to 6.
        /// </summary>
        public const byte SC_STATUS_INV = 0xFF;

        /// <summary>
        /// Each socket reason carries the same number as the CAPI_RR_ name with the same suffix: 0,
        /// 3, 4, 7 and 8.
        /// </summary>
        public const byte SOCKET_RR_ACCEPT = 0;
        public const byte SOCKET_RR_BUSY = 3;
        public const byte SOCKET_RR_UNAVAILABLE = 4;
        public const byte SOCKET_RR_INCOMPATIBLE = 7;
        public const byte SOCKET_RR_OUT_OF_ORDER = 8;

        // CAPI
        public const short CAPI_PARAM_EXT = 0x0001;
        /// <summary>
        /// CAPI_PARAM_CIPVAL and CAPI_PARAM_CIPVALUE are the same bit, 0x0004.
        /// </summary>
        public const short CAPI_PARAM_CTRL = 0x0002;
        public const short CAPI_PARAM_CIPVAL = 0x0004;
        public const short CAPI_PARAM_CIPVALUE = 0x0004;
        public const short CAPI_PARAM_CIPMASK = 0x0008;
        public const short CAPI_PARAM_INFOMASK = 0x0010;
        public const short CAPI_PARAM_GETREASONS = 0x0020;
        public const short CAPI_PARAM_GET_EXT = 0x0040;
        public const short CAPI_PARAM_GET_CTRL = 0x0080;
        public const short CAPI_PARAM_SET_COMTYPE = 0x0100;
        public const short CAPI_PARAM_GET_COMTYPE = 0x0200;
        public const short CAPI_PARAM_GET_CIPVAL = 0x0400;
        public const short CAPI_PARAM_GET_CIPMASK = 0x0800;
        public const short CAPI_PARAM_GETLLCDATA = 0x1000;
        public const short CAPI_PARAM_PUTLLCDATA = 0x2000;
        public const short CAPI_PARAM_RES4000 = 0x4000;
        /// <summary>
        /// This is -32768 after the unchecked cast, the sign bit of a short.
        /// </summary>
        public const short CAPI_PARAM_EXTENDED = unchecked((short)0x8000);

        /// <summary>
        /// Typed short, this is -32768. OR-ing it into an Int32 event mask sign-extends it to
        /// 0xFFFF8000, which also sets the EV_TXCACHE_EMPTY, EV_RXCOUNT, EV_CLOSE, EV_TRIGGER and
        /// EV_3964 bits. unchecked((ushort)EV_ISDN_INFO) gives 0x8000 alone.
        /// </summary>
        public const short EV_ISDN_INFO = unchecked((short)0x8000);

        /// <summary>
        /// These fill 3 to 5 in the SC_STATUS scale; SC_STATUS_CONNECTED_B3 equals
        /// SC_STATUS_CONNECTED (6).
        /// </summary>
        public const byte SC_STATUS_CONNECTED_L1 = 3;
        public const byte SC_STATUS_CONNECTING_B3 = 4;
        public const byte SC_STATUS_DISCONNECTING_B3 = 5;
        public const byte SC_STATUS_CONNECTED_B3 = 6;

        /// <summary>
        /// The reason numbers run 0 to 8 in sequence, and the socket reasons above reuse five of
        /// them.
        /// </summary>
        public const byte CAPI_RR_ACCEPT = 0;
        public const byte CAPI_RR_IGNORE = 1;
        public const byte CAPI_RR_NORMAL = 2;
        public const byte CAPI_RR_BUSY = 3;
        public const byte CAPI_RR_UNAVAILABLE = 4;
        public const byte CAPI_RR_FACILITY = 5;
        public const byte CAPI_RR_CHANNEL = 6;
        public const byte CAPI_RR_INCOMPATIBLE = 7;
        public const byte CAPI_RR_OUT_OF_ORDER = 8;

        /// <summary>
        /// These are single bits 0x01 to 0x08 and 0x40. CAPI_INFOMASK_ALL (0x7F) sets every bit
        /// from 0x01 to 0x40, including 0x10 and 0x20, which carry no name here.
        /// </summary>
        public const short CAPI_INFOMASK_CAUSE = 0x0001;
        public const short CAPI_INFOMASK_DATETIME = 0x0002;
        public const short CAPI_INFOMASK_DISPLAY = 0x0004;
        public const short CAPI_INFOMASK_UTU_INFO = 0x0008;
        public const short CAPI_INFOMASK_CHARGING = 0x0040;
        public const short CAPI_INFOMASK_ALL = 0x007F;

        /// <summary>
        /// Each CIP mask bit is 1 shifted left by the matching CAPI_CIPVAL_ number: speech 1 gives
        /// 0x2, packet mode 7 gives 0x80 and telephony 16 gives 0x10000. CAPI_CIPMASK_ANY is bit 0,
        /// and CAPI_SPEECH is a second name for bit 1.
        /// </summary>
        public const Int32 CAPI_CIPMASK_NONE = 0;
        public const Int32 CAPI_CIPMASK_ANY = 0x00000001;
        public const Int32 CAPI_SPEECH = 0x00000002;
        public const Int32 CAPI_CIPMASK_SPEECH = 0x00000002;
        public const Int32 CAPI_CIPMASK_DIGITAL_DATA = 0x00000004;
        public const Int32 CAPI_CIPMASK_DIGITAL_DATA2 = 0x00000008;
        public const Int32 CAPI_CIPMASK_3_AUDIO = 0x00000010;
        public const Int32 CAPI_CIPMASK_7_AUDIO = 0x00000020;
        public const Int32 CAPI_CIPMASK_PACKET_MODE = 0x00000080;
        public const Int32 CAPI_CIPMASK_56KBITS = 0x00000100;
        public const Int32 CAPI_CIPMASK_TELEPHONY = 0x00010000;
        /// <summary>
        /// 0x1FFF03FF sets bits 0 to 9 and 16 to 28, which covers every single mask named above.
        /// </summary>
        public const Int32 CAPI_CIPMASK_ALL = 0x1FFF03FF;

        /// <summary>
        /// CIP values are numbers, not bits. Turn one into its mask bit with 1 &lt;&lt; value; for
        /// example, CAPI_CIPVAL_56KBITS (8) gives 0x100, which is CAPI_CIPMASK_56KBITS.
        /// </summary>
        public const byte CAPI_CIPVAL_SPEECH = 1;
        public const byte CAPI_CIPVAL_DIGITAL_DATA = 2;
        public const byte CAPI_CIPVAL_DIGITAL_DATA2 = 3;
        public const byte CAPI_CIPVAL_3_AUDIO = 4;
        public const byte CAPI_CIPVAL_7_AUDIO = 5;
        public const byte CAPI_CIPVAL_PACKET_MODE = 7;
        public const byte CAPI_CIPVAL_56KBITS = 8;
        public const byte CAPI_CIPVAL_TELEPHONY = 16;

        /// <summary>
        /// B1, B2 and B3 are three separate small enumerations, each starting at 0, so the same
        /// number names a different entry in each layer set.
        /// </summary>
        public const byte B1_0_HDLC = 0;
        public const byte B1_1_TRANSPARENT = 1;
        public const byte B1_2_V110_SYNC = 2;
        public const byte B1_3_V110_ASSYNC = 3;
        public const byte B1_4_T30 = 4;
        public const byte B1_5_HDLC_INVERTED = 5;
        public const byte B1_6_HDLCR = 6;

        public const byte B2_0_X75 = 0;
        public const byte B2_1_TRANSPARENT = 1;
        public const byte B2_2_SDLC = 2;
        public const byte B2_3_LAPD = 3;
        public const byte B2_4_T30 = 4;
        public const byte B2_5_PPP = 5;
        public const byte B2_6_TRANSPARENT_NO_CRC = 6;

        public const byte B3_0_TRANSPARENT = 0;
        public const byte B3_1_T90NL = 1;
        public const byte B3_2_ISO8208 = 2;
        public const byte B3_3_X25_DCE = 3;
        public const byte B3_4_T30 = 4;

        /// <summary>
        /// CAPI_FACILITY (0x80), CAPI_CONNECT_B3 (0x82) and CAPI_CONNECT_B3_ACT (0x83) share
        /// numbers with CAPI_REQUEST, CAPI_INDICATION and CAPI_RESPONSE below. A byte therefore has
        /// to be read by its position as command or subcommand.
        /// </summary>
        public const byte CAPI_ALERT = 0x01;
        public const byte CAPI_CONNECT = 0x02;
        public const byte CAPI_CONNECT_ACT = 0x03;
        public const byte CAPI_DISCONNECT = 0x04;
        public const byte CAPI_LISTEN = 0x05;
        public const byte CAPI_INFO = 0x08;
        public const byte CAPI_SELECT_B_PROTOCOL = 0x41;
        public const byte CAPI_FACILITY = 0x80;
        public const byte CAPI_CONNECT_B3 = 0x82;
        public const byte CAPI_CONNECT_B3_ACT = 0x83;
        public const byte CAPI_DISCONNECT_B3 = 0x84;
        public const byte CAPI_DATA_B3 = 0x86;
        public const byte CAPI_CONNECT_B3_T90_ACT = 0x88;

        public const byte CAPI_REQUEST = 0x80;
        public const byte CAPI_CONFIRM = 0x81;
        public const byte CAPI_INDICATION = 0x82;
        public const byte CAPI_RESPONSE = 0x83;

        /// <summary>
        /// These are short result values: 0 to 3 are named as OK variants, and the larger values
        /// 0x1001 to 0x2001 are named as conditions.
        /// </summary>
        public const short CAPI_OK = 0x0000;
        public const short CAPI_OK_1 = 0x0001;
        public const short CAPI_OK_2 = 0x0002;
        public const short CAPI_OK_3 = 0x0003;
        public const short CAPI_TOO_MANY = 0x1001;
        public const short CAPI_BUFFER_FULL = 0x1103;
        public const short CAPI_QUEUE_OVERFLOW = 0x1105;
        public const short CAPI_BUSY = 0x1107;
        public const short CAPI_BUSY_STATE = 0x2001;

        /// <summary>
        /// Negative sentinels -1, -2 and -3, which cannot be confused with a non-negative threshold
        /// count.
        /// </summary>
        public const Int32 SCOMM_STD_RTHRESHOLD = -1;
        public const Int32 SCOMM_STRICT_RTHRESHOLD = -2;
        public const Int32 SCOMM_DEFAULT_RTHRESHOLD = -3;

        // port enumeration
        public const Int32 LEN_COMNAME = 64;
        /// <summary>
        /// -1 can never be a zero-based port index, so it marks an invalid one.
        /// </summary>
        public const Int32 INVALID_PORT_ID = -1;
        /// <summary>
        /// These option bits for port enumeration combine by OR.
        /// </summary>
        public const Int32 PORT_GET_NAMES_ONLY = 0x00000001;
        public const Int32 PORT_GET_TYPE_NAME = 0x00000002;
        public const Int32 PORT_USE_ALT_SEARCH_2 = 0x10000000;
        /// <summary>
        /// Controller id 0 is the invalid value, so any valid controller id is nonzero.
        /// </summary>
        public const Int32 INVALID_CAPI_CONTROLLER_ID = 0;
        public const Int32 PORT_GET_CAPI_CONTROLLER_COUNT = 0x00000010;
        public const Int32 PORT_GET_CAPI_BCHANNEL_COUNT = 0x00000020;
        public const Int32 PORT_GET_CAPI_BCHANNEL_BUSY = 0x00000040;
        /// <summary>
        /// This works out to 0x10000003: PORT_USE_ALT_SEARCH_2 (0x10000000) | PORT_GET_NAMES_ONLY
        /// (0x1) | PORT_GET_TYPE_NAME (0x2).
        /// </summary>
        public const Int32 STD_GET_PORT_MASK = (PORT_USE_ALT_SEARCH_2 | PORT_GET_NAMES_ONLY | PORT_GET_TYPE_NAME);

        /// <summary>
        /// AR_DEFAULT is 0 and the others are single bits 0x01 to 0x08, so the default is simply
        /// the absence of all four.
        /// </summary>
        public const Int32 AR_DEFAULT = 0x00;
        public const Int32 AR_ENABLE_DTR = 0x01;
        public const Int32 AR_ENABLE_RTS = 0x02;
        public const Int32 AR_DISABLE_DTR = 0x04;
        public const Int32 AR_DISABLE_RTS = 0x08;

        // network status guard
        public const Int32 SNG_STATUS = 0x0001;
        /// <summary>
        /// These function bits run from 0x0001 to 0x0004. SNG_STATUS and SNG_STATUS_RUNNING share
        /// 0x0001, but one belongs to the function set and the other to the status set.
        /// </summary>
        public const Int32 SNG_SETPOLLTIMER = 0x0002;
        public const Int32 SNG_SETEVENT = 0x0004;
        /// <summary>
        /// -1 sets every bit, so compare a result with SNG_STATUS_ERROR before testing the RUNNING
        /// or FAILURE bits; otherwise -1 would look like all of them at once.
        /// </summary>
        public const Int32 SNG_STATUS_ERROR = -1;
        public const Int32 SNG_STATUS_RUNNING = 0x0001;
        /// <summary>
        /// The failure bits, 0x0010 to 0x0080, are separate from the RUNNING bit 0x0001 and combine
        /// by OR.
        /// </summary>
        public const Int32 SNG_STATUS_FAILURE_CABLE = 0x0010;
        public const Int32 SNG_STATUS_FAILURE_ETHERNET = 0x0020;
        public const Int32 SNG_STATUS_FAILURE_ADDRESS = 0x0040;
        public const Int32 SNG_STATUS_FAILURE_ROUTING = 0x0080;

        /// <summary>
        /// Port states 0 to 2 and network states 11 and 12 share one numbering, with a gap between
        /// the two groups.
        /// </summary>
        public const Int32 SCOMM_PORT_STATE_NOTHING = 0;
        public const Int32 SCOMM_PORT_STATE_PLUGGED = 1;
        public const Int32 SCOMM_PORT_STATE_UNPLUGGED = 2;
        public const Int32 SCOMM_NETWORK_STATE_PLUGGED = 11;
        public const Int32 SCOMM_NETWORK_STATE_UNPLUGGED = 12;

        /// <summary>
        /// Values 0 to 2, selected one at a time.
        /// </summary>
        public const Int32 REP_PLUG_OFF = 0;
        public const Int32 REP_PLUG_ON = 1;
        public const Int32 REP_PLUG_STATUS = 2;

        /// <summary>
        /// Values 0 to 2, selected one at a time.
        /// </summary>
        public const Int32 SH_HANDLE_ALLOC = 0;
        public const Int32 SH_HANDLE_ALLOC2 = 1;
        public const Int32 SH_HANDLE_FREE = 2;

        // monitor
        public const Int32 SCMON_FUNC_STOP = 0;
        /// <summary>
        /// These function numbers are 0, 1 and 3 to 6, typed Int32 like the dwFunction parameter of
        /// RS_MonitorData.
        /// </summary>
        public const Int32 SCMON_FUNC_START = 1;
        public const Int32 SCMON_FUNC_GETDATA = 3;
        public const Int32 SCMON_FUNC_GETCOUNT = 4;
        public const Int32 SCMON_FUNC_CLEARBUFFER = 5;
        public const Int32 SCMON_FUNC_SETBUFFERSIZE = 6;

        /// <summary>
        /// Display modes numbered 0 to 3, chosen one at a time.
        /// </summary>
        public const Int32 SCMON_DISP_HEX = 0;
        public const Int32 SCMON_DISP_DEC = 1;
        public const Int32 SCMON_DISP_ASCII = 2;
        public const Int32 SCMON_DISP_MIXED = 3;

        // RS_WaitString flags
        public const Int32 WSCF_SMART = 0x00000000;
        /// <summary>
        /// WSCF_SMART is 0, the result when none of the mode bits 0x1 to 0x8 is set.
        /// </summary>
        public const Int32 WSCF_BINARY = 0x00000001;
        public const Int32 WSCF_IGNORECASE = 0x00000002;
        public const Int32 WSCF_IGNORE_MULTISTRING = 0x00000004;
        public const Int32 WSCF_IGNORE_WILDCARD = 0x00000008;
        /// <summary>
        /// The trigger bits run from 0x00010000 to 0x00080000, with an option bit at 0x01000000,
        /// all above the mode bits.
        /// </summary>
        public const Int32 WSCF_TRIGGER_ADD = 0x00010000;
        public const Int32 WSCF_TRIGGER_DEL = 0x00020000;
        public const Int32 WSCF_TRIGGER_CLEAR = 0x00040000;
        public const Int32 WSCF_TRIGGER_GET = 0x00080000;
        public const Int32 WSCF_TRIGGER_OPT_AMOUNT = 0x01000000;
        /// <summary>
        /// Int32.MinValue is the sign bit, 0x80000000.
        /// </summary>
        public const Int32 WSCF_ALERTING = Int32.MinValue;
        /// <summary>
        /// 0x8FFF0000 covers the sign bit and bits 16 to 27, so it keeps the trigger and option
        /// bits and drops the mode bits 0x1 to 0x8. For example, WSCF_TRIGGER_ADD | WSCF_IGNORECASE
        /// is 0x00010002, and 0x00010002 &amp; 0x8FFF0000 is 0x00010000. unchecked is needed
        /// because the literal exceeds Int32.MaxValue.
        /// </summary>
        public const Int32 WSCF_TRIGGER_FUNC = unchecked((Int32)0x8FFF0000);

        /// <summary>
        /// -1 marks the invalid device number.
        /// </summary>
        public const Int32 INV_TAPI_DEVICE = -1;

        // RS_OpenLink
        public const Int32 ERR_OL_WRONGPARAMETER = -1;
        /// <summary>
        /// These negative results run from -1 to -6, far from the -9999 band of the ERR codes
        /// above.
        /// </summary>
        public const Int32 ERR_OL_NOPORTFOUND = -2;
        public const Int32 ERR_OL_ERR_NOTCONNECTED = -3;
        public const Int32 ERR_OL_ERR_CONNECTED = -4;
        public const Int32 ERR_OL_ERR_COMTYPE = -5;
        public const Int32 ERR_OL_ERR_INIT = -6;

        /// <summary>
        /// These are key names as plain strings, typed string rather than byte, so they need
        /// converting before use in a byte[] argument.
        /// </summary>
        public const string SET_COMMID = "CommID";
        public const string SET_SERIAL = "Serial";
        public const string SET_HCOM = "HCOM";
        public const string SET_COMTYPE = "ComType";
        /// <summary>
        /// These are string forms of connection types. Unlike the byte COMTYPE_ values, RS232 and
        /// RS422 get different strings here.
        /// </summary>
        public const string STR_VAL_COMTYPE_RS232 = "RS232";
        public const string STR_VAL_COMTYPE_RS422 = "RS422";
        public const string STR_VAL_COMTYPE_RS485 = "RS485";
        public const string STR_VAL_COMTYPE_TAPI = "TAPI";
        public const string STR_VAL_COMTYPE_ISDN = "ISDN";
        public const string STR_VAL_COMTYPE_CLIENT = "TCPIP-CLIENT";
        /// <summary>
        /// Line-setting key names for baud rate, data bits, stop bits, parity and handshaking.
        /// </summary>
        public const string SET_BAUDRATE = "BaudRate";
        public const string SET_DATABITS = "DataBits";
        public const string SET_STOPBITS = "StopBits";
        public const string SET_PARITY = "Parity";
        public const string SET_HANDSHAKING = "Handshaking";
        /// <summary>
        /// Handshake values as upper-case strings.
        /// </summary>
        public const string STR_VAL_HANDSHACKING_NONE = "NONE";
        public const string STR_VAL_HANDSHACKING_CTS = "CTS";
        public const string STR_VAL_HANDSHACKING_DSR = "DSR";
        public const string STR_VAL_HANDSHACKING_XON = "XON";
        public const string SET_DTRSTATE = "DTR";
        public const string SET_RTSSTATE = "RTS";
        public const string SET_CONNECTTIMEOUT = "ConnectTimeout";
        public const string SET_CONNECTADDRESS = "ConnectAddress";
        public const string SET_MODEMINITSTRING = "ModemInitString";
        public const string SET_TAPIID = "TAPIDeviceId";
        /// <summary>
        /// SET_IP_ADDR and SET_PORT_ADDR repeat "IP" and "Port", so both names of each pair produce
        /// the same key.
        /// </summary>
        public const string SET_IP = "IP";
        public const string SET_PORT = "Port";
        public const string SET_IP_ADDR = "IP";
        public const string SET_PORT_ADDR = "Port";
        public const string SET_FAMILY = "Family";
        public const string SET_DUALSTACK = "DualStack";
        public const string SET_OWNEXTENSION = "OwnExtension";
        public const string SET_CONTROLLER = "Controller";
        public const string SET_CIPVALUE = "CIPValue";
        public const string SET_CIPMASK = "CIPMask";
        /// <summary>
        /// These keys are upper case, unlike the mixed-case keys above.
        /// </summary>
        public const string SET_TRACE = "TRACE";
        public const string SET_CFGSTRBUFSIZE = "STRBUFSIZE";
        public const string GET_ALLIP_FLAGS = "GETALLIPFLAGS";

        /// <summary>
        /// These selection bits are grouped by range: 0x0001 to 0x0004, then 0x0010 and 0x0020,
        /// then 0x0100.
        /// </summary>
        public const Int32 FALLIP_GET_UNICAST = 0x0001;
        public const Int32 FALLIP_GET_MULTICAST = 0x0002;
        public const Int32 FALLIP_GET_ANYCAST = 0x0004;
        public const Int32 FALLIP_GET_IPV4 = 0x0010;
        public const Int32 FALLIP_GET_IPV6 = 0x0020;
        public const Int32 FALLIP_GET_GATEWAYS = 0x0100;
        /// <summary>
        /// 0x0001 | 0x0010 = 0x0011.
        /// </summary>
        public const Int32 FALLIP_GET_STD = (FALLIP_GET_UNICAST | FALLIP_GET_IPV4);

        // in use bits
        public const Int32 INUSE_COMRESET = 0x00000001;
        /// <summary>
        /// The in-use bits run from 0x01 to 0x20, in the low range.
        /// </summary>
        public const Int32 INUSE_HANGUP = 0x00000002;
        public const Int32 INUSE_FILE_TRANSFER = 0x00000004;
        public const Int32 INUSE_WAITDATAPACKET = 0x00000008;
        public const Int32 INUSE_FILE_TRANSFER_QUEUE = 0x00000010;
        public const Int32 INUSE_DPCOLLECT = 0x00000020;
        /// <summary>
        /// The custom bits run from 0x00010000 to 0x00080000, apart from the predefined low bits.
        /// </summary>
        public const Int32 INUSE_CUSTOM_BIT_1 = 0x00010000;
        public const Int32 INUSE_CUSTOM_BIT_2 = 0x00020000;
        public const Int32 INUSE_CUSTOM_BIT_3 = 0x00040000;
        public const Int32 INUSE_CUSTOM_BIT_4 = 0x00080000;
        /// <summary>
        /// These are action values 0 to 2, not bits to OR with the INUSE masks. INUSE_BIT_GET is 0,
        /// so it cannot be detected with AND.
        /// </summary>
        public const Int32 INUSE_BIT_GET = 0;
        public const Int32 INUSE_BIT_SET = 1;
        public const Int32 INUSE_BIT_CLEAR = 2;

        // RS_JobProcessing
        public const Int32 JOB_IN_COMRESET = 0x0001;
        /// <summary>
        /// The JOB_IN_ values reuse the INUSE_ bit of the same name: COMRESET 0x01, HANGUP 0x02,
        /// FILE_TRANSFER 0x04, WAITDATAPACKET 0x08 and DPCOLLECT 0x20.
        /// </summary>
        public const Int32 JOB_IN_HANGUP = 0x0002;
        public const Int32 JOB_IN_WAITDATAPACKET = 0x0008;
        public const Int32 JOB_IN_DPCOLLECT = 0x0020;
        /// <summary>
        /// The dialing and nonblocking bits, 0x0200 to 0x0800, have no INUSE_ counterpart.
        /// </summary>
        public const Int32 JOB_IN_DIALING = 0x0200;
        public const Int32 JOB_IN_DIALING_NONBLOCKING = 0x0400;
        public const Int32 JOB_IN_FILE_TRANSFER = 0x0004;
        public const Int32 JOB_IN_FILE_TRANSFER_NONBLOCKING = 0x0800;

        // transfer file queue
        public const short FLAG_QUEUE_ADD = 0x0001;
        /// <summary>
        /// The queue flags are typed short, one bit each from 0x0001 to 0x0200.
        /// </summary>
        public const short FLAG_QUEUE_GET = 0x0002;
        public const short FLAG_QUEUE_DEL = 0x0004;
        public const short FLAG_QUEUE_CLEAR = 0x0008;
        public const short FLAG_QUEUE_STOP = 0x0010;
        public const short FLAG_QUEUE_PAUSE = 0x0020;
        public const short FLAG_QUEUE_GO = 0x0040;
        public const short FLAG_QUEUE_GET_FILESIZE = 0x0080;
        public const short FLAG_QUEUE_GET_FILECOUNT = 0x0100;
        public const short FLAG_QUEUE_STATUS = 0x0200;
        /// <summary>
        /// -1 is the error result, outside the non-negative flag values.
        /// </summary>
        public const short TFQ_ERROR = -1;

        /// <summary>
        /// FUNC_RX_FILE is 0 and FUNC_TX_FILE is 1; CURRENT_TFQ_FILE also equals 1.
        /// </summary>
        public const Int32 FUNC_RX_FILE = 0;
        public const Int32 FUNC_TX_FILE = 1;
        public const Int32 CURRENT_TFQ_FILE = 1;

        /// <summary>
        /// These continue the error band after ERRINVSETTINGS (-9992), down to -9987.
        /// </summary>
        public const Int32 ERRGOTNAK = (-9991);
        public const Int32 ERRCHECK = (-9990);
        public const Int32 ERRIGNORE = (-9989);
        public const Int32 ERRWRONGSEQ = (-9988);
        public const Int32 ERRTIMEOUTACK = (-9987);

        /// <summary>
        /// Value 1.
        /// </summary>
        public const Int32 FUNC_XMO_DOCRC = 1;

        // terminal
        public const byte scanESC = 1;
        /// <summary>
        /// Scan states 1 to 3; none of them is 0.
        /// </summary>
        public const byte scanESC2 = 2;
        public const byte scanDATA = 3;
        /// <summary>
        /// All three share the value 20.
        /// </summary>
        public const byte ANSISTRING = 20;
        public const byte VT52STRING = 20;
        public const byte TTYSTRING = 20;

 		#endregion

        #region [DLL - Delcarations]

        /// <summary>
        /// Each declaration binds a static method to a native export. EntryPoint names the export,
        /// ExactSpelling stops the runtime from also trying names with an A or W suffix, and
        /// StdCall sets the calling convention. The export is looked up on the first call, so a
        /// name mismatch surfaces then as EntryPointNotFoundException.
        /// </summary>
        [DllImport(@"SUPERCOM.DLL", EntryPoint = "ComFilterInit", CallingConvention = CallingConvention.StdCall, ExactSpelling=true)]
		public static extern int ComFilterInit(int Com,
			int dwNewFlags,
			int dwAction);

		/// <summary>
		/// BufDir is a byte direction of the kind DIR_INC and DIR_OUT provide.
		/// </summary>
		[DllImport(@"SUPERCOM.DLL", EntryPoint = "ComFilterFlush", CallingConvention = CallingConvention.StdCall, ExactSpelling=true)]
		public static extern byte ComFilterFlush(int Com,
			byte BufDir);

		/// <summary>
		/// Takes and returns a single byte per call.
		/// </summary>
		[DllImport(@"SUPERCOM.DLL", EntryPoint = "ComFilterRX", CallingConvention = CallingConvention.StdCall, ExactSpelling=true)]
		public static extern byte ComFilterRX(int Com,
			byte RCh);

		/// <summary>
		/// The byte[] goes as a pointer to its first element, with no length argument beside it.
		/// </summary>
		[DllImport(@"SUPERCOM.DLL", EntryPoint = "ComFilterTX", CallingConvention = CallingConvention.StdCall, ExactSpelling=true)]
		public static extern short ComFilterTX(int Com,
			byte[] lpBuffer);

		/// <summary>
		/// ComGetSysTime returns an int, and ComGetElapsedTime takes an int Start of the same type.
		/// </summary>
		[DllImport(@"SUPERCOM.DLL", EntryPoint = "ComGetSysTime", CallingConvention = CallingConvention.StdCall, ExactSpelling=true)]
		public static extern int ComGetSysTime();

		[DllImport(@"SUPERCOM.DLL", EntryPoint = "ComGetElapsedTime", CallingConvention = CallingConvention.StdCall, ExactSpelling=true)]
		public static extern int ComGetElapsedTime(int Start);

		/// <summary>
		/// Returns a short.
		/// </summary>
		[DllImport(@"SUPERCOM.DLL", EntryPoint = "ComGetVersion", CallingConvention = CallingConvention.StdCall, ExactSpelling=true)]
		public static extern short ComGetVersion();

		[DllImport(@"SUPERCOM.DLL", EntryPoint = "ComPortPresent", CallingConvention = CallingConvention.StdCall, ExactSpelling=true)]
		public static extern short ComPortPresent(int Com);		

		/// <summary>
		/// These four declarations of one export differ only in whether the name buffer and the
		/// extra data travel as managed objects or as IntPtr, so either can be IntPtr.Zero while
		/// the other is supplied. The ref TCOMPRESENTDATAEX forms let the native side fill the
		/// struct in place.
		/// </summary>
		[DllImport(@"SUPERCOM.DLL", EntryPoint = "ComPortPresentEx", CallingConvention = CallingConvention.StdCall, ExactSpelling=true)]
		public static extern int ComPortPresentEx(int dwPortIdx, int dwComType, byte[] lpszCOMName, ref TCOMPRESENTDATAEX pExtData);
		[DllImport(@"SUPERCOM.DLL", EntryPoint = "ComPortPresentEx", CallingConvention = CallingConvention.StdCall, ExactSpelling=true)]
		public static extern int ComPortPresentEx(int dwPortIdx, int dwComType, System.IntPtr lpszCOMName, ref TCOMPRESENTDATAEX pExtData);
		[DllImport(@"SUPERCOM.DLL", EntryPoint = "ComPortPresentEx", CallingConvention = CallingConvention.StdCall, ExactSpelling=true)]
		public static extern int ComPortPresentEx(int dwPortIdx, int dwComType, byte[] lpszCOMName, System.IntPtr pExtData);
		[DllImport(@"SUPERCOM.DLL", EntryPoint = "ComPortPresentEx", CallingConvention = CallingConvention.StdCall, ExactSpelling=true)]
		public static extern int ComPortPresentEx(int dwPortIdx, int dwComType, System.IntPtr lpszCOMName, System.IntPtr pExtData);

		/// <summary>
		/// SignalState is a byte, the type of the SIGNAL_ constants.
		/// </summary>
		[DllImport(@"SUPERCOM.DLL", EntryPoint = "ComSetDefaultConfig", CallingConvention = CallingConvention.StdCall, ExactSpelling=true)]
		public static extern byte ComSetDefaultConfig(int Com, byte SignalState);
        /// <summary>
        /// Every setting is passed by reference, so C# requires each variable to be assigned before
        /// the call, and the native side can write new values into them.
        /// </summary>
        [DllImport(@"SUPERCOM.DLL", EntryPoint = "ComSetDefaultConfigEx", CallingConvention = CallingConvention.StdCall, ExactSpelling = true)]
        public static extern byte ComSetDefaultConfigEx(int Com, ref int lpBaud,
			ref byte lpDataBits,
			ref byte lpStopBits,
			ref byte lpParity,
			ref byte lpFlow);
        /// <summary>
        /// A byte[] name gets no terminator from marshaling, so the array must contain its own zero
        /// byte if the callee reads up to one.
        /// </summary>
        [DllImport(@"SUPERCOM.DLL", EntryPoint = "ComLicense", CallingConvention = CallingConvention.StdCall, ExactSpelling = true)]
        public static extern int ComLicense(byte[] lpszCOMName);
		/// <summary>
		/// Returns void, so the call reports no outcome.
		/// </summary>
		[DllImport(@"SUPERCOM.DLL", EntryPoint = "ComSetCOMName", CallingConvention = CallingConvention.StdCall, ExactSpelling=true)]
		public static extern void ComSetCOMName(byte[] pszNewCOMName);

		/// <summary>
		/// These declarations of one export accept a raw pointer or one of three structs by
		/// reference. The argument's type decides which layout the native side sees, and anything
		/// it writes comes back in the caller's variable.
		/// </summary>
		[DllImport(@"SUPERCOM.DLL", EntryPoint = "ComGetSetConfig", CallingConvention = CallingConvention.StdCall, ExactSpelling=true)]
		public static extern byte ComGetSetConfig(Int32 Com,
			IntPtr pConfig);

		[DllImport(@"SUPERCOM.DLL", EntryPoint = "ComGetSetConfig", CallingConvention = CallingConvention.StdCall, ExactSpelling=true)]
		public static extern byte ComGetSetConfig(Int32 Com,
			ref TRS232PARAM Config);				//TGSRS232PARAM

		[DllImport(@"SUPERCOM.DLL", EntryPoint = "ComGetSetConfig", CallingConvention = CallingConvention.StdCall, ExactSpelling=true)]
		public static extern byte ComGetSetConfig(Int32 Com,
			ref TSOCKETPARAMS Config);				

		[DllImport(@"SUPERCOM.DLL", EntryPoint = "ComGetSetConfig", CallingConvention = CallingConvention.StdCall, ExactSpelling=true)]
		public static extern byte ComGetSetConfig(Int32 Com,
			ref TCAPIPARAMS Config);				//TGSCAPIPARAM

		/// <summary>
		/// ComGetSetConfigEx mirrors ComGetSetConfig, adding a second pointer argument and
		/// returning Int32 instead of byte.
		/// </summary>
		[DllImport(@"SUPERCOM.DLL", EntryPoint = "ComGetSetConfigEx", CallingConvention = CallingConvention.StdCall, ExactSpelling=true)]
		public static extern Int32 ComGetSetConfigEx(Int32 Com,
			System.IntPtr Config,
			System.IntPtr lpParam2);

		[DllImport(@"SUPERCOM.DLL", EntryPoint = "ComGetSetConfigEx", CallingConvention = CallingConvention.StdCall, ExactSpelling=true)]
		public static extern Int32 ComGetSetConfigEx(Int32 Com,
			ref TRS232PARAM Config,
			System.IntPtr lpParam2);

		[DllImport(@"SUPERCOM.DLL", EntryPoint = "ComGetSetConfigEx", CallingConvention = CallingConvention.StdCall, ExactSpelling=true)]
		public static extern Int32 ComGetSetConfigEx(Int32 Com,
			ref TSOCKETPARAMS Config,
			System.IntPtr lpParam2);

		[DllImport(@"SUPERCOM.DLL", EntryPoint = "ComGetSetConfigEx", CallingConvention = CallingConvention.StdCall, ExactSpelling=true)]
		public static extern Int32 ComGetSetConfigEx(Int32 Com,
			ref TCAPIPARAMS Config,
			System.IntPtr lpParam2);

		/// <summary>
		/// Here the second argument is a byte[], pinned and passed as a pointer to its first
		/// element.
		/// </summary>
		[DllImport(@"SUPERCOM.DLL", EntryPoint = "ComGetSetConfigEx", CallingConvention = CallingConvention.StdCall, ExactSpelling=true)]
		public static extern Int32 ComGetSetConfigEx(Int32 Com,
			ref TSOCKETPARAMS Config,
			byte[] lpParam2);

		/// <summary>
		/// The same export with three struct types by reference; whatever the native side writes
		/// lands in the struct passed.
		/// </summary>
		[DllImport(@"SUPERCOM.DLL", EntryPoint = "ComGetInfo", CallingConvention = CallingConvention.StdCall, ExactSpelling=true)]
		public static extern byte ComGetInfo(Int32 Com,
                                ref TRS232INFO pRS232Info);

		[DllImport(@"SUPERCOM.DLL", EntryPoint = "ComGetInfo", CallingConvention = CallingConvention.StdCall, ExactSpelling=true)]
		public static extern byte ComGetInfo(Int32 Com,
							ref TCAPIINFO pCAPIInfo);

		[DllImport(@"SUPERCOM.DLL", EntryPoint = "ComGetInfo", CallingConvention = CallingConvention.StdCall, ExactSpelling=true)]
		public static extern byte ComGetInfo(Int32 Com,
				                ref TSOCKETINFO pSocketInfo);


		/// <summary>
		/// Action is a byte, the type of RS485DISABLE, RS485ENABLE and RS485STATUS.
		/// </summary>
		[DllImport(@"SUPERCOM.DLL", EntryPoint = "ComRS485", CallingConvention = CallingConvention.StdCall, ExactSpelling=true)]
		public static extern byte ComRS485(Int32 Com, byte Action);

		/// <summary>
		/// Returns a byte rather than a bool, so compare it with IS_FALSE or IS_TRUE.
		/// </summary>
		[DllImport(@"SUPERCOM.DLL", EntryPoint = "ComValid", CallingConvention = CallingConvention.StdCall, ExactSpelling=true)]
		public static extern byte ComValid(int Com);


		[DllImport(@"SUPERCOM.DLL", EntryPoint = "ComInit", CallingConvention = CallingConvention.StdCall, ExactSpelling=true)]
		public static extern void ComInit(int Com);

		/// <summary>
		/// Takes an existing handle as IntPtr, the same type ComGethCom returns.
		/// </summary>
		[DllImport(@"SUPERCOM.DLL", EntryPoint = "ComInithCom", CallingConvention = CallingConvention.StdCall, ExactSpelling=true)]
		public static extern void ComInithCom(int Com,
			IntPtr hCom);


		/// <summary>
		/// Returns void. NewParity is a byte, so a PARITY_ letter needs a cast, and NewBaud is an
		/// int.
		/// </summary>
		[DllImport(@"SUPERCOM.DLL", EntryPoint = "ComSetState", CallingConvention = CallingConvention.StdCall, ExactSpelling=true)]
		public static extern void ComSetState(int Com,
			int NewBaud,
			byte NewDataBits,
			byte NewStopBits,
			byte NewParity,
			byte NewFlow);

		/// <summary>
		/// The five settings come back through ref parameters, so each variable must be assigned
		/// before the call and holds the result after it.
		/// </summary>
		[DllImport(@"SUPERCOM.DLL", EntryPoint = "ComGetState", CallingConvention = CallingConvention.StdCall, ExactSpelling=true)]
		public static extern void ComGetState(int Com,
			ref int NewBaud,
			ref byte NewDataBits,
			ref byte NewStopBits,
			ref byte NewParity,
			ref byte NewFlow);

		/// <summary>
		/// Like ComReset, plus a SignalState byte.
		/// </summary>
		[DllImport(@"SUPERCOM.DLL", EntryPoint = "ComResetEx", CallingConvention = CallingConvention.StdCall, ExactSpelling=true)]
		public static extern void ComResetEx(int Com,
			byte SignalState);

		/// <summary>
		/// Like ComSetState, plus a SignalState byte at the end.
		/// </summary>
		[DllImport(@"SUPERCOM.DLL", EntryPoint = "ComSetStateEx", CallingConvention = CallingConvention.StdCall, ExactSpelling=true)]
		public static extern void ComSetStateEx(int Com,
			int NewBaud,
			byte NewDataBits,
			byte NewStopBits,
			byte NewParity,
			byte NewFlow,
			byte SignalState);
 
        /// <summary>
        /// Returns Int32 and takes the parity letter as a byte; for example, (byte)PARITY_EVEN is
        /// 69.
        /// </summary>
        [DllImport(@"SUPERCOM.DLL", EntryPoint = "ComSetDataStopParity", CallingConvention = CallingConvention.StdCall, ExactSpelling = true)]
        public static extern Int32 ComSetDataStopParity(Int32 Com,
                                                          Byte DataBits,
                                                          Byte StopBits,
                                                          Byte cParity);

        /// <summary>
        /// The values come back through ref bytes. Cast the parity byte to char to compare it with
        /// the PARITY_ letters.
        /// </summary>
        [DllImport(@"SUPERCOM.DLL", EntryPoint = "ComGetDataStopParity", CallingConvention = CallingConvention.StdCall, ExactSpelling = true)]
        public static extern Int32 ComGetDataStopParity(Int32 Com,
                                                          ref Byte DataBits,
                                                          ref Byte StopBits,
                                                          ref Byte cParity);

		/// <summary>
		/// NewFlow is a byte.
		/// </summary>
		[DllImport(@"SUPERCOM.DLL", EntryPoint = "ComSetFlow", CallingConvention = CallingConvention.StdCall, ExactSpelling=true)]
		public static extern void ComSetFlow(int Com,
			byte NewFlow);

		/// <summary>
		/// Returns a short result code.
		/// </summary>
		[DllImport(@"SUPERCOM.DLL", EntryPoint = "ComResult", CallingConvention = CallingConvention.StdCall, ExactSpelling=true)]
		public static extern short ComResult(int Com);

		/// <summary>
		/// Returns the handle as IntPtr.
		/// </summary>
		[DllImport(@"SUPERCOM.DLL", EntryPoint = "ComGethCom", CallingConvention = CallingConvention.StdCall, ExactSpelling=true)]
		public static extern IntPtr ComGethCom(int Com);
     
                //*******************************************
		//	COM-Interface Functions 
		//*******************************************

		[DllImport(@"SUPERCOM.DLL", EntryPoint = "ComSpyChar", CallingConvention = CallingConvention.StdCall, ExactSpelling=true)]
		public static extern byte ComSpyChar(int Com,
			ref byte RCh);

		/// <summary>
		/// ComUngetChar takes its byte by value, while ComSpyChar above takes it by reference so
		/// the native side can write into it.
		/// </summary>
		[DllImport(@"SUPERCOM.DLL", EntryPoint = "ComUngetChar", CallingConvention = CallingConvention.StdCall, ExactSpelling=true)]
		public static extern byte ComUngetChar(int Com,
			byte SCh);

		/// <summary>
		/// SpyPos is an int position and BufDir a byte direction; RCh is filled by reference.
		/// </summary>
		[DllImport(@"SUPERCOM.DLL", EntryPoint = "ComSpyCharEx", CallingConvention = CallingConvention.StdCall, ExactSpelling=true)]
		public static extern byte ComSpyCharEx(int Com,
			ref byte RCh,
			byte BufDir,
			int SpyPos);

		/// <summary>
		/// Takes a direction, an int position and a replacement byte, and returns a byte result.
		/// </summary>
		[DllImport(@"SUPERCOM.DLL", EntryPoint = "ComSwapChar", CallingConvention = CallingConvention.StdCall, ExactSpelling=true)]
		public static extern byte ComSwapChar(int Com,
			byte BufDir,
			int SpyPos,
			byte NewCh);

		/// <summary>
		/// Takes only the port index and returns void.
		/// </summary>
		[DllImport(@"SUPERCOM.DLL", EntryPoint = "ComReset", CallingConvention = CallingConvention.StdCall, ExactSpelling=true)]
		public static extern void ComReset(int Com);

		/// <summary>
		/// ComFIFOEnabled, ComDisableFIFO and ComEnableFIFO all return a byte result.
		/// </summary>
		[DllImport(@"SUPERCOM.DLL", EntryPoint = "ComFIFOEnabled", CallingConvention = CallingConvention.StdCall, ExactSpelling=true)]
		public static extern byte ComFIFOEnabled(int Com);

		[DllImport(@"SUPERCOM.DLL", EntryPoint = "ComDisableFIFO", CallingConvention = CallingConvention.StdCall, ExactSpelling=true)]
		public static extern byte ComDisableFIFO(int Com);

		/// <summary>
		/// Threshold is a byte, the type of THRESHOLD01 to THRESHOLD14.
		/// </summary>
		[DllImport(@"SUPERCOM.DLL", EntryPoint = "ComEnableFIFO", CallingConvention = CallingConvention.StdCall, ExactSpelling=true)]
		public static extern byte ComEnableFIFO(int Com,
			byte Threshold);

		/// <summary>
		/// RCh is passed by reference so the native side can store the byte read, while the byte
		/// result reports the outcome separately.
		/// </summary>
		[DllImport(@"SUPERCOM.DLL", EntryPoint = "ComRead", CallingConvention = CallingConvention.StdCall, ExactSpelling=true)]
		public static extern byte ComRead(int Com,
			ref byte RCh);

		/// <summary>
		/// With no CharSet given, a char parameter is marshaled as a one-byte ANSI character, so
		/// this form converts the UTF-16 char through the system code page before the call.
		/// </summary>
		[DllImport(@"SUPERCOM.DLL", EntryPoint = "ComWrite", CallingConvention = CallingConvention.StdCall, ExactSpelling=true)]
		public static extern byte ComWrite(int Com,
			char SCh);

		/// <summary>
		/// This form passes the byte unchanged, which keeps binary values intact.
		/// </summary>
		[DllImport(@"SUPERCOM.DLL", EntryPoint = "ComWrite", CallingConvention = CallingConvention.StdCall, ExactSpelling=true)]
		public static extern byte ComWrite(int Com,
			byte SCh);

		/// <summary>
		/// ComKickOut has the same char and byte split as ComWrite, with the same ANSI conversion
		/// for the char form.
		/// </summary>
		[DllImport(@"SUPERCOM.DLL", EntryPoint = "ComKickOut", CallingConvention = CallingConvention.StdCall, ExactSpelling=true)]
		public static extern byte ComKickOut(int Com,
			char SCh);

		[DllImport(@"SUPERCOM.DLL", EntryPoint = "ComKickOut", CallingConvention = CallingConvention.StdCall, ExactSpelling=true)]
		public static extern byte ComKickOut(int Com,
			byte SCh);

		/// <summary>
		/// ComKickOutXOFF and ComKickOutXON take only the port index.
		/// </summary>
		[DllImport(@"SUPERCOM.DLL", EntryPoint = "ComKickOutXOFF", CallingConvention = CallingConvention.StdCall, ExactSpelling=true)]
		public static extern byte ComKickOutXOFF(int Com);

		[DllImport(@"SUPERCOM.DLL", EntryPoint = "ComKickOutXON", CallingConvention = CallingConvention.StdCall, ExactSpelling=true)]
		public static extern byte ComKickOutXON(int Com);

		/// <summary>
		/// Returns an int count for the direction given in BufDir.
		/// </summary>
		[DllImport(@"SUPERCOM.DLL", EntryPoint = "ComBufCount", CallingConvention = CallingConvention.StdCall, ExactSpelling=true)]
		public static extern int ComBufCount(int Com,
			byte BufDir);

		[DllImport(@"SUPERCOM.DLL", EntryPoint = "ComBufSize", CallingConvention = CallingConvention.StdCall, ExactSpelling=true)]
		public static extern int ComBufSize(int Com,
			byte BufDir);

		/// <summary>
		/// Sets both buffer sizes in one call, receive first and transmit second.
		/// </summary>
		[DllImport(@"SUPERCOM.DLL", EntryPoint = "ComSetBufSize", CallingConvention = CallingConvention.StdCall, ExactSpelling=true)]
		public static extern void ComSetBufSize(int Com,
			int RxBufferSize,
			int TxBufferSize);
		
		[DllImport(@"SUPERCOM.DLL", EntryPoint = "ComBufClear", CallingConvention = CallingConvention.StdCall, ExactSpelling=true)]
		public static extern void ComBufClear(int Com,
			byte BufDir);

		/// <summary>
		/// ComHWBufSize and ComHWBufCount take the same Com and BufDir pair as ComBufSize and
		/// ComBufCount.
		/// </summary>
		[DllImport(@"SUPERCOM.DLL", EntryPoint = "ComHWBufSize", CallingConvention = CallingConvention.StdCall, ExactSpelling=true)]
		public static extern int ComHWBufSize(int Com,
			byte BufDir);

		[DllImport(@"SUPERCOM.DLL", EntryPoint = "ComHWBufCount", CallingConvention = CallingConvention.StdCall, ExactSpelling=true)]
		public static extern int ComHWBufCount(int Com,
			byte BufDir);

		/// <summary>
		/// Sets both characters in one call, XON first.
		/// </summary>
		[DllImport(@"SUPERCOM.DLL", EntryPoint = "ComSetXONXOFFChars", CallingConvention = CallingConvention.StdCall, ExactSpelling=true)]
		public static extern void ComSetXONXOFFChars(int Com,
			byte NewXONChar,
			byte NewXOFFChar);

		/// <summary>
		/// Returns a short, although the setter takes two separate bytes.
		/// </summary>
		[DllImport(@"SUPERCOM.DLL", EntryPoint = "ComGetXONXOFFChars", CallingConvention = CallingConvention.StdCall, ExactSpelling=true)]
		public static extern short ComGetXONXOFFChars(int Com);

		/// <summary>
		/// State is an int here, while RS_SetXONState further down takes a byte.
		/// </summary>
		[DllImport(@"SUPERCOM.DLL", EntryPoint = "ComSetXONState", CallingConvention = CallingConvention.StdCall, ExactSpelling=true)]
		public static extern void ComSetXONState(int Com,
			int State);

		[DllImport(@"SUPERCOM.DLL", EntryPoint = "ComXONState", CallingConvention = CallingConvention.StdCall, ExactSpelling=true)]
		public static extern byte ComXONState(int Com);

		/// <summary>
		/// Count is separate from the array length, so it must not exceed SCh.Length. The array is
		/// pinned for the call and read from its first element.
		/// </summary>
		[DllImport(@"SUPERCOM.DLL", EntryPoint = "ComWriteEx", CallingConvention = CallingConvention.StdCall, ExactSpelling=true)]
		public static extern int ComWriteEx(int Com,
			byte[] SCh,
			int Count);
		/// <summary>
		/// This IntPtr form takes data already in unmanaged memory.
		/// </summary>
		[DllImport(@"SUPERCOM.DLL", EntryPoint = "ComWriteEx", CallingConvention = CallingConvention.StdCall, ExactSpelling = true)]
		public static extern int ComWriteEx(int Com,
					System.IntPtr SCh,
			int Count);
 										
		/// <summary>
		/// The native side writes into the pinned array, so the bytes are visible in RCh after the
		/// call. Count must not exceed RCh.Length.
		/// </summary>
		[DllImport(@"SUPERCOM.DLL", EntryPoint = "ComReadEx", CallingConvention = CallingConvention.StdCall, ExactSpelling=true)]
		public static extern int ComReadEx(int Com,
			byte[] RCh,
			int Count);
		[DllImport(@"SUPERCOM.DLL", EntryPoint = "ComReadEx", CallingConvention = CallingConvention.StdCall, ExactSpelling = true)]
		public static extern int ComReadEx(int Com,
					System.IntPtr RCh,
			int Count);
 		
		/// <summary>
		/// The marshaled function pointer stays valid only while the delegate is reachable. If the
		/// native side keeps calling it after this call returns, the caller has to hold a reference
		/// to the delegate, for example in a field.
		/// </summary>
		[DllImport(@"SUPERCOM.DLL", EntryPoint = "ComGetSetEventProc", CallingConvention = CallingConvention.StdCall, ExactSpelling=true)]
		public static extern PUSEREVENTPROC ComGetSetEventProc(Int32 Com,
			PUSEREVENTPROC pEventProc);

		/// <summary>
		/// This IntPtr form lets IntPtr.Zero be passed instead of a delegate.
		/// </summary>
		[DllImport(@"SUPERCOM.DLL", EntryPoint = "ComGetSetEventProc", CallingConvention = CallingConvention.StdCall, ExactSpelling = true)]
		public static extern PUSEREVENTPROC ComGetSetEventProc(Int32 Com,
			System.IntPtr pEventProc);

		/// <summary>
		/// Calls a given procedure with a port and an Int32 event value; the second form takes the
		/// procedure as a raw pointer.
		/// </summary>
		[DllImport(@"SUPERCOM.DLL", EntryPoint = "ComCallUserEventProc", CallingConvention = CallingConvention.StdCall, ExactSpelling=true)]
		public static extern Int32 ComCallUserEventProc(PUSEREVENTPROC lpEventProc,
			Int32 Com,
			Int32 dwSComEvent);
		[DllImport(@"SUPERCOM.DLL", EntryPoint = "ComCallUserEventProc", CallingConvention = CallingConvention.StdCall, ExactSpelling = true)]
		public static extern Int32 ComCallUserEventProc(
			System.IntPtr lpEventProc,
			Int32 Com,
			Int32 dwSComEvent);

		/// <summary>
		/// These four declarations of one export differ only in the delegate type of the callback
		/// and of the result. The compiler picks one by the argument's type, and the IntPtr form
		/// accepts IntPtr.Zero. The delegate-lifetime rule noted for ComGetSetEventProc applies
		/// here as well.
		/// </summary>
		[DllImport(@"SUPERCOM.DLL", EntryPoint = "ComDelegate", CallingConvention = CallingConvention.StdCall, ExactSpelling=true)]
		public static extern PUSEREVENTPROC ComDelegate(Int32 Com,
			Int32 dwType,
			System.IntPtr hWnd,
			PUSEREVENTPROC pEventProc);
        [DllImport(@"SUPERCOM.DLL", EntryPoint = "ComDelegate", CallingConvention = CallingConvention.StdCall, ExactSpelling = true)]
		public static extern PFILEINFOPROC ComDelegate(Int32 Com,
			Int32 dwType,
			System.IntPtr hWnd,
			PFILEINFOPROC pEventProc);
        [DllImport(@"SUPERCOM.DLL", EntryPoint = "ComDelegate", CallingConvention = CallingConvention.StdCall, ExactSpelling = true)]
		public static extern PCONNECTINFOPROC ComDelegate(Int32 Com,
			Int32 dwType,
			System.IntPtr hWnd,
			PCONNECTINFOPROC pEventProc);
		[DllImport(@"SUPERCOM.DLL", EntryPoint = "ComDelegate", CallingConvention = CallingConvention.StdCall, ExactSpelling = true)]
		public static extern System.IntPtr ComDelegate(Int32 Com,
			Int32 dwType,
			System.IntPtr hWnd,
			System.IntPtr pEventProc);

		/// <summary>
		/// dwFunctionCode is Int32, the type of REP_PLUG_OFF, REP_PLUG_ON and REP_PLUG_STATUS. The
		/// second form accepts IntPtr.Zero in place of a callback.
		/// </summary>
		[DllImport(@"SUPERCOM.DLL", EntryPoint = "RS_ReportPlug", CallingConvention = CallingConvention.StdCall, ExactSpelling=true)]
        public static extern Int32 RS_ReportPlug(Int32 dwFunctionCode, PPLUGINFOPROC pPlugEventProc);
		[DllImport(@"SUPERCOM.DLL", EntryPoint = "RS_ReportPlug", CallingConvention = CallingConvention.StdCall, ExactSpelling = true)]
		public static extern Int32 RS_ReportPlug(Int32 dwFunctionCode, System.IntPtr pPlugEventProc);

		/// <summary>
		/// Three declarations of one export: the second argument is a callback delegate, a raw
		/// pointer, or an Int32 by reference that the native side can read and write.
		/// </summary>
		[DllImport(@"SUPERCOM.DLL", EntryPoint = "RS_GuardNetworkStatus", CallingConvention = CallingConvention.StdCall, ExactSpelling = true)]
        public static extern Int32 RS_GuardNetworkStatus(Int32 dwFunctionCode, PPLUGINFOPROC pParam);
		[DllImport(@"SUPERCOM.DLL", EntryPoint = "RS_GuardNetworkStatus", CallingConvention = CallingConvention.StdCall, ExactSpelling = true)]
		public static extern Int32 RS_GuardNetworkStatus(Int32 dwFunctionCode, System.IntPtr pParam);
		[DllImport(@"SUPERCOM.DLL", EntryPoint = "RS_GuardNetworkStatus", CallingConvention = CallingConvention.StdCall, ExactSpelling = true)]
		public static extern Int32 RS_GuardNetworkStatus(Int32 dwFunctionCode, ref Int32 pParam);

		/// <summary>
		/// pTimeOut is passed by reference, so it must be assigned first and may hold a new value
		/// afterwards.
		/// </summary>
		[DllImport(@"SUPERCOM.DLL", EntryPoint = "ComAcceptClient", CallingConvention = CallingConvention.StdCall, ExactSpelling=true)]
		public static extern byte ComAcceptClient(int ServerCom, ref int pTimeOut);

		/// <summary>
		/// SHARED_HANDLE_INFO is passed by value, not by reference, so any change the native side
		/// makes to it does not come back.
		/// </summary>
		[DllImport(@"SUPERCOM.DLL", EntryPoint = "ComShareableHandle", CallingConvention = CallingConvention.StdCall, ExactSpelling=true)]
		public static extern IntPtr ComShareableHandle(IntPtr hConnection, SHARED_HANDLE_INFO dwInfo);

		/// <summary>
		/// Takes the new Int32 mask plus an event character and returns an Int32.
		/// </summary>
		[DllImport(@"SUPERCOM.DLL", EntryPoint = "ComGetSetEventMask", CallingConvention = CallingConvention.StdCall, ExactSpelling=true)]
		public static extern Int32 ComGetSetEventMask(Int32 Com,
			Int32 dwNewEventMask,
			byte cEventChar);

		/// <summary>
		/// TEVENTDATA goes by reference; the IntPtr form below passes IntPtr.Zero when no event
		/// data is wanted.
		/// </summary>
		[DllImport(@"SUPERCOM.DLL", EntryPoint = "ComGetSetEventMaskEx", CallingConvention = CallingConvention.StdCall, ExactSpelling=true)]
		public static extern Int32 ComGetSetEventMaskEx(Int32 Com,
			Int32 dwNewEventMask,
			ref TEVENTDATA EventData);

		[DllImport(@"SUPERCOM.DLL", EntryPoint = "ComGetSetEventMaskEx", CallingConvention = CallingConvention.StdCall, ExactSpelling=true)]
		public static extern Int32 ComGetSetEventMaskEx(Int32 Com,
			Int32 dwNewEventMask,
	        IntPtr NoEventData);

 		/// <summary>
 		/// The priority is passed by reference, so one byte both carries the new value and can
 		/// receive one back.
 		/// </summary>
 		[DllImport(@"SUPERCOM.DLL", EntryPoint = "ComGetSetPriority", CallingConvention = CallingConvention.StdCall, ExactSpelling=true)]
		public static extern byte ComGetSetPriority(
			ref byte lpPriority);

		/// <summary>
		/// ComBreakOn and ComBreakOff form a pair and take only the port index.
		/// </summary>
		[DllImport(@"SUPERCOM.DLL", EntryPoint = "ComBreakOn", CallingConvention = CallingConvention.StdCall, ExactSpelling=true)]
		public static extern void ComBreakOn(int Com);

		[DllImport(@"SUPERCOM.DLL", EntryPoint = "ComBreakOff", CallingConvention = CallingConvention.StdCall, ExactSpelling=true)]
		public static extern void ComBreakOff(int Com);

		/// <summary>
		/// Both return one status byte, to be tested bit by bit with AND.
		/// </summary>
		[DllImport(@"SUPERCOM.DLL", EntryPoint = "ComModemState", CallingConvention = CallingConvention.StdCall, ExactSpelling=true)]
		public static extern byte ComModemState(int Com);

		[DllImport(@"SUPERCOM.DLL", EntryPoint = "ComLineState", CallingConvention = CallingConvention.StdCall, ExactSpelling=true)]
		public static extern byte ComLineState(int Com);

		/// <summary>
		/// Each of these four raises or drops a single line and returns void.
		/// </summary>
		[DllImport(@"SUPERCOM.DLL", EntryPoint = "ComDTROn", CallingConvention = CallingConvention.StdCall, ExactSpelling=true)]
		public static extern void ComDTROn(int Com);

		[DllImport(@"SUPERCOM.DLL", EntryPoint = "ComDTROff", CallingConvention = CallingConvention.StdCall, ExactSpelling=true)]
		public static extern void ComDTROff(int Com);

		[DllImport(@"SUPERCOM.DLL", EntryPoint = "ComRTSOn", CallingConvention = CallingConvention.StdCall, ExactSpelling=true)]
		public static extern void ComRTSOn(int Com);

		[DllImport(@"SUPERCOM.DLL", EntryPoint = "ComRTSOff", CallingConvention = CallingConvention.StdCall, ExactSpelling=true)]
		public static extern void ComRTSOff(int Com);

		/// <summary>
		/// Each returns a byte for one line, comparable with IS_FALSE and IS_TRUE.
		/// </summary>
		[DllImport(@"SUPERCOM.DLL", EntryPoint = "ComStateDTR", CallingConvention = CallingConvention.StdCall, ExactSpelling=true)]
		public static extern byte ComStateDTR(int Com);

		[DllImport(@"SUPERCOM.DLL", EntryPoint = "ComStateRTS", CallingConvention = CallingConvention.StdCall, ExactSpelling=true)]
		public static extern byte ComStateRTS(int Com);

		[DllImport(@"SUPERCOM.DLL", EntryPoint = "ComStateCTS", CallingConvention = CallingConvention.StdCall, ExactSpelling=true)]
		public static extern byte ComStateCTS(int Com);

		[DllImport(@"SUPERCOM.DLL", EntryPoint = "ComStateDSR", CallingConvention = CallingConvention.StdCall, ExactSpelling=true)]
		public static extern byte ComStateDSR(int Com);

		[DllImport(@"SUPERCOM.DLL", EntryPoint = "ComStateDCD", CallingConvention = CallingConvention.StdCall, ExactSpelling=true)]
		public static extern byte ComStateDCD(int Com);

		[DllImport(@"SUPERCOM.DLL", EntryPoint = "ComStateRI", CallingConvention = CallingConvention.StdCall, ExactSpelling=true)]
		public static extern byte ComStateRI(int Com);

		/// <summary>
		/// These are change queries, one per line, each returning a byte.
		/// </summary>
		[DllImport(@"SUPERCOM.DLL", EntryPoint = "ComStateDeltaCTS", CallingConvention = CallingConvention.StdCall, ExactSpelling=true)]
		public static extern byte ComStateDeltaCTS(int Com);

		[DllImport(@"SUPERCOM.DLL", EntryPoint = "ComStateDeltaDSR", CallingConvention = CallingConvention.StdCall, ExactSpelling=true)]
		public static extern byte ComStateDeltaDSR(int Com);

		[DllImport(@"SUPERCOM.DLL", EntryPoint = "ComStateDeltaDCD", CallingConvention = CallingConvention.StdCall, ExactSpelling=true)]
		public static extern byte ComStateDeltaDCD(int Com);

		[DllImport(@"SUPERCOM.DLL", EntryPoint = "ComStateDeltaRI", CallingConvention = CallingConvention.StdCall, ExactSpelling=true)]
		public static extern byte ComStateDeltaRI(int Com);

		/// <summary>
		/// Returns an int.
		/// </summary>
		[DllImport(@"SUPERCOM.DLL", EntryPoint = "ComGetCharTime", CallingConvention = CallingConvention.StdCall, ExactSpelling=true)]
		public static extern int ComGetCharTime(int Com);

		/// <summary>
		/// ComEnterCritSec and ComLeaveCritSec take no arguments and form a pair, so calls should
		/// be balanced, for example with try/finally.
		/// </summary>
		[DllImport(@"SUPERCOM.DLL", EntryPoint = "ComEnterCritSec", CallingConvention = CallingConvention.StdCall, ExactSpelling=true)]
		public static extern void ComEnterCritSec();

		[DllImport(@"SUPERCOM.DLL", EntryPoint = "ComLeaveCritSec", CallingConvention = CallingConvention.StdCall, ExactSpelling=true)]
		public static extern void ComLeaveCritSec();

		/// <summary>
		/// These take Com as a byte, unlike the int used elsewhere; every zero-based index from 0
		/// to 254 fits.
		/// </summary>
		[DllImport(@"SUPERCOM.DLL", EntryPoint = "ComEnterCritPortSec", CallingConvention = CallingConvention.StdCall, ExactSpelling=true)]
		public static extern void ComEnterCritPortSec(byte Com);

		[DllImport(@"SUPERCOM.DLL", EntryPoint = "ComLeaveCritPortSec", CallingConvention = CallingConvention.StdCall, ExactSpelling=true)]
		public static extern void ComLeaveCritPortSec(byte Com);

		/// <summary>
		/// Bofs is a byte, so offsets range from 0 to 255. The Peek forms return byte, short, Int32
		/// and two IntPtr widths.
		/// </summary>
		[DllImport(@"SUPERCOM.DLL", EntryPoint = "ComPeekByte", CallingConvention = CallingConvention.StdCall, ExactSpelling=true)]
		public static extern byte ComPeekByte(int Com, byte Bofs);

		[DllImport(@"SUPERCOM.DLL", EntryPoint = "ComPeekWord", CallingConvention = CallingConvention.StdCall, ExactSpelling=true)]
		public static extern short ComPeekWord(int Com, byte Bofs);

		[DllImport(@"SUPERCOM.DLL", EntryPoint = "ComPeekLong", CallingConvention = CallingConvention.StdCall, ExactSpelling=true)]
		public static extern Int32 ComPeekLong(int Com, byte Bofs);

		[DllImport(@"SUPERCOM.DLL", EntryPoint = "ComPeekPointer", CallingConvention = CallingConvention.StdCall, ExactSpelling=true)]
		public static extern System.IntPtr ComPeekPointer(int Com, byte Bofs);

		[DllImport(@"SUPERCOM.DLL", EntryPoint = "ComPeekHandle", CallingConvention = CallingConvention.StdCall, ExactSpelling=true)]
		public static extern System.IntPtr ComPeekHandle(int Com, byte Bofs);

		/// <summary>
		/// The Poke forms mirror the Peek forms, adding a data argument of the matching width and
		/// returning a byte result.
		/// </summary>
		[DllImport(@"SUPERCOM.DLL", EntryPoint = "ComPokeByte", CallingConvention = CallingConvention.StdCall, ExactSpelling=true)]
		public static extern byte ComPokeByte(int Com, byte Bofs, byte data);

		[DllImport(@"SUPERCOM.DLL", EntryPoint = "ComPokeWord", CallingConvention = CallingConvention.StdCall, ExactSpelling=true)]
		public static extern byte ComPokeWord(int Com, byte Bofs, short data);

		[DllImport(@"SUPERCOM.DLL", EntryPoint = "ComPokeLong", CallingConvention = CallingConvention.StdCall, ExactSpelling=true)]
		public static extern byte ComPokeLong(int Com, byte Bofs, Int32 data);

		[DllImport(@"SUPERCOM.DLL", EntryPoint = "ComPokePointer", CallingConvention = CallingConvention.StdCall, ExactSpelling=true)]
		public static extern byte ComPokePointer(int Com, byte Bofs, System.IntPtr data);

		[DllImport(@"SUPERCOM.DLL", EntryPoint = "ComPokeHandle", CallingConvention = CallingConvention.StdCall, ExactSpelling=true)]
		public static extern byte ComPokeHandle(int Com, byte Bofs, System.IntPtr data);

		/// <summary>
		/// Takes a destination, a source and an Int32 byte count, all as raw pointers, and returns
		/// an IntPtr.
		/// </summary>
		[DllImport(@"SUPERCOM.DLL", EntryPoint = "SC_MoveMemory", CallingConvention = CallingConvention.StdCall, ExactSpelling=true)]
		public static extern System.IntPtr SC_MoveMemory(System.IntPtr pDest, System.IntPtr pSource, Int32 dwAmountBytes);

		#region SCMON

		// dll interface for the SCMON.DLL
		[DllImport(@"SCMON.DLL", EntryPoint = "RS_MonitorData", CallingConvention = CallingConvention.StdCall, ExactSpelling=true)]
		public static extern Int32 RS_MonitorData(Int32 Com,
			int dwFunction,
			byte[] lpBuffer,
			ref Int32 lpdwCount);
		/// <summary>
		/// Four declarations of one export, each pairing a managed or IntPtr buffer with a ref or
		/// IntPtr count. The ref count lets the native side write a number back.
		/// </summary>
		[DllImport(@"SCMON.DLL", EntryPoint = "RS_MonitorData", CallingConvention = CallingConvention.StdCall, ExactSpelling = true)]
		public static extern Int32 RS_MonitorData(Int32 Com,
			int dwFunction,
			System.IntPtr lpBuffer,
			ref Int32 lpdwCount);

		[DllImport(@"SCMON.DLL", EntryPoint = "RS_MonitorData", CallingConvention = CallingConvention.StdCall, ExactSpelling = true)]
		public static extern Int32 RS_MonitorData(Int32 Com,
			int dwFunction,
			byte[] lpBuffer,
			System.IntPtr lpdwCount);
		[DllImport(@"SCMON.DLL", EntryPoint = "RS_MonitorData", CallingConvention = CallingConvention.StdCall, ExactSpelling = true)]
		public static extern Int32 RS_MonitorData(Int32 Com,
			int dwFunction,
			System.IntPtr lpBuffer,
			System.IntPtr lpdwCount);

		#endregion


		//********************************/
		//	COMMON-SERVICE Functions 	*/
		//********************************/

		[DllImport(@"SUPERCOM.DLL", EntryPoint = "RS_TXOnLine", CallingConvention = CallingConvention.StdCall, ExactSpelling=true)]
		public static extern void RS_TXOnLine(int Com,
			byte SCh);

		/// <summary>
		/// RS_RXOnLine takes the byte by reference so the native side can write into it, while
		/// RS_TXOnLine above passes it by value.
		/// </summary>
		[DllImport(@"SUPERCOM.DLL", EntryPoint = "RS_RXOnLine", CallingConvention = CallingConvention.StdCall, ExactSpelling=true)]
		public static extern void RS_RXOnLine(int Com,
			ref byte SCh);

		/// <summary>
		/// WaitTime is Int32, the type of the SEC_ spans.
		/// </summary>
		[DllImport(@"SUPERCOM.DLL", EntryPoint = "RS_TXInTime", CallingConvention = CallingConvention.StdCall, ExactSpelling=true)]
		public static extern byte RS_TXInTime(int Com,
			byte SCh,
			Int32 WaitTime);

		/// <summary>
		/// Receives into SCh by reference with an Int32 wait time and returns a byte result.
		/// </summary>
		[DllImport(@"SUPERCOM.DLL", EntryPoint = "RS_RXInTime", CallingConvention = CallingConvention.StdCall, ExactSpelling=true)]
		public static extern byte RS_RXInTime(int Com,
			ref byte SCh,
			Int32 WaitTime);

		/// <summary>
		/// WaitTime is an Int32, so the SEC_ constants can be passed directly.
		/// </summary>
		[DllImport(@"SUPERCOM.DLL", EntryPoint = "RS_Delay", CallingConvention = CallingConvention.StdCall, ExactSpelling=true)]
		public static extern void RS_Delay(Int32 WaitTime);

		/// <summary>
		/// RS_GetYieldState and RS_SetYieldState form a getter and setter pair for one byte state.
		/// </summary>
		[DllImport(@"SUPERCOM.DLL", EntryPoint = "RS_GetYieldState", CallingConvention = CallingConvention.StdCall, ExactSpelling=true)]
		public static extern byte RS_GetYieldState();

		[DllImport(@"SUPERCOM.DLL", EntryPoint = "RS_SetYieldState", CallingConvention = CallingConvention.StdCall, ExactSpelling=true)]
		public static extern void RS_SetYieldState(byte State);

		/// <summary>
		/// The limits are short, both when read and when set.
		/// </summary>
		[DllImport(@"SUPERCOM.DLL", EntryPoint = "RS_XOFFLimit", CallingConvention = CallingConvention.StdCall, ExactSpelling=true)]
		public static extern short RS_XOFFLimit(int Com);

		[DllImport(@"SUPERCOM.DLL", EntryPoint = "RS_XONLimit", CallingConvention = CallingConvention.StdCall, ExactSpelling=true)]
		public static extern short RS_XONLimit(int Com);

		[DllImport(@"SUPERCOM.DLL", EntryPoint = "RS_SetXONLimit", CallingConvention = CallingConvention.StdCall, ExactSpelling=true)]
		public static extern void RS_SetXONLimit(int Com,
			short XONLimit);

		[DllImport(@"SUPERCOM.DLL", EntryPoint = "RS_SetXOFFLimit", CallingConvention = CallingConvention.StdCall, ExactSpelling=true)]
		public static extern void RS_SetXOFFLimit(int Com,
			short XOFFLimit);

		/// <summary>
		/// RS_SetXONState takes a byte State, while ComSetXONState above takes an int.
		/// </summary>
		[DllImport(@"SUPERCOM.DLL", EntryPoint = "RS_GetXONState", CallingConvention = CallingConvention.StdCall, ExactSpelling=true)]
		public static extern byte RS_GetXONState(int Com);

		[DllImport(@"SUPERCOM.DLL", EntryPoint = "RS_SetXONState", CallingConvention = CallingConvention.StdCall, ExactSpelling=true)]
		public static extern void RS_SetXONState(int Com,
			byte State);

		/// <summary>
		/// RS_UserBreak, RS_UserBreakPressed and the enable and disable calls take no port index.
		/// </summary>
		[DllImport(@"SUPERCOM.DLL", EntryPoint = "RS_UserBreak", CallingConvention = CallingConvention.StdCall, ExactSpelling=true)]
		public static extern byte RS_UserBreak();

		[DllImport(@"SUPERCOM.DLL", EntryPoint = "RS_DisableUserBreak", CallingConvention = CallingConvention.StdCall, ExactSpelling=true)]
		public static extern void RS_DisableUserBreak();

		[DllImport(@"SUPERCOM.DLL", EntryPoint = "RS_EnableUserBreak", CallingConvention = CallingConvention.StdCall, ExactSpelling=true)]
		public static extern void RS_EnableUserBreak();

		[DllImport(@"SUPERCOM.DLL", EntryPoint = "RS_UserBreakOption", CallingConvention = CallingConvention.StdCall, ExactSpelling=true)]
		public static extern void RS_UserBreakOption(Int32 Option);

		[DllImport(@"SUPERCOM.DLL", EntryPoint = "RS_UserBreakPressed", CallingConvention = CallingConvention.StdCall, ExactSpelling=true)]
		public static extern byte RS_UserBreakPressed();

		/// <summary>
		/// Three byte status queries for one port.
		/// </summary>
		[DllImport(@"SUPERCOM.DLL", EntryPoint = "RS_ErrorState", CallingConvention = CallingConvention.StdCall, ExactSpelling=true)]
		public static extern byte RS_ErrorState(int Com);

		[DllImport(@"SUPERCOM.DLL", EntryPoint = "RS_ModemState", CallingConvention = CallingConvention.StdCall, ExactSpelling=true)]
		public static extern byte RS_ModemState(int Com);

		[DllImport(@"SUPERCOM.DLL", EntryPoint = "RS_LineState", CallingConvention = CallingConvention.StdCall, ExactSpelling=true)]
		public static extern byte RS_LineState(int Com);

		/// <summary>
		/// minWait and maxWait are Int32 bounds.
		/// </summary>
		[DllImport(@"SUPERCOM.DLL", EntryPoint = "RS_TXCtlChar", CallingConvention = CallingConvention.StdCall, ExactSpelling=true)]
		public static extern void RS_TXCtlChar(int Com,
			byte SCh,
			Int32 minWait,
			Int32 maxWait);

		/// <summary>
		/// Len is a short, so one call covers at most 32767 bytes, and Result comes back by
		/// reference. RS_TXPInTimeEx takes Int32 lengths for larger packets.
		/// </summary>
		[DllImport(@"SUPERCOM.DLL", EntryPoint = "RS_TXPacket", CallingConvention = CallingConvention.StdCall, ExactSpelling=true)]
		public static extern void RS_TXPacket(int Com,
			byte[] cPacket,
			short Len,
			ref short Result);

		/// <summary>
		/// Same parameter shape as RS_TXPacket, with the same 32767-byte limit.
		/// </summary>
		[DllImport(@"SUPERCOM.DLL", EntryPoint = "RS_TXQPacket", CallingConvention = CallingConvention.StdCall, ExactSpelling=true)]
		public static extern void RS_TXQPacket(int Com,
			byte[] cPacket,
			short Len,
			ref short Result);

		/// <summary>
		/// Adds an Int32 per-character timeout; the IntPtr form takes the packet from unmanaged
		/// memory.
		/// </summary>
		[DllImport(@"SUPERCOM.DLL", EntryPoint = "RS_TXPInTime", CallingConvention = CallingConvention.StdCall, ExactSpelling=true)]
		public static extern void RS_TXPInTime(int Com,
			byte[] cPacket,
			short Len,
			Int32 OneChTimeOut,
			ref short Result);
		[DllImport(@"SUPERCOM.DLL", EntryPoint = "RS_TXPInTime", CallingConvention = CallingConvention.StdCall, ExactSpelling = true)]
		public static extern void RS_TXPInTime(int Com,
			System.IntPtr cPacket,
			short Len,
			Int32 OneChTimeOut,
			ref short Result);

		/// <summary>
		/// The Int32 Len and Result lift the 32767-byte limit of the short versions.
		/// </summary>
		[DllImport(@"SUPERCOM.DLL", EntryPoint = "RS_TXPInTimeEx", CallingConvention = CallingConvention.StdCall, ExactSpelling=true)]
		public static extern void RS_TXPInTimeEx(int Com,
			byte[] cPacket,
			Int32 Len,
			Int32 OneChTimeOut,
			ref Int32 Result);

		/// <summary>
		/// dwAmount is Int32, and the IntPtr form reads from unmanaged memory.
		/// </summary>
		[DllImport(@"SUPERCOM.DLL", EntryPoint = "RS_TXPacket9Bit", CallingConvention = CallingConvention.StdCall, ExactSpelling=true)]
		public static extern Int32 RS_TXPacket9Bit(Int32 Com,
			byte[] cBuffer,
			Int32 dwAmount,
			Int32 OneChTimeOut);
		[DllImport(@"SUPERCOM.DLL", EntryPoint = "RS_TXPacket9Bit", CallingConvention = CallingConvention.StdCall, ExactSpelling = true)]
		public static extern Int32 RS_TXPacket9Bit(Int32 Com,
			System.IntPtr pBuffer,
			Int32 dwAmount,
			Int32 OneChTimeOut);

		/// <summary>
		/// Adds an Int32 nPosOfModeByte to the RS_TXPacket9Bit parameters.
		/// </summary>
		[DllImport(@"SUPERCOM.DLL", EntryPoint = "RS_TXPacket9BitCond", CallingConvention = CallingConvention.StdCall, ExactSpelling=true)]
		public static extern Int32 RS_TXPacket9BitCond(Int32 Com,
			byte[] cBuffer,
			Int32 dwAmount,
			Int32 OneChTimeOut,
			Int32 nPosOfModeByte);
		[DllImport(@"SUPERCOM.DLL", EntryPoint = "RS_TXPacket9BitCond", CallingConvention = CallingConvention.StdCall, ExactSpelling = true)]
		public static extern Int32 RS_TXPacket9BitCond(Int32 Com,
			System.IntPtr pBuffer,
			Int32 dwAmount,
			Int32 OneChTimeOut,
			Int32 nPosOfModeByte);

		/// <summary>
		/// Len is a short, so at most 32767 bytes per call, and the native side writes into the
		/// pinned array.
		/// </summary>
		[DllImport(@"SUPERCOM.DLL", EntryPoint = "RS_RXPacket", CallingConvention = CallingConvention.StdCall, ExactSpelling=true)]
		public static extern void RS_RXPacket(int Com,
			byte[] cPacket,
			short Len,
			ref short Result);

		[DllImport(@"SUPERCOM.DLL", EntryPoint = "RS_RXQPacket", CallingConvention = CallingConvention.StdCall, ExactSpelling=true)]
		public static extern void RS_RXQPacket(int Com,
			byte[] cPacket,
			short Len,
			ref short Result);

		/// <summary>
		/// Same parameter shape as RS_TXPInTime, including the short Len and Result.
		/// </summary>
		[DllImport(@"SUPERCOM.DLL", EntryPoint = "RS_RXPInTime", CallingConvention = CallingConvention.StdCall, ExactSpelling=true)]
		public static extern void RS_RXPInTime(int Com,
			byte[] cPacket,
			short Len,
			Int32 OneChTimeOut,
			ref short Result);

		/// <summary>
		/// Int32 lengths, as in RS_TXPInTimeEx.
		/// </summary>
		[DllImport(@"SUPERCOM.DLL", EntryPoint = "RS_RXPInTimeEx", CallingConvention = CallingConvention.StdCall, ExactSpelling=true)]
		public static extern void RS_RXPInTimeEx(int Com,
			byte[] cPacket,
			Int32 Len,
			Int32 OneChTimeOut,
			ref Int32 Result);

		/// <summary>
		/// Returns a byte computed over the first Len bytes; Len is a short, so at most 32767
		/// bytes.
		/// </summary>
		[DllImport(@"SUPERCOM.DLL", EntryPoint = "RS_GetChkSum", CallingConvention = CallingConvention.StdCall, ExactSpelling=true)]
		public static extern byte RS_GetChkSum(byte[] cPacket,
			short Len);

		/// <summary>
		/// Same shape as RS_GetChkSum.
		/// </summary>
		[DllImport(@"SUPERCOM.DLL", EntryPoint = "RS_GetBCC", CallingConvention = CallingConvention.StdCall, ExactSpelling=true)]
		public static extern byte RS_GetBCC(byte[] cPacket,
			short Len);

		/// <summary>
		/// The result comes back in a short, so values of 0x8000 and above read as negative;
		/// unchecked((ushort)crc) gives the 0 to 65535 form.
		/// </summary>
		[DllImport(@"SUPERCOM.DLL", EntryPoint = "RS_GetCRC_CCITT", CallingConvention = CallingConvention.StdCall, ExactSpelling=true)]
		public static extern void RS_GetCRC_CCITT(byte[] cPacket,
			short Len,
			ref short CRC);

		/// <summary>
		/// The same short signedness applies here as for RS_GetCRC_CCITT.
		/// </summary>
		[DllImport(@"SUPERCOM.DLL", EntryPoint = "RS_GetCRC16", CallingConvention = CallingConvention.StdCall, ExactSpelling = true)]
		public static extern void RS_GetCRC16(byte[] cPacket,
			short Len,
			ref short CRC);

		/// <summary>
		/// The Int32 result reads as negative when bit 31 is set; unchecked((uint)crc32) gives the
		/// 0 to 4294967295 form.
		/// </summary>
		[DllImport(@"SUPERCOM.DLL", EntryPoint = "RS_GetCRC_CCITT32", CallingConvention = CallingConvention.StdCall, ExactSpelling=true)]
		public static extern void RS_GetCRC_CCITT32(byte[] cPacket,
			short Len,
			ref Int32 CRC32);

		/// <summary>
		/// crc is passed by reference so the native side can update it. Carrying one variable
		/// across calls lets a byte sequence be fed in one byte at a time.
		/// </summary>
		[DllImport(@"SUPERCOM.DLL", EntryPoint = "Do_CRC", CallingConvention = CallingConvention.StdCall, ExactSpelling=true)]
		public static extern byte Do_CRC(
			ref short crc,
			byte c);

		[DllImport(@"SUPERCOM.DLL", EntryPoint = "Do_CRC16", CallingConvention = CallingConvention.StdCall, ExactSpelling=true)]
		public static extern byte Do_CRC16(
			ref short crc,
			byte c);

		/// <summary>
		/// Same per-byte shape with an Int32 value.
		/// </summary>
		[DllImport(@"SUPERCOM.DLL", EntryPoint = "Do_CRC32", CallingConvention = CallingConvention.StdCall, ExactSpelling=true)]
		public static extern byte Do_CRC32(
			ref Int32 crc32,
			byte c);

		/// <summary>
		/// These four declarations of one export differ in which buffers and counts go as managed
		/// arrays or refs and which go as IntPtr; the IntPtr positions accept IntPtr.Zero. dwFlags
		/// is Int32, the type of the WSCF_ values.
		/// </summary>
		[DllImport(@"SUPERCOM.DLL", EntryPoint = "RS_WaitString", CallingConvention = CallingConvention.StdCall, ExactSpelling=true)]
		public static extern Int32 RS_WaitString(int Com,
			byte[] lpRetBuffer,
			ref Int32 lpdwRetLen,
			byte[] lpDataToWait,
			Int32 dwDataLen,
			ref Int32 pTimeOut,
			Int32 dwFlags);
		[DllImport(@"SUPERCOM.DLL", EntryPoint = "RS_WaitString", CallingConvention = CallingConvention.StdCall, ExactSpelling = true)]
		public static extern Int32 RS_WaitString(int Com,
			System.IntPtr lpRetBuffer,
			System.IntPtr lpdwRetLen,
			byte[] lpDataToWait,
			Int32 dwDataLen,
			System.IntPtr pTimeOut,
			Int32 dwFlags);

		[DllImport(@"SUPERCOM.DLL", EntryPoint = "RS_WaitString", CallingConvention = CallingConvention.StdCall, ExactSpelling=true)]
		public static extern Int32 RS_WaitString(int Com,
			byte[] lpRetBuffer,
			ref Int32 lpdwRetLen,
			System.IntPtr lpDataToWait,
			System.IntPtr dwDataLen,
			System.IntPtr pTimeOut,
			Int32 dwFlags);
		[DllImport(@"SUPERCOM.DLL", EntryPoint = "RS_WaitString", CallingConvention = CallingConvention.StdCall, ExactSpelling = true)]
		public static extern Int32 RS_WaitString(int Com,
			System.IntPtr lpRetBuffer,
			System.IntPtr lpdwRetLen,
			System.IntPtr lpDataToWait,
			System.IntPtr dwDataLen,
			System.IntPtr pTimeOut,
			Int32 dwFlags);

		/// <summary>
		/// lpdwRetBufLen and pTimeOut are passed by reference, so both must be assigned first and
		/// may hold new values after the call.
		/// </summary>
		[DllImport(@"SUPERCOM.DLL", EntryPoint = "RS_GetDataPacket", CallingConvention = CallingConvention.StdCall, ExactSpelling=true)]
		public static extern Int32 RS_GetDataPacket(int Com,
			byte[] lpRetBuffer,
			ref Int32 lpdwRetBufLen,
			byte[] pStartString,
			Int32 dwStartLen,
			byte[] pEndString,
			Int32 dwEndLen,
			Int32 dwMaxChars,
			ref Int32 pTimeOut);

		//********************************/
		//	COMMON-TRIGGER Functions	*/
		//********************************/

		[DllImport(@"SUPERCOM.DLL", EntryPoint = "TriggerAdd", CallingConvention = CallingConvention.StdCall, ExactSpelling=true)]
		public static extern byte TriggerAdd(int Com,
			byte[] pTriggerBuffer,
			Int32 TriggerLen);

		/// <summary>
		/// TriggerAdd and TriggerDel take the same buffer and length pair.
		/// </summary>
		[DllImport(@"SUPERCOM.DLL", EntryPoint = "TriggerDel", CallingConvention = CallingConvention.StdCall, ExactSpelling=true)]
		public static extern byte TriggerDel(int Com,
			byte[] pTriggerBuffer,
			Int32 TriggerLen);

		[DllImport(@"SUPERCOM.DLL", EntryPoint = "TriggerClear", CallingConvention = CallingConvention.StdCall, ExactSpelling=true)]
		public static extern byte TriggerClear(int Com);

		/// <summary>
		/// pTriggerLen goes by reference, so the native side can report a length back.
		/// </summary>
		[DllImport(@"SUPERCOM.DLL", EntryPoint = "TriggerSignaled", CallingConvention = CallingConvention.StdCall, ExactSpelling=true)]
		public static extern byte TriggerSignaled(int Com,
			byte[] pTriggerBuffer,
			ref Int32 pTriggerLen);

		/// <summary>
		/// Takes an Int32 Id, with the buffer and a length by reference.
		/// </summary>
		[DllImport(@"SUPERCOM.DLL", EntryPoint = "TriggerGetZMODEM", CallingConvention = CallingConvention.StdCall, ExactSpelling=true)]
		public static extern void TriggerGetZMODEM(Int32 Id,
			byte[] pTriggerBuffer,
			ref Int32 pTriggerLen);

		[DllImport(@"SUPERCOM.DLL", EntryPoint = "TriggerGetKERMIT", CallingConvention = CallingConvention.StdCall, ExactSpelling=true)]
		public static extern void TriggerGetKERMIT(
			byte[] pTriggerBuffer,
			ref Int32 pTriggerLen);

		[DllImport(@"SUPERCOM.DLL", EntryPoint = "TriggerGetEXMODEM", CallingConvention = CallingConvention.StdCall, ExactSpelling=true)]
		public static extern void TriggerGetEXMODEM(
			byte[] pTriggerBuffer,
			ref Int32 pTriggerLen);

		/// <summary>
		/// Byte results for three checks over the same kind of buffer and length pair.
		/// </summary>
		[DllImport(@"SUPERCOM.DLL", EntryPoint = "TriggerIsEXMODEM", CallingConvention = CallingConvention.StdCall, ExactSpelling=true)]
		public static extern byte TriggerIsEXMODEM(
			byte[] pTriggerBuffer,
			Int32 TriggerLen);

		[DllImport(@"SUPERCOM.DLL", EntryPoint = "TriggerIsZMODEM", CallingConvention = CallingConvention.StdCall, ExactSpelling=true)]
		public static extern byte TriggerIsZMODEM(
			byte[] pTriggerBuffer,
			Int32 TriggerLen);

		[DllImport(@"SUPERCOM.DLL", EntryPoint = "TriggerIsKERMIT", CallingConvention = CallingConvention.StdCall, ExactSpelling=true)]
		public static extern byte TriggerIsKERMIT(
			byte[] pTriggerBuffer,
			Int32 TriggerLen);

		/// <summary>
		/// bSetTrigger is a byte, suited to IS_TRUE or IS_FALSE.
		/// </summary>
		[DllImport(@"SUPERCOM.DLL", EntryPoint = "TriggersEXMODEM", CallingConvention = CallingConvention.StdCall, ExactSpelling=true)]
		public static extern byte TriggersEXMODEM(int Com,
			byte bSetTrigger);

		[DllImport(@"SUPERCOM.DLL", EntryPoint = "TriggersKERMIT", CallingConvention = CallingConvention.StdCall, ExactSpelling=true)]
		public static extern byte TriggersKERMIT(int Com,
			byte bSetTrigger);

		[DllImport(@"SUPERCOM.DLL", EntryPoint = "TriggersZMODEM", CallingConvention = CallingConvention.StdCall, ExactSpelling=true)]
		public static extern byte TriggersZMODEM(int Com,
			byte bSetTrigger);
		//********************************/
		//	COMMON-CONNECT Functions	*/
		//********************************/

		[DllImport(@"SUPERCOM.DLL", EntryPoint = "RS_Dial", CallingConvention = CallingConvention.StdCall, ExactSpelling=true)]
		public static extern void RS_Dial(int Com,
			byte[] pszDestination);

		/// <summary>
		/// Returns a byte, comparable with IS_FALSE and IS_TRUE.
		/// </summary>
		[DllImport(@"SUPERCOM.DLL", EntryPoint = "RS_Carrier", CallingConvention = CallingConvention.StdCall, ExactSpelling=true)]
		public static extern byte RS_Carrier(int Com);

		[DllImport(@"SUPERCOM.DLL", EntryPoint = "RS_HangUp", CallingConvention = CallingConvention.StdCall, ExactSpelling=true)]
		public static extern void RS_HangUp(int Com);

		/// <summary>
		/// Takes only the port index and returns void.
		/// </summary>
		[DllImport(@"SUPERCOM.DLL", EntryPoint = "RSH_HangUp", CallingConvention = CallingConvention.StdCall, ExactSpelling=true)]
		public static extern void RSH_HangUp(int Com);

		/// <summary>
		/// RHS_HangUp is a second C# name bound to the RSH_HangUp export, so both methods call the
		/// same native function.
		/// </summary>
		[DllImport(@"SUPERCOM.DLL", EntryPoint = "RSH_HangUp", CallingConvention = CallingConvention.StdCall, ExactSpelling=true)]
		public static extern void RHS_HangUp(int Com);

  		/// <summary>
  		/// Takes only the port index.
  		/// </summary>
  		[DllImport(@"SUPERCOM.DLL", EntryPoint = "RS_PickUp", CallingConvention = CallingConvention.StdCall, ExactSpelling=true)]
		public static extern void RS_PickUp(int Com);

		[DllImport(@"SUPERCOM.DLL", EntryPoint = "RS_Ringing", CallingConvention = CallingConvention.StdCall, ExactSpelling=true)]
		public static extern byte RS_Ringing(int Com);

		/// <summary>
		/// InitString is a byte[], so the zero terminator has to be inside it, as it is with
		/// HAYES_INIT_STRING converted to bytes.
		/// </summary>
		[DllImport(@"SUPERCOM.DLL", EntryPoint = "RSH_ModemInit", CallingConvention = CallingConvention.StdCall, ExactSpelling=true)]
		public static extern void RSH_ModemInit(int Com,
			byte[] InitString);

		[DllImport(@"SUPERCOM.DLL", EntryPoint = "RSH_ModemWaitOK", CallingConvention = CallingConvention.StdCall, ExactSpelling=true)]
		public static extern void RSH_ModemWaitOK(int Com);

		/// <summary>
		/// The form below takes pModemResult and pInfoProc as IntPtr, which allows IntPtr.Zero for
		/// either.
		/// </summary>
		[DllImport(@"SUPERCOM.DLL", EntryPoint = "RS_Connect", CallingConvention = CallingConvention.StdCall, ExactSpelling=true)]
		public static extern byte RS_Connect(Int32 Com,
			Int32 ConnectDelay,
			byte bCheckModemResult,
			byte[] pModemResult,
			PCONNECTINFOPROC pInfoProc);
        [DllImport(@"SUPERCOM.DLL", EntryPoint = "RS_Connect", CallingConvention = CallingConvention.StdCall, ExactSpelling = true)]
		public static extern byte RS_Connect(Int32 Com,
			Int32 ConnectDelay,
			byte bCheckModemResult,
			System.IntPtr pModemResult,
			System.IntPtr pInfoProc);

		/// <summary>
		/// Returns an Int32.
		/// </summary>
		[DllImport(@"SUPERCOM.DLL", EntryPoint = "RS_ConnectState", CallingConvention = CallingConvention.StdCall, ExactSpelling=true)]
		public static extern Int32 RS_ConnectState(Int32 Com);

		/// <summary>
		/// The LPStr parameters marshal as zero-terminated ANSI copies made for the call, so the C#
		/// strings need no terminator. bRunThreaded is a byte, suited to IS_TRUE or IS_FALSE.
		/// </summary>
		[DllImport(@"SUPERCOM.DLL", CallingConvention = CallingConvention.StdCall, ExactSpelling = true, CharSet = CharSet.Ansi, EntryPoint = "RS_ConnectEx")]
		public static extern Int32 RS_ConnectEx(int Com,
			int ConnectDelay,
			byte bCheckModemResult,
			[MarshalAs(UnmanagedType.LPStr)]string lpszModemResult,
							PCONNECTINFOPROC pInfoProc,
			[MarshalAs(UnmanagedType.LPStr)]string lpszInitString,
			[MarshalAs(UnmanagedType.LPStr)]string lpszDestAddress,
			byte bRunThreaded);

		[DllImport(@"SUPERCOM.DLL", CallingConvention = CallingConvention.StdCall, ExactSpelling = true, CharSet = CharSet.Ansi, EntryPoint = "RS_ConnectEx")]
		public static extern Int32 RS_ConnectEx(int Com,
			int ConnectDelay,
			byte bCheckModemResult,
			[MarshalAs(UnmanagedType.LPStr)]string lpszModemResult,
							System.IntPtr pInfoProc,
			[MarshalAs(UnmanagedType.LPStr)]string lpszInitString,
			[MarshalAs(UnmanagedType.LPStr)]string lpszDestAddress,
			byte bRunThreaded);

        /// <summary>
        /// In these byte[] forms, marshaling adds no terminator, so each array must carry its own
        /// zero byte.
        /// </summary>
        [DllImport(@"SUPERCOM.DLL", EntryPoint = "RS_ConnectEx", CallingConvention = CallingConvention.StdCall, ExactSpelling = true)]
        public static extern Int32 RS_ConnectEx(int Com,
            Int32 ConnectDelay,
            byte bCheckModemResult,
				byte[] lpszModemResult,
                PCONNECTINFOPROC pInfoProc,
				byte[] lpszInitString,
				byte[] lpszDestAddress,
            byte bRunThreaded);
        [DllImport(@"SUPERCOM.DLL", EntryPoint = "RS_ConnectEx", CallingConvention = CallingConvention.StdCall, ExactSpelling = true)]
		public static extern Int32 RS_ConnectEx(int Com,
			Int32 ConnectDelay,
			byte bCheckModemResult,
				byte[] lpszModemResult,
			System.IntPtr pInfoProc,
				byte[] lpszInitString,
				byte[] lpszDestAddress,

			byte bRunThreaded);

		/// <summary>
		/// Takes the result buffer and callback as IntPtr, with byte[] strings for the rest.
		/// </summary>
		[DllImport(@"SUPERCOM.DLL", EntryPoint = "RS_ConnectEx", CallingConvention = CallingConvention.StdCall, ExactSpelling = true)]
		public static extern Int32 RS_ConnectEx(int Com,
			Int32 ConnectDelay,
			byte bCheckModemResult,
				System.IntPtr lpszModemResult,
			System.IntPtr pInfoProc,
				byte[] lpszInitString,
				byte[] lpszDestAddress,
			byte bRunThreaded);
		/// <summary>
		/// Every pointer is raw here, so any of them can be IntPtr.Zero.
		/// </summary>
		[DllImport(@"SUPERCOM.DLL", EntryPoint = "RS_ConnectEx", CallingConvention = CallingConvention.StdCall, ExactSpelling = true)]
		public static extern Int32 RS_ConnectEx(int Com,
			Int32 ConnectDelay,
			byte bCheckModemResult,
				System.IntPtr lpszModemResult,
			System.IntPtr pInfoProc,
				System.IntPtr lpszInitString,
				System.IntPtr lpszDestAddress,
			byte bRunThreaded);

		//***********************************/
		//	Service-Routines
		//***********************************/

		[DllImport(@"SUPERCOM.DLL", EntryPoint = "RS_TAPIGetDeviceName", CallingConvention = CallingConvention.StdCall, ExactSpelling=true)]
		public static extern Int32 RS_TAPIGetDeviceName(int Com,
			Int32 dwDeviceIndex,
				byte[] lpszDevName,
			ref Int32 lpdwBufferLen);
		/// <summary>
		/// lpdwBufferLen travels by reference in the first form, so the native side can report a
		/// length there.
		/// </summary>
		[DllImport(@"SUPERCOM.DLL", EntryPoint = "RS_TAPIGetDeviceName", CallingConvention = CallingConvention.StdCall, ExactSpelling = true)]
		public static extern Int32 RS_TAPIGetDeviceName(int Com,
			Int32 dwDeviceIndex,
				System.IntPtr lpszDevName,
			System.IntPtr lpdwBufferLen);

		/// <summary>
		/// pszConfigString is a byte[], so its zero terminator has to be in the array. The ERR_OL_
		/// values above sit under the RS_OpenLink heading.
		/// </summary>
		[DllImport(@"SUPERCOM.DLL", EntryPoint = "RS_OpenLink", CallingConvention = CallingConvention.StdCall, ExactSpelling=true)]
		public static extern Int32 RS_OpenLink(byte[] pszConfigString);

		/// <summary>
		/// Takes the port index and returns an Int32.
		/// </summary>
		[DllImport(@"SUPERCOM.DLL", EntryPoint = "RS_CloseLink", CallingConvention = CallingConvention.StdCall, ExactSpelling=true)]
		public static extern Int32 RS_CloseLink(int Com);

		/// <summary>
		/// dwAction and dwBits are Int32, the type of the INUSE_ constants.
		/// </summary>
		[DllImport(@"SUPERCOM.DLL", EntryPoint = "ComGetSetInUseBits", CallingConvention = CallingConvention.StdCall, ExactSpelling=true)]
		public static extern byte ComGetSetInUseBits(Int32 Com, Int32 dwAction, Int32 dwBits);
 		
		/// <summary>
		/// Returns an Int32, the type of the JOB_IN_ bits.
		/// </summary>
		[DllImport(@"SUPERCOM.DLL", EntryPoint = "RS_JobProcessing", CallingConvention = CallingConvention.StdCall, ExactSpelling=true)]
		public static extern Int32 RS_JobProcessing(int Com);

		//***********************************************	
		//		PROTOCOL-Funktionen - PROTOCOL.DLL		*
		//***********************************************/


		[DllImport(@"PROTOCOL.DLL", EntryPoint = "RS_GetSetTFQ", CallingConvention = CallingConvention.StdCall, ExactSpelling=true)]
		public static extern Int32 RS_GetSetTFQ(Int32 Com,
			ref QUEUEDATA lpQData);
		/// <summary>
		/// This binds to PROTOCOL.DLL, a separate library loaded on first use. lpQData is a
		/// QUEUEDATA by reference or a raw pointer.
		/// </summary>
		[DllImport(@"PROTOCOL.DLL", EntryPoint = "RS_GetSetTFQ", CallingConvention = CallingConvention.StdCall, ExactSpelling = true)]
		public static extern Int32 RS_GetSetTFQ(Int32 Com,
			System.IntPtr lpQData);

		//***********************************************	
		//		PROTOCOL-Functions - KERMIT.CPP			*
		//***********************************************/

		[DllImport(@"PROTOCOL.DLL", EntryPoint = "RS_TXFile_KERMIT", CallingConvention = CallingConvention.StdCall, ExactSpelling=true)]
		public static extern byte RS_TXFile_KERMIT(int Com,
			byte[] pszFileName,
			ref Int32 ErrorCode,
			PFILEINFOPROC pInfoProc);

		/// <summary>
		/// Each file-transfer export is declared three times, taking a PFILEINFOPROC delegate, a
		/// PFILEINFOPROCPTR delegate or an IntPtr, which can be IntPtr.Zero. ErrorCode comes back
		/// by reference.
		/// </summary>
		[DllImport(@"PROTOCOL.DLL", EntryPoint = "RS_TXFile_KERMIT", CallingConvention = CallingConvention.StdCall, ExactSpelling = true)]
		public static extern byte RS_TXFile_KERMIT(int Com,
			byte[] pszFileName,
			ref Int32 ErrorCode,
			PFILEINFOPROCPTR pInfoProc);

		[DllImport(@"PROTOCOL.DLL", EntryPoint = "RS_TXFile_KERMIT", CallingConvention = CallingConvention.StdCall, ExactSpelling = true)]
		public static extern byte RS_TXFile_KERMIT(int Com,
			byte[] pszFileName,
			ref Int32 ErrorCode,
			IntPtr pInfoProc);

		/// <summary>
		/// Same three-form pattern. A delegate passed here must stay reachable for as long as the
		/// native side may call it.
		/// </summary>
		[DllImport(@"PROTOCOL.DLL", EntryPoint = "RS_TXFile_ZMODEM", CallingConvention = CallingConvention.StdCall, ExactSpelling=true)]
		public static extern byte RS_TXFile_ZMODEM(int Com,
			byte[] pszFileName,
			ref Int32 ErrorCode,
			PFILEINFOPROC pInfoProc);

		[DllImport(@"PROTOCOL.DLL", EntryPoint = "RS_TXFile_ZMODEM", CallingConvention = CallingConvention.StdCall, ExactSpelling = true)]
		public static extern byte RS_TXFile_ZMODEM(int Com,
			byte[] pszFileName,
			ref Int32 ErrorCode,
			PFILEINFOPROCPTR pInfoProc);

        [DllImport(@"PROTOCOL.DLL", EntryPoint = "RS_TXFile_ZMODEM", CallingConvention = CallingConvention.StdCall, ExactSpelling = true)]
		public static extern byte RS_TXFile_ZMODEM(int Com,
			byte[] pszFileName,
			ref Int32 ErrorCode,
			System.IntPtr pInfoProc);

		//***********************************************	
		//		PROTOCOL-Funktionen - YMODEM.CPP		//
		//***********************************************/

		[DllImport(@"PROTOCOL.DLL", EntryPoint = "RS_TXFile_YMODEM", CallingConvention = CallingConvention.StdCall, ExactSpelling=true)]
		public static extern byte RS_TXFile_YMODEM(int Com,
			byte[] pszFileName,
			ref Int32 ErrorCode,
			PFILEINFOPROC pInfoProc);

		[DllImport(@"PROTOCOL.DLL", EntryPoint = "RS_TXFile_YMODEM", CallingConvention = CallingConvention.StdCall, ExactSpelling = true)]
		public static extern byte RS_TXFile_YMODEM(int Com,
			byte[] pszFileName,
			ref Int32 ErrorCode,
			PFILEINFOPROCPTR pInfoProc);

		/// <summary>
		/// Com is typed Int32 here and int elsewhere; they are the same type.
		/// </summary>
		[DllImport(@"PROTOCOL.DLL", EntryPoint = "RS_TXFile_YMODEM", CallingConvention = CallingConvention.StdCall, ExactSpelling = true)]
		public static extern
		byte RS_TXFile_YMODEM(Int32 Com,
			byte[] pszFileName,
			ref Int32 ErrorCode,
			System.IntPtr pInfoProc);

		//************************************************	
		//	PROTOCOL-Functions - YMODEMB.CPP			*
		//************************************************/

		[DllImport(@"PROTOCOL.DLL", EntryPoint = "RS_TXFile_YMODEM_BATCH", CallingConvention = CallingConvention.StdCall, ExactSpelling=true)]
		public static extern
		byte RS_TXFile_YMODEM_BATCH(int Com,
			byte[] pszFileName,
			ref Int32 ErrorCode,
			PFILEINFOPROC pInfoProc);

		[DllImport(@"PROTOCOL.DLL", EntryPoint = "RS_TXFile_YMODEM_BATCH", CallingConvention = CallingConvention.StdCall, ExactSpelling = true)]
		public static extern
		byte RS_TXFile_YMODEM_BATCH(int Com,
			byte[] pszFileName,
			ref Int32 ErrorCode,
			PFILEINFOPROCPTR pInfoProc);

		[DllImport(@"PROTOCOL.DLL", EntryPoint = "RS_TXFile_YMODEM_BATCH", CallingConvention = CallingConvention.StdCall, ExactSpelling = true)]
		public static extern
		byte RS_TXFile_YMODEM_BATCH(int Com,
			byte[] pszFileName,
			ref Int32 ErrorCode,
			System.IntPtr pInfoProc);

		//***********************************************	
		//		PROTOCOL Functions - XMODEM.CPP			//
		//***********************************************/

		[DllImport(@"PROTOCOL.DLL", EntryPoint = "RS_TXFile_XMODEM", CallingConvention = CallingConvention.StdCall, ExactSpelling=true)]
		public static extern byte RS_TXFile_XMODEM(int Com,
			byte[] pszFileName,
			ref Int32 ErrorCode,
			PFILEINFOPROC pInfoProc);

		[DllImport(@"PROTOCOL.DLL", EntryPoint = "RS_TXFile_XMODEM", CallingConvention = CallingConvention.StdCall, ExactSpelling = true)]
		public static extern byte RS_TXFile_XMODEM(int Com,
			byte[] pszFileName,
			ref Int32 ErrorCode,
			PFILEINFOPROCPTR pInfoProc);

		[DllImport(@"PROTOCOL.DLL", EntryPoint = "RS_TXFile_XMODEM", CallingConvention = CallingConvention.StdCall, ExactSpelling = true)]
		public static extern byte RS_TXFile_XMODEM(int Com,
			byte[] pszFileName,
			ref Int32 ErrorCode,
			System.IntPtr pInfoProc);

		//***********************************************	
		//		PROTOCOL Functions - XMODEM.CPP			//
		//***********************************************/

		[DllImport(@"PROTOCOL.DLL", EntryPoint = "RS_TXFile_XMODEMCRC", CallingConvention = CallingConvention.StdCall, ExactSpelling=true)]
		public static extern byte RS_TXFile_XMODEMCRC(int Com,
			byte[] pszFileName,
			ref Int32 ErrorCode,
			PFILEINFOPROC pInfoProc);

		[DllImport(@"PROTOCOL.DLL", EntryPoint = "RS_TXFile_XMODEMCRC", CallingConvention = CallingConvention.StdCall, ExactSpelling = true)]
		public static extern byte RS_TXFile_XMODEMCRC(int Com,
			byte[] pszFileName,
			ref Int32 ErrorCode,
			PFILEINFOPROCPTR pInfoProc);

		[DllImport(@"PROTOCOL.DLL", EntryPoint = "RS_TXFile_XMODEMCRC", CallingConvention = CallingConvention.StdCall, ExactSpelling = true)]
		public static extern byte RS_TXFile_XMODEMCRC(int Com,
			byte[] pszFileName,
			ref Int32 ErrorCode,
			System.IntPtr pInfoProc);

		//***********************************************	
		//		PROTOCOL Functions - ASCII.CPP		    //
		//***********************************************/

		[DllImport(@"PROTOCOL.DLL", EntryPoint = "RS_TXFile_ASCII", CallingConvention = CallingConvention.StdCall, ExactSpelling=true)]
		public static extern byte RS_TXFile_ASCII(int Com,
			byte[] pszFileName,
			ref Int32 ErrorCode,
			PFILEINFOPROC pInfoProc);

		[DllImport(@"PROTOCOL.DLL", EntryPoint = "RS_TXFile_ASCII", CallingConvention = CallingConvention.StdCall, ExactSpelling = true)]
		public static extern byte RS_TXFile_ASCII(int Com,
			byte[] pszFileName,
			ref Int32 ErrorCode,
			PFILEINFOPROCPTR pInfoProc);

		[DllImport(@"PROTOCOL.DLL", EntryPoint = "RS_TXFile_ASCII", CallingConvention = CallingConvention.StdCall, ExactSpelling = true)]
		public static extern byte RS_TXFile_ASCII(int Com,
			byte[] pszFileName,
			ref Int32 ErrorCode,
			System.IntPtr pInfoProc);

		[DllImport(@"PROTOCOL.DLL", EntryPoint = "RS_TXFile_BIN", CallingConvention = CallingConvention.StdCall, ExactSpelling=true)]
		public static extern byte RS_TXFile_BIN(int Com,
			byte[] pszFileName,
			ref Int32 ErrorCode,
			PFILEINFOPROC pInfoProc);

		[DllImport(@"PROTOCOL.DLL", EntryPoint = "RS_TXFile_BIN", CallingConvention = CallingConvention.StdCall, ExactSpelling = true)]
		public static extern byte RS_TXFile_BIN(int Com,
			byte[] pszFileName,
			ref Int32 ErrorCode,
			PFILEINFOPROCPTR pInfoProc);

		[DllImport(@"PROTOCOL.DLL", EntryPoint = "RS_TXFile_BIN", CallingConvention = CallingConvention.StdCall, ExactSpelling = true)]
		public static extern byte RS_TXFile_BIN(int Com,
			byte[] pszFileName,
			ref Int32 ErrorCode,
			System.IntPtr pInfoProc);


		/// <summary>
		/// Protocol is a short, the type of the PROTOCOL_ numbers, so those constants pass without
		/// a cast.
		/// </summary>
		[DllImport(@"PROTOCOL.DLL", EntryPoint = "RS_TXFileEx", CallingConvention = CallingConvention.StdCall, CharSet = CharSet.Ansi, ExactSpelling = true)]
		public static extern Int32 RS_TXFileEx(Int32 Com,
			     short Protocol,
	       byte[] pszFileName,
				PFILEINFOPROC pInfoProc);

		[DllImport(@"PROTOCOL.DLL", EntryPoint = "RS_TXFileEx", CallingConvention = CallingConvention.StdCall, CharSet = CharSet.Ansi, ExactSpelling = true)]
		public static extern Int32 RS_TXFileEx(Int32 Com,
			     short Protocol,
	       byte[] pszFileName,
				PFILEINFOPROCPTR pInfoProc);

		[DllImport(@"PROTOCOL.DLL", EntryPoint = "RS_TXFileEx", CallingConvention = CallingConvention.StdCall, CharSet = CharSet.Ansi, ExactSpelling = true)]
		public static extern Int32 RS_TXFileEx(Int32 Com,
			     short Protocol,
		   byte[] pszFileName,
				System.IntPtr pInfoProc);


		/// <summary>
		/// Same parameter shape as RS_TXFileEx, with the same short Protocol.
		/// </summary>
		[DllImport(@"PROTOCOL.DLL", EntryPoint = "RS_RXFileEx", CallingConvention = CallingConvention.StdCall, CharSet = CharSet.Ansi, ExactSpelling = true)]
		public static extern Int32 RS_RXFileEx(Int32 Com,
			     short Protocol,
	       byte[] pszFileName,
				PFILEINFOPROC pInfoProc);

		[DllImport(@"PROTOCOL.DLL", EntryPoint = "RS_RXFileEx", CallingConvention = CallingConvention.StdCall, CharSet = CharSet.Ansi, ExactSpelling = true)]
		public static extern Int32 RS_RXFileEx(Int32 Com,
			     short Protocol,
	       byte[] pszFileName,
				PFILEINFOPROCPTR pInfoProc);

		[DllImport(@"PROTOCOL.DLL", EntryPoint = "RS_RXFileEx", CallingConvention = CallingConvention.StdCall, CharSet = CharSet.Ansi, ExactSpelling = true)]
		public static extern Int32 RS_RXFileEx(Int32 Com,
			     short Protocol,
		   byte[] pszFileName,
				System.IntPtr pInfoProc);

        


		//***********************************************	
		//		PROTOCOL Functions - KERMIT.CPP		    //
		//***********************************************/

		[DllImport(@"PROTOCOL.DLL", EntryPoint = "RS_RXFile_KERMIT", CallingConvention = CallingConvention.StdCall, CharSet = CharSet.Ansi, ExactSpelling=true)]
		public static extern byte RS_RXFile_KERMIT(int Com,
		    byte[] pszFileName,
			ref Int32 ErrorCode,
			PFILEINFOPROC pInfoProc);

		/// <summary>
		/// The per-protocol receive calls follow the same three-form callback pattern as the
		/// transmit calls.
		/// </summary>
		[DllImport(@"PROTOCOL.DLL", EntryPoint = "RS_RXFile_KERMIT", CallingConvention = CallingConvention.StdCall, CharSet = CharSet.Ansi, ExactSpelling = true)]
		public static extern byte RS_RXFile_KERMIT(int Com,
		    byte[] pszFileName,
			ref Int32 ErrorCode,
			PFILEINFOPROCPTR pInfoProc);

		[DllImport(@"PROTOCOL.DLL", EntryPoint = "RS_RXFile_KERMIT", CallingConvention = CallingConvention.StdCall, CharSet = CharSet.Ansi, ExactSpelling = true)]
		public static extern byte RS_RXFile_KERMIT(int Com,
			byte[] pszFileName,
			ref Int32 ErrorCode,
			System.IntPtr pInfoProc);


        //***********************************************	
		//		PROTOCOL Functions - ZMODEM.CPP			//
		//***********************************************/

		[DllImport(@"PROTOCOL.DLL", EntryPoint = "RS_RXFile_ZMODEM", CallingConvention = CallingConvention.StdCall, CharSet = CharSet.Ansi, ExactSpelling=true)]
		public static extern byte RS_RXFile_ZMODEM(int Com,
			byte[] pszFileName,
			ref Int32 ErrorCode,
			        PFILEINFOPROC pInfoProc);

		[DllImport(@"PROTOCOL.DLL", EntryPoint = "RS_RXFile_ZMODEM", CallingConvention = CallingConvention.StdCall, CharSet = CharSet.Ansi, ExactSpelling = true)]
		public static extern byte RS_RXFile_ZMODEM(int Com,
			byte[] pszFileName,
			ref Int32 ErrorCode,
			        PFILEINFOPROCPTR pInfoProc);

		[DllImport(@"PROTOCOL.DLL", EntryPoint = "RS_RXFile_ZMODEM", CallingConvention = CallingConvention.StdCall, CharSet = CharSet.Ansi, ExactSpelling = true)]
		public static extern byte RS_RXFile_ZMODEM(int Com,
			byte[] pszFileName,
			ref Int32 ErrorCode,
			System.IntPtr pInfoProc);

		//***********************************************	
		//		PROTOCOL Functions - YMODEM.CPP			//
		//***********************************************/

		[DllImport(@"PROTOCOL.DLL", EntryPoint = "RS_RXFile_YMODEM", CallingConvention = CallingConvention.StdCall, CharSet = CharSet.Ansi, ExactSpelling=true)]
		public static extern byte RS_RXFile_YMODEM(int Com,
			byte[] pszFileName,
			ref Int32 ErrorCode,
			PFILEINFOPROC pInfoProc);

		[DllImport(@"PROTOCOL.DLL", EntryPoint = "RS_RXFile_YMODEM", CallingConvention = CallingConvention.StdCall, CharSet = CharSet.Ansi, ExactSpelling = true)]
		public static extern byte RS_RXFile_YMODEM(int Com,
			byte[] pszFileName,
			ref Int32 ErrorCode,
			PFILEINFOPROCPTR pInfoProc);

		[DllImport(@"PROTOCOL.DLL", EntryPoint = "RS_RXFile_YMODEM", CallingConvention = CallingConvention.StdCall, CharSet = CharSet.Ansi, ExactSpelling = true)]
		public static extern byte RS_RXFile_YMODEM(int Com,
			byte[] pszFileName,
			ref Int32 ErrorCode,
			System.IntPtr pInfoProc);

        //***********************************************	
		//		PROTOCOL Functions - YMODEMB.CPP		//
		//***********************************************/

		[DllImport(@"PROTOCOL.DLL", EntryPoint = "RS_RXFile_YMODEM_BATCH", CallingConvention = CallingConvention.StdCall, CharSet = CharSet.Ansi, ExactSpelling=true)]
		public static extern byte RS_RXFile_YMODEM_BATCH(int Com,
			byte[] pszFileName,
			ref Int32 ErrorCode,
			PFILEINFOPROC pInfoProc);

		[DllImport(@"PROTOCOL.DLL", EntryPoint = "RS_RXFile_YMODEM_BATCH", CallingConvention = CallingConvention.StdCall, CharSet = CharSet.Ansi, ExactSpelling = true)]
		public static extern byte RS_RXFile_YMODEM_BATCH(int Com,
			byte[] pszFileName,
			ref Int32 ErrorCode,
			PFILEINFOPROCPTR pInfoProc);

		[DllImport(@"PROTOCOL.DLL", EntryPoint = "RS_RXFile_YMODEM_BATCH", CallingConvention = CallingConvention.StdCall, CharSet = CharSet.Ansi, ExactSpelling = true)]
		public static extern byte RS_RXFile_YMODEM_BATCH(int Com,
			byte[] pszFileName,
			ref Int32 ErrorCode,
			System.IntPtr pInfoProc);

		//***********************************************	
		//		PROTOCOL Functions - XMODEM.CPP			//
		//***********************************************/

		[DllImport(@"PROTOCOL.DLL", EntryPoint = "RS_RXFile_XMODEM", CallingConvention = CallingConvention.StdCall, CharSet = CharSet.Ansi, ExactSpelling=true)]
		public static extern byte RS_RXFile_XMODEM(int Com,
			byte[] pszFileName,
			ref Int32 ErrorCode,
			PFILEINFOPROC pInfoProc);

		[DllImport(@"PROTOCOL.DLL", EntryPoint = "RS_RXFile_XMODEM", CallingConvention = CallingConvention.StdCall, CharSet = CharSet.Ansi, ExactSpelling = true)]
		public static extern byte RS_RXFile_XMODEM(int Com,
			byte[] pszFileName,
			ref Int32 ErrorCode,
			PFILEINFOPROCPTR pInfoProc);

		[DllImport(@"PROTOCOL.DLL", EntryPoint = "RS_RXFile_XMODEM", CallingConvention = CallingConvention.StdCall, CharSet = CharSet.Ansi, ExactSpelling = true)]
		public static extern byte RS_RXFile_XMODEM(int Com,
			byte[] pszFileName,
			ref Int32 ErrorCode,
			System.IntPtr pInfoProc);

		//***********************************************	
		//		PROTOCOL Functions - XMODEMCRC.CPP		//
		//***********************************************/

		[DllImport(@"PROTOCOL.DLL", EntryPoint = "RS_RXFile_XMODEMCRC", CallingConvention = CallingConvention.StdCall, CharSet = CharSet.Ansi, ExactSpelling=true)]
		public static extern byte RS_RXFile_XMODEMCRC(int Com,
			byte[] pszFileName,
			ref Int32 ErrorCode,
			PFILEINFOPROC pInfoProc);

		[DllImport(@"PROTOCOL.DLL", EntryPoint = "RS_RXFile_XMODEMCRC", CallingConvention = CallingConvention.StdCall, CharSet = CharSet.Ansi, ExactSpelling = true)]
		public static extern byte RS_RXFile_XMODEMCRC(int Com,
			byte[] pszFileName,
			ref Int32 ErrorCode,
			PFILEINFOPROCPTR pInfoProc);

		[DllImport(@"PROTOCOL.DLL", EntryPoint = "RS_RXFile_XMODEMCRC", CallingConvention = CallingConvention.StdCall, CharSet = CharSet.Ansi, ExactSpelling = true)]
		public static extern byte RS_RXFile_XMODEMCRC(int Com,
			byte[] pszFileName,
			ref Int32 ErrorCode,
			System.IntPtr pInfoProc);

        //***********************************************	
        //		PROTOCOL Functions - ASCII.CPP		    //
        //***********************************************/

		[DllImport(@"PROTOCOL.DLL", EntryPoint = "RS_RXFile_ASCII", CallingConvention = CallingConvention.StdCall, CharSet = CharSet.Ansi, ExactSpelling=true)]
		public static extern byte RS_RXFile_ASCII(int Com,
			byte[] pszFileName,
			ref Int32 ErrorCode,
			PFILEINFOPROC pInfoProc);

		[DllImport(@"PROTOCOL.DLL", EntryPoint = "RS_RXFile_ASCII", CallingConvention = CallingConvention.StdCall, CharSet = CharSet.Ansi, ExactSpelling = true)]
		public static extern byte RS_RXFile_ASCII(int Com,
			byte[] pszFileName,
			ref Int32 ErrorCode,
			PFILEINFOPROCPTR pInfoProc);

		[DllImport(@"PROTOCOL.DLL", EntryPoint = "RS_RXFile_ASCII", CallingConvention = CallingConvention.StdCall, CharSet = CharSet.Ansi, ExactSpelling = true)]
		public static extern byte RS_RXFile_ASCII(int Com,
			byte[] pszFileName,
			ref Int32 ErrorCode,
			System.IntPtr pInfoProc);

		[DllImport(@"PROTOCOL.DLL", EntryPoint = "RS_RXFile_BIN", CallingConvention = CallingConvention.StdCall, CharSet = CharSet.Ansi, ExactSpelling=true)]
		public static extern byte RS_RXFile_BIN(int Com,
			byte[] pszFileName,
			ref Int32 ErrorCode,
			PFILEINFOPROC pInfoProc);

		[DllImport(@"PROTOCOL.DLL", EntryPoint = "RS_RXFile_BIN", CallingConvention = CallingConvention.StdCall, CharSet = CharSet.Ansi, ExactSpelling = true)]
		public static extern byte RS_RXFile_BIN(int Com,
			byte[] pszFileName,
			ref Int32 ErrorCode,
			PFILEINFOPROCPTR pInfoProc);

		[DllImport(@"PROTOCOL.DLL", EntryPoint = "RS_RXFile_BIN", CallingConvention = CallingConvention.StdCall, CharSet = CharSet.Ansi, ExactSpelling = true)]
		public static extern byte RS_RXFile_BIN(int Com,
			byte[] pszFileName,
			ref Int32 ErrorCode,
			System.IntPtr pInfoProc);



		/// <summary>
		/// RS_PackFileData takes a destination byte[] and a TFDATA by reference, and
		/// RS_UnPackFileData takes them in the reverse order.
		/// </summary>
		[DllImport(@"PROTOCOL.DLL", EntryPoint = "RS_PackFileData", CallingConvention = CallingConvention.StdCall, ExactSpelling=true)]
		public static extern void RS_PackFileData(byte[] dest,
			ref TFDATA pFileData);

		[DllImport(@"PROTOCOL.DLL", EntryPoint = "RS_UnPackFileData", CallingConvention = CallingConvention.StdCall, ExactSpelling=true)]
		public static extern void RS_UnPackFileData(ref TFDATA pFileData,
			byte[] src);

		/// <summary>
		/// Timedelay is an Int32 wait and BufDir a byte direction.
		/// </summary>
		[DllImport(@"PROTOCOL.DLL", EntryPoint = "RS_WaitLineClear", CallingConvention = CallingConvention.StdCall, ExactSpelling=true)]
		public static extern void RS_WaitLineClear(int Com,
			byte BufDir,
			Int32 Timedelay);

		/// <summary>
		/// maxWait is an Int32 wait.
		/// </summary>
		[DllImport(@"PROTOCOL.DLL", EntryPoint = "RS_CancelProtocol", CallingConvention = CallingConvention.StdCall, ExactSpelling=true)]
		public static extern byte RS_CancelProtocol(int Com,
			Int32 maxWait);

		/// <summary>
		/// These take Int16 values, so PROTOCOL_STATUS_GET needs unchecked((short)...) to become
		/// -1, while the bit values 1 to 8 fit without a cast.
		/// </summary>
		[DllImport(@"PROTOCOL.DLL", EntryPoint = "RS_ProtStatus", CallingConvention = CallingConvention.StdCall, ExactSpelling=true)]
		public static extern Int32 RS_ProtStatus(int Com,
			Int16 wNewStatus,
			Int16 wNewValue);

		/// <summary>
		/// Fills a TFDATA passed by reference.
		/// </summary>
		[DllImport(@"PROTOCOL.DLL", EntryPoint = "RS_GetFileData", CallingConvention = CallingConvention.StdCall, ExactSpelling=true)]
		public static extern byte RS_GetFileData(ref TFDATA FData);

		/// <summary>
		/// Takes and returns Int32, the type of the FO_ values.
		/// </summary>
		[DllImport(@"PROTOCOL.DLL", EntryPoint = "RS_GetSetFileOptions", CallingConvention = CallingConvention.StdCall, ExactSpelling=true)]
		public static extern Int32 RS_GetSetFileOptions(Int32 Com, Int32 dwFileOptions);

		/// <summary>
		/// wDataCount is an Int16 and PacketSeqNumber a byte, so a sequence number kept in a byte
		/// wraps from 255 to 0 when incremented in C#'s default unchecked context.
		/// </summary>
		[DllImport(@"PROTOCOL.DLL", EntryPoint = "RS_TXPXMODEM", CallingConvention = CallingConvention.StdCall, ExactSpelling=true)]
		public static extern Int32 RS_TXPXMODEM(Int32 Com, byte[] pData, Int16 wDataCount,
								byte PacketSeqNumber, Int32 dwOptions, Int32 ACKTimeout);

		/// <summary>
		/// Takes an Int32 per-character timeout where RS_TXPXMODEM takes an ACK timeout.
		/// </summary>
		[DllImport(@"PROTOCOL.DLL", EntryPoint = "RS_RXPXMODEM", CallingConvention = CallingConvention.StdCall, ExactSpelling=true)]
		public static extern Int32 RS_RXPXMODEM(Int32 Com, byte[] pData, Int16 wDataCount, byte PacketSeqNumber,
                   Int32 dwOptions, Int32 OneCharTimeout);

		///*************************/
		///	TERMINAL-Functions	*/
		///*************************/

		[DllImport(@"TERMINAL.DLL", EntryPoint = "RS_ANSIInit", CallingConvention = CallingConvention.StdCall, ExactSpelling=true)]
		public static extern byte RS_ANSIInit(Int32 Com,
			ref TANSIDATA TermData);

		/// <summary>
		/// The terminal calls bind to TERMINAL.DLL, loaded separately on first use, and each init
		/// takes its data struct by reference.
		/// </summary>
		[DllImport(@"TERMINAL.DLL", EntryPoint = "RS_VT52Init", CallingConvention = CallingConvention.StdCall, ExactSpelling=true)]
		public static extern byte RS_VT52Init(Int32 Com,
			ref TVT52DATA TermData);

		/// <summary>
		/// This is bound to the RS_TTYInit export but declared under the C# name RS_VT52Init. The
		/// compiler picks this form when the argument is a TTTYDATA, so TTY initialisation is
		/// called as RS_VT52Init(com, ref ttyData).
		/// </summary>
		[DllImport(@"TERMINAL.DLL", EntryPoint = "RS_TTYInit", CallingConvention = CallingConvention.StdCall, ExactSpelling=true)]
		public static extern byte RS_VT52Init(Int32 Com,
			ref TTTYDATA TermData);

		/// <summary>
		/// Each read takes the byte by reference so the native side can fill it.
		/// </summary>
		[DllImport(@"TERMINAL.DLL", EntryPoint = "RS_ANSIRead", CallingConvention = CallingConvention.StdCall, ExactSpelling=true)]
		public static extern byte RS_ANSIRead(int Com,
				ref byte RCh);

		[DllImport(@"TERMINAL.DLL", EntryPoint = "RS_VT52Read", CallingConvention = CallingConvention.StdCall, ExactSpelling=true)]
		public static extern byte RS_VT52Read(int Com,
							ref byte RCh);

		[DllImport(@"TERMINAL.DLL", EntryPoint = "RS_TTYRead", CallingConvention = CallingConvention.StdCall, ExactSpelling=true)]
		public static extern byte RS_TTYRead(int Com,
							ref byte RCh);

		/// <summary>
		/// Each translate call takes a command, a screen position by reference and a byte[] for the
		/// output.
		/// </summary>
		[DllImport(@"TERMINAL.DLL", EntryPoint = "RS_TranslateToANSI", CallingConvention = CallingConvention.StdCall, ExactSpelling=true)]
		public static extern byte RS_TranslateToANSI(TANSITERMCMD Cmd,
				ref TSCRPOS XYPos,
				byte[] ANSIString);

		[DllImport(@"TERMINAL.DLL", EntryPoint = "RS_TranslateToVT52", CallingConvention = CallingConvention.StdCall, ExactSpelling=true)]
		public static extern byte RS_TranslateToVT52(TVT52TERMCMD Cmd,
				ref TSCRPOS XYPos,
				byte[] VT52String);

		[DllImport(@"TERMINAL.DLL", EntryPoint = "RS_TranslateToTTY", CallingConvention = CallingConvention.StdCall, ExactSpelling=true)]
		public static extern byte RS_TranslateToTTY(TTTYTERMCMD Cmd,
				ref TSCRPOS XYPos,
				byte[] TTYString);

		/// <summary>
		/// These forms pass a raw pointer in place of the position, which allows IntPtr.Zero.
		/// </summary>
		[DllImport(@"TERMINAL.DLL", EntryPoint = "RS_TranslateToANSI", CallingConvention = CallingConvention.StdCall, ExactSpelling = true)]
		public static extern byte RS_TranslateToANSI(TANSITERMCMD Cmd,
				System.IntPtr pVal,
				byte[] ANSIString);

		[DllImport(@"TERMINAL.DLL", EntryPoint = "RS_TranslateToVT52", CallingConvention = CallingConvention.StdCall, ExactSpelling = true)]
		public static extern byte RS_TranslateToVT52(TVT52TERMCMD Cmd,
				System.IntPtr pVal,
				byte[] VT52String);

		[DllImport(@"TERMINAL.DLL", EntryPoint = "RS_TranslateToTTY", CallingConvention = CallingConvention.StdCall, ExactSpelling = true)]
		public static extern byte RS_TranslateToTTY(TTTYTERMCMD Cmd,
				System.IntPtr pVal,
				byte[] TTYString);

		/// <summary>
		/// Reads the position back into a TSCRPOS passed by reference.
		/// </summary>
		[DllImport(@"TERMINAL.DLL", EntryPoint = "RS_ANSIGetXY", CallingConvention = CallingConvention.StdCall, ExactSpelling=true)]
		public static extern byte RS_ANSIGetXY(int Com,
				ref TSCRPOS ScrPos);

        #endregion

	}
}
