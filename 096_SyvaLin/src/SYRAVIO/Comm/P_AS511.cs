/*
 * Declares the managed side of the native P_AS511.DLL: constants for data module ids, error and
 * return codes, function codes, state numbers and option bits, the structs the marshaler lays out
 * to match native memory, and StdCall P/Invoke entry points. Every device call takes an Int32 Com
 * handle first, and most return a Byte while also reporting a protocol code through a ref Int32
 * lpRetCode. The ERR* values are negative and the RC_FUNC_* values positive, so the two sets never
 * collide. The structs carry no StructLayout attribute, so C# gives them sequential layout and the
 * field order here is the native memory order.
 */
using System;
using System.Linq;
using System.Runtime.InteropServices;

namespace SYRAVIO.Comm
{
  public partial class SuperCom
  {
    public partial class PAS511
    {
      //-------------------------------------------------------------------------
      //         P_AS511 for VBS-RS 2.x/3.x mit P_AS511
      //-------------------------------------------------------------------------
      // Constant
      public const int DEFAULT_AS511_TIMEOUT = 550;

      // Datenmodul
      public const int DBHEADERWORDSIZE = 5;

      // ID-Werte
      public const byte DMID_DB = 1;
      /// <summary>
      /// The ids are typed Byte to match the DM_Id field of DMHEADER and the Byte DM_Id parameter
      /// of the data module calls below.
      /// </summary>
      public const byte DMID_SB = 2;
      public const byte DMID_PB = 4;
      public const byte DMID_FX = 5;
      public const byte DMID_FB = 8;
      public const byte DMID_DX = 12;
      public const byte DMID_OB = 16;

      //======================================================================
      // Type for DataModule
      public struct DMHEADER
      {
        /// <summary>
        /// With sequential layout the five single bytes sit at offsets 0 to 4, LibraryNr at 5 to 7
        /// and DM_Len at 8 to 9. No padding is needed because offset 8 is already 2-aligned, so the
        /// header is 10 bytes, which is exactly the five 16-bit words of DBHEADERWORDSIZE.
        /// </summary>
        public Byte BYTE_1;                        //$FD
        public Byte BYTE_2;                        //$9C
        public Byte DM_Id;                        // DM_Id
        public Byte DM_Nr;                        // DM_Nr
        public Byte PG_Id;
        /// <summary>
        /// ByValArray makes the marshaler copy three bytes inline instead of a pointer, so the
        /// managed array has to be allocated before the struct is passed to native code.
        /// </summary>
        [MarshalAs(UnmanagedType.ByValArray, SizeConst = 3)]
        public Byte[] LibraryNr;
        public Int16 DM_Len;                          // L{nge ab WORD 4
      }

      /// <summary>
      /// Marshaled layout is Header at offsets 0 to 9 followed by wData at offset 10, giving 12
      /// bytes in all.
      /// </summary>
      public struct DMHEADERDATA
      {
        public DMHEADER Header;
        /// <summary>
        /// SizeConst 1 means the marshaled form holds a single Int16 inline after the header.
        /// </summary>
        [MarshalAs(UnmanagedType.ByValArray, SizeConst = 1)]
        public Int16[] wData;
        //$1000 in P_AS511.PAS
      }

      /// <summary>
      /// Address occupies offsets 0 to 1 and the 10-byte Header follows at offset 2, for a 12-byte
      /// struct that RS_AS511GetDataModuleInfo receives by ref.
      /// </summary>
      public struct DMINFO
      {
        public Int16 Address;
        public DMHEADER Header;
      }

      /// <summary>
      /// Thirteen Int32 fields at 4-byte steps put Buffer at offset 52, the same offsets that
      /// P3964.TJOB3964RK512 fixes with FieldOffset, though without its overlaid fields.
      /// </summary>
      public struct TJOB3964RK512_A
      {
        public Int32 dwStructSize;
        public Int32 Com;
        public Int32 dwType;
        public Int32 dwAddress;
        public Int32 dwSize;
        public Int32 b3964Last;
        public Int32 bDK3964R;
        public Int32 bMaster;
        public Int32 dwJobAction;
        public Int32 dwStatus;
        public Int32 ErrorCode;
        public Int32 dwRes1;
        public Int32 dwRes2;
        [MarshalAs(UnmanagedType.ByValArray, SizeConst = 1)]
        public Byte[] Buffer;
      }

      //=======================================================================
      // Errorcodes von AS511
      public const int ERRSTX = -9000;   // wrong block start
      /// <summary>
      /// P3964 defines the same values under the same names and also fills -9003 and -9006, which
      /// are absent from this list.
      /// </summary>
      public const int ERRDATA = -9001;   // wrong datablock
      public const int ERRBUFFULL = -9002;   // output buffer too small
      public const int ERRMASTER = -9004;   // slave, but master-function
      public const int ERRNAK = -9005;
      public const int ERRPARAM = -9007;
      public const int ERRFUNC = -9050;
      public const int ERRBREAK = -9051;   // EKM Userbreak
      //=======================================================================

      // Returncodes from AS511
      public const int RC_FUNC_UNKNOWN = 3;       // Unknown function
      /// <summary>
      /// The return codes are positive and not contiguous, so compare against the named constants
      /// rather than a range.
      /// </summary>
      public const int RC_FUNC_NOMEM = 4;       // Not enough memory
      public const int RC_FUNC_DBEXISTS = 5;         // DB exists
      public const int RC_FUNC_DBEXISTSEPROM = 6;       // DB exists in EPROM
      public const int RC_FUNC_DBCANCREATE = 9;       // DB can be created ( no RETURN )
      public const int RC_FUNC_WRONGMODE = 13;      // Funcktion in this mode not allowed
      public const int RC_FUNC_DBMISSING = 20;       // DB not exists
      public const int RC_FUNC_OK = 22;       // Function well done



      //=======================================================================
      // APcCAN Functions codes

      public const byte FUNC_ADDR_WR = 3;      // 1Addr write
      /// <summary>
      /// Function codes are Byte values, one per operation, with gaps between 8 and 24.
      /// </summary>
      public const byte FUNC_ADDR_RD = 4;      // 1Addr read
      public const byte FUNC_DM_TESTMEM = 5;      // DM test Memory
      public const byte FUNC_DM_READ = 6;      // DataModule read
      public const byte FUNC_MEM_COMPRESS = 7;      // Memory compress
      public const byte FUNC_DM_CREATE = 8;      // DataModule create
      public const byte FUNC_GET_SYSPAR = 24;      // Get SysPar
      public const byte FUNC_GET_DM_INFO = 26;         // get DataModul Offset
      public const byte FUNC_GET_DIRECTORY = 27;         // get Directory

      // Zust{nde des Automaten

      public const byte AS_STATE_IDLE = 0;       // Automat inaktiv
      /// <summary>
      /// The state numbers run contiguously from 0 to 13 and each is unique.
      /// </summary>
      public const byte AS_STATE_STX = 1;       // Warten auf Startsequenz
      public const byte AS_STATE_FUNCTION = 2;       // Warten auf Functionscode
      public const byte AS_STATE_DATA = 3;       // Warten auf Datenblock
      public const byte AS_STATE_DATA2 = 4;       // Warten auf 2. Datenblock (bei Datenw{sche)
      public const byte AS_STATE_ANSWER = 5;       // Antworter (Er hat geFragt)
      public const byte AS_STATE_WAITACK = 6;       //
      public const byte AS_STATE_PRE_DONE = 7;       //
      public const byte AS_STATE_DONE = 8;       // Letztes Zeichen empfangen
      public const byte AS_STATE_BREAK = 9; // loop beenden und fertig
      public const byte AS_STATE_AG_SENDRETCODE = 10;       // AG sendet Antwortdatenblock
      public const byte AS_STATE_AG_DONE = 11;       // AG sendet Antwortdatenblock
      public const byte AS_STATE_WAITINGCOMPRESS = 12;       // compress running
      public const byte AS_STATE_AG_STX = 13;       // AG wartet auf STX

      // Options

      public const Int16 AS_OPTION_CONVERT_DATA = 1;
      /// <summary>
      /// Each option is its own bit (1, 16, 32), so combining them into a wOptions argument never
      /// makes one value look like another.
      /// </summary>
      public const Int16 AS_OPTION_BYTE_SIZE_DATA = 16;
      public const Int16 AS_OPTION_WORD_SIZE_DATA = 32;

      //=======================================================================

      [DllImport("P_AS511.DLL", CallingConvention = CallingConvention.StdCall)]
      public static extern Int16 RS_AS511Version();

      /// <summary>
      /// Returns void, so this call reports no success or error code to the caller.
      /// </summary>
      [DllImport("P_AS511.DLL", CallingConvention = CallingConvention.StdCall)]
      public static extern void RS_AS511SetParams(Int32 Com, Int32 Timeout, Int16 wRetry);

      [DllImport("P_AS511.DLL", CallingConvention = CallingConvention.StdCall)]
      public static extern Int16 RS_AS511GetCPUWordSize(Int32 Com);

      /// <summary>
      /// lpSysPar is passed by reference so the native call can fill the caller's struct in place.
      /// </summary>
      [DllImport("P_AS511.DLL", CallingConvention = CallingConvention.StdCall)]
      public static extern Byte RS_AS511GetSysPar(Int32 Com, ref TSYSPAR lpSysPar, ref Int32 lpRetCode);

      /// <summary>
      /// The marshaler passes only a pointer to lpRetBuffer, with no length, so the array has to be
      /// sized for the whole address range before the call.
      /// </summary>
      [DllImport("P_AS511.DLL", CallingConvention = CallingConvention.StdCall)]
      public static extern Byte RS_AS511AddrRead(Int32 Com, Int16 wStartAddress, Int16 wEndAddress, [MarshalAs(UnmanagedType.LPArray)] Byte[] lpRetBuffer, ref Int32 lpRetCode);

      [DllImport("P_AS511.DLL", CallingConvention = CallingConvention.StdCall)]
      public static extern Byte RS_AS511AddrWrite(Int32 Com, Int16 wStartAddress, [MarshalAs(UnmanagedType.LPArray)] Byte[] lpOutBuffer, Int16 wOutBufferCount, ref Int32 lpRetCode);

      /// <summary>
      /// The Ex variants add a starting element, an element count and an options word built from
      /// the AS_OPTION_* bits.
      /// </summary>
      [DllImport("P_AS511.DLL", CallingConvention = CallingConvention.StdCall)]
      public static extern Byte RS_AS511AddrReadEx(Int32 Com, Int16 wAddress, Int16 wFrom, Int16 wElementCount, [MarshalAs(UnmanagedType.LPArray)] Byte[] lpRetBuffer, Int16 wOptions, ref Int32 lpRetCode);

      [DllImport("P_AS511.DLL", CallingConvention = CallingConvention.StdCall)]
      public static extern Byte RS_AS511AddrWriteEx(Int32 Com, Int16 wAddress, Int16 wFrom, Int16 wElementCount, [MarshalAs(UnmanagedType.LPArray)] Byte[] lpOutBuffer, Int16 wOptions, ref Int32 lpRetCode);

      [DllImport("P_AS511.DLL", CallingConvention = CallingConvention.StdCall)]
      public static extern Byte RS_AS511GetDataModuleInfo(Int32 Com, Byte DM_Id, Byte DM_Nr, ref DMINFO lpInfo, ref Int32 lpRetCode);

      /// <summary>
      /// The marshaled DMHEADERDATA covers 12 bytes, the header plus one data word, alongside the
      /// separate wRetBufferSize argument.
      /// </summary>
      [DllImport("P_AS511.DLL", CallingConvention = CallingConvention.StdCall)]
      public static extern Byte RS_AS511DataModuleRead(Int32 Com, Byte DM_Id, Byte DM_Nr, ref DMHEADERDATA lpRetBuffer, Int16 wRetBufferSize, ref Int32 lpRetCode);

      /// <summary>
      /// Data module Ex calls exchange Int16[] word buffers, unlike the Byte[] buffers of the
      /// address calls.
      /// </summary>
      [DllImport("P_AS511.DLL", CallingConvention = CallingConvention.StdCall)]
      public static extern Byte RS_AS511DataModuleReadEx(Int32 Com, Byte DM_Id, Byte DM_Nr, Int16 wFrom, Int16 wAmount, Int16 wOptions, [MarshalAs(UnmanagedType.LPArray)] Int16[] lpwRetBuffer, ref Int32 lpRetCode);

      [DllImport("P_AS511.DLL", CallingConvention = CallingConvention.StdCall)]
      public static extern Byte RS_AS511DataModuleWriteEx(Int32 Com, Byte DM_Id, Byte DM_Nr, Int16 wFrom, Int16 wAmount, Int16 wOptions, [MarshalAs(UnmanagedType.LPArray)] Int16[] lpwBuffer, ref Int32 lpRetCode);

      [DllImport("P_AS511.DLL", CallingConvention = CallingConvention.StdCall)]
      public static extern Byte RS_AS511DataModuleCreate(Int32 Com, ref DMHEADERDATA lpDMBuffer, ref Int32 lpRetCode);

      /// <summary>
      /// Takes id, number and length but no data buffer.
      /// </summary>
      [DllImport("P_AS511.DLL", CallingConvention = CallingConvention.StdCall)]
      public static extern Byte RS_AS511TestCreate(Int32 Com, Byte DM_Id, Byte DM_Nr, Int16 DM_Len, ref Int32 lpRetCode);

      /// <summary>
      /// This call has its own TimeOut argument, separate from the one given to RS_AS511SetParams.
      /// </summary>
      [DllImport("P_AS511.DLL", CallingConvention = CallingConvention.StdCall)]
      public static extern Byte RS_AS511MemCompress(Int32 Com, Int32 TimeOut, ref Int32 lpRetCode);

      /// <summary>
      /// These word conversion helpers take no Com handle and map one Int16 to another.
      /// </summary>
      [DllImport("P_AS511.DLL", CallingConvention = CallingConvention.StdCall)]
      public static extern Int16 RS_AS511ConvertToWORD(Int16 PLCWord);

      [DllImport("P_AS511.DLL", CallingConvention = CallingConvention.StdCall)]
      public static extern Int16 RS_AS511ConvertToADDRPLC(Int16 IntelWord);

      [DllImport("P_AS511.DLL", CallingConvention = CallingConvention.StdCall)]
      public static extern Int16 RS_AS511ADDToADDRPLC(Int16 PLCWord, Int16 IntelWord);


    } //  class P_AS511
  }   // class SuperCom
}
