/*
 * Maps the native P_3964R.DLL for the 3964/3964R link layer and the RK512 read and write layer
 * onto StdCall P/Invoke declarations, together with the event bits, job codes, RK512 area type
 * bytes and command flags those calls use. ADSAPICONFIG is the packed exchange block: its wFlags
 * field carries a request into RS_GetADSAPIConfig, and afterwards the code reads events, a count
 * and a job pointer from it. The ADSAPI class reads that block once in its constructor and, when
 * the job event bit is set, copies the job record and its trailing payload out of native memory.
 * Each static helper builds a fresh block, sets at most one flag, makes a single call and reads
 * one result.
 */
using System;
using System.Runtime.InteropServices;

//------------------------------------------------------------------------//
// Version 3 - 3964 protokoll with RK512                                  //
//------------------------------------------------------------------------//
namespace SYRAVIO.Comm
{
  public partial class SuperCom
  {
    // "P3964" = RK512 + 3964R -> Objekt f|r RK512 und 3964
    public partial class P3964
    {
      //-------------------------------------------------
      // ADSAPI - 3964R/RK512 Event for the Config flag
      //-------------------------------------------------
      // Event falgs
      public const int EV_3964_SYN_OK = 1;
      /// <summary>
      /// The event values are distinct single bits from 1 to 0x100, so a combination such as SYN_OK
      /// | ACK, which is 0x41, still lets each bit be tested separately in dwEvents.
      /// </summary>
      public const int EV_3964_SYN_RETRY = 2;
      public const int EV_3964_SYN_MASTER = 4;
      public const int EV_3964_SYN_TIMEOUT = 8;
      public const int EV_3964_RX_PACKET = 0x10;
      public const int EV_3964_TX_PACKET = 0x20;
      public const int EV_3964_ACK = 0x40;
      public const int EV_3964_NAK = 0x80;
      public const int EV_3964_JOB = 0x100;

      /// <summary>
      /// These sit in bits 28 and 29, far above the event bits, so OR-ing either into an event code
      /// leaves the low bits intact: 0x10000000 | 0x10 gives 0x10000010.
      /// </summary>
      public const int EV_3964_FROM_TX = 0x10000000;
      public const int EV_3964_FROM_RX = 0x20000000;

      // Equates for backwards-compatibility with the old ADSAPI (3964 CPC) interface.
      public const int EV_SYN_OK = EV_3964_SYN_OK;
      /// <summary>
      /// The aliases are compile-time constants equal to the EV_3964_* values, so code may mix both
      /// names.
      /// </summary>
      public const int EV_SYN_RETRY = EV_3964_SYN_RETRY;
      public const int EV_SYN_MASTER = EV_3964_SYN_MASTER;
      public const int EV_SYN_TIMEOUT = EV_3964_SYN_TIMEOUT;
      public const int EV_RX_PACKET = EV_3964_RX_PACKET;
      public const int EV_TX_PACKET = EV_3964_TX_PACKET;
      public const int EV_ACK = EV_3964_ACK;
      public const int EV_NAK = EV_3964_NAK;

      public const int EV_FROM_TX = EV_3964_FROM_TX;
      public const int EV_FROM_RX = EV_3964_FROM_RX;

      //------------
      //  Constants
      //------------
      public const int TQ_MASTER = 550;
      /// <summary>
      /// TQ is bound to the master value. TQ and TZ carry the same names as the parameters of
      /// RS_SetTQTZ and the ADSAPICONFIG fields, and TQ_MASTER equals PAS511.DEFAULT_AS511_TIMEOUT.
      /// </summary>
      public const int TQ_SLAVE = 2000;
      public const int TQ = TQ_MASTER;
      public const int TZ = 200;

      //---------------------------
      //     Errorcodes
      //---------------------------
      public const int ERRSTX = -9000;
      /// <summary>
      /// For names shared with PAS511 the values are identical. This list also fills -9003 and
      /// -9006, so codes from either class fall in one range starting at -9000.
      /// </summary>
      public const int ERRDATA = -9001;
      public const int ERRBUFFULL = -9002;
      public const int ERRREK = -9003;
      public const int ERRMASTER = -9004;
      public const int ERRNAK = -9005;
      public const int ERRDUPLEX = -9006;
      public const int ERRPARAM = -9007;
      public const int ERRUSERBREAK = -9008;

      /// <summary>
      /// The job-added code is 0, while the job-failed code is negative like the other error codes.
      /// </summary>
      public const int ERR_JOB_ADDED = 0;                  // ADSAPIs interner Fehlercode (ADS_ERR_JOB_ADDED)

      public const int ERR_JOB_FAILED = -9011;       // ADSAPIs interner Fehlercode (ADS_ERR_JOB_FAILED)

      //-----------------------------------
      //      3964 Jobs
      //-----------------------------------
      public const int JOB_RK512_READ = 1;
      /// <summary>
      /// Job codes form two groups: 1 and 2 for RK512 transfers, 20 to 22 for raw 3964 traffic.
      /// </summary>
      public const int JOB_RK512_WRITE = 2;
      public const int JOB_TX3964 = 20;
      public const int JOB_RX3964 = 21;
      public const int JOB_RX3964_LOOP = 22;

      //-----------------------------------
      //      3964 Job Status
      //-----------------------------------
      public const int JOB_STATUS_NOP = 0;
      /// <summary>
      /// Status values run 0 to 3 in the order a job moves through them by name.
      /// </summary>
      public const int JOB_STATUS_IDLE = 1;
      public const int JOB_STATUS_BUSY = 2;
      public const int JOB_STATUS_ENDED = 3;

      //-----------------------------------
      // RK512 Typeflags
      //-----------------------------------
      public const byte RK512_TYPE_OUTPUT = 0x41;       // Ausgang  Type 'A'
      /// <summary>
      /// Each type is one byte equal to a character code, matching the letter in the comment
      /// wherever one is given.
      /// </summary>
      public const byte RK512_TYPE_INPUT = 0x45;        // Eingang  Type 'E'
      public const byte RK512_TYPE_MB = 0x4D;        // Merk.byte Type 'M'
      public const byte RK512_TYPE_P = 0x50;        //
      public const byte RK512_TYPE_EP = 0x51;        //
      public const byte RK512_TYPE_SYSTEM = 0x42;        // Type 'B'
      public const byte RK512_TYPE_DB = 0x44;        // Datenbaustein Type 'D'
      public const byte RK512_TYPE_TIMER = 0x54;        // Type 'T'
      public const byte RK512_TYPE_MEMORY = 0x53;        // Type 'S'
      public const byte RK512_TYPE_EDB = 0x58;        //
      public const byte RK512_TYPE_COUNTER = 0x5A;        // Type 'Z'

      // Compatibility constants

      public const int BREAK3964 = -1;
      /// <summary>
      /// Both compatibility names share the value -1.
      /// </summary>
      public const int BREAK_INDUSTRIAL = -1;
      //---------------------------------------------

      //------------------
      // Flags  for calling ADSAPI_GetConfig/ADSAPI_SetConfig
      //-----------------

      public const Int16 FLAG_3964_SUPPORT_EVENT = unchecked((Int16)0x8001);
      /// <summary>
      /// Each flag is 0x8000 plus one low bit. unchecked is required because 0x8001 exceeds
      /// Int16.MaxValue, so the stored Int16 is negative (0x8001 becomes -32767). The helpers below
      /// cast back with unchecked((UInt16)...) to put 0x8001 into wFlags.
      /// </summary>
      public const Int16 FLAG_3964_SUPPORT_NONBLOCKING = unchecked((Int16)0x8002);
      public const Int16 FLAG_3964_GETJOBCOUNT = unchecked((Int16)0x8004);       //  PC -> Task
      public const Int16 FLAG_3964_CLEARJOBQUEUE = unchecked((Int16)0x8008);       //  PC -> Task
      public const Int16 FLAG_3964_STOPJOBQUEUE = unchecked((Int16)0x8010);       //  PC -> Task
      public const Int16 FLAG_3964_GETJOB = unchecked((Int16)0x8020);       //  PC -> Task



      //==================================================================================
      // 3964 RK512  Komponenten
      //==================================================================================

      //--------------------
      //    Life Cycle
      //--------------------
      [DllImport("P_3964R.DLL", CallingConvention = CallingConvention.StdCall)]
      public static extern short RS_3964Version();

      //--------------------
      //   Koppelfunktionen
      //--------------------

      // connection setup
      [DllImport("P_3964R.DLL", CallingConvention = CallingConvention.StdCall)]
      public static extern void RS_SetTQTZ(Int32 Com, Int32 NewTQ, Int32 NewTZ);
      /// <summary>
      /// MZ1 and MZ2 are Int16 here, the same type as the MZ1 and MZ2 fields of ADSAPICONFIG.
      /// </summary>
      [DllImport("P_3964R.DLL", CallingConvention = CallingConvention.StdCall)]
      public static extern void RS_SetMZ1MZ2(Int32 Com, Int16 NewMZ1, Int16 NewMZ2);

      // 3964 Protocol
      [DllImport("P_3964R.DLL", CallingConvention = CallingConvention.StdCall)]
      public static extern Byte RS_TX3964R(Int32 Com, [MarshalAs(UnmanagedType.LPArray)] Byte[] cTx, Int16 wCount, ref Int32 ErrorCode, Byte last, byte DK3964R, Byte Master);
      /// <summary>
      /// wCount and last are passed by ref so the native call can write them back into the caller's
      /// variables. WaitTime is a plain Int32 input.
      /// </summary>
      [DllImport("P_3964R.DLL", CallingConvention = CallingConvention.StdCall)]
      public static extern Byte RS_RX3964R(Int32 Com, [MarshalAs(UnmanagedType.LPArray)] Byte[] cRx, ref Int16 wCount, ref Int32 ErrorCode, Int32 WaitTime, ref Byte last, Byte DK3964R);

      // RK512 Protocol
      [DllImport("P_3964R.DLL", CallingConvention = CallingConvention.StdCall)]
      public static extern Byte RS_TXRK512(Int32 Com, [MarshalAs(UnmanagedType.LPArray)] Byte[] cTx, Int16 wCount, [MarshalAs(UnmanagedType.LPArray)] Byte[] cRx, ref Int16 RXCount, ref Int32 ErrorCode, Byte DK3964R, Byte Master);
      /// <summary>
      /// Reaction is passed by ref, so the native call can write a value back to the caller.
      /// </summary>
      [DllImport("P_3964R.DLL", CallingConvention = CallingConvention.StdCall)]
      public static extern Byte RS_RXRK512(Int32 Com, [MarshalAs(UnmanagedType.LPArray)] Byte[] cRx, ref Int16 wCount, ref Int32 ErrorCode, Int32 WaitTime, byte DK3964R, byte Master, ref Byte Reaction);
      /// <summary>
      /// TXCount is a Byte, so a request of at most 255 bytes can be described, unlike the Int16
      /// counts of the other calls.
      /// </summary>
      [DllImport("P_3964R.DLL", CallingConvention = CallingConvention.StdCall)]
      public static extern Byte RS_FETCH_RK512(Int32 Com, [MarshalAs(UnmanagedType.LPArray)] Byte[] cTx, Byte TXCount, [MarshalAs(UnmanagedType.LPArray)] Byte[] cRx, ref Int16 RXCount, ref Int32 ErrorCode, Int32 WaitTime, Byte DK3964R, Byte Master);


      // ADSAPI - 3964 replacement
      [CLSCompliant(false)]
      [DllImport("P_3964R.DLL", CallingConvention = CallingConvention.StdCall)]
      public static extern byte RS_GetADSAPIConfig(Int32 Com, ref ADSAPICONFIG lpConfig);

      /// <summary>
      /// CLSCompliant(false) is needed on both config calls because ADSAPICONFIG exposes the
      /// unsigned wFlags field.
      /// </summary>
      [CLSCompliant(false)]
      [DllImport("P_3964R.DLL", CallingConvention = CallingConvention.StdCall)]
      public static extern byte RS_SetADSAPIConfig(Int32 Com, ref ADSAPICONFIG lpConfig);

      // RK512 error code
      [DllImport("P_3964R.DLL", CallingConvention = CallingConvention.StdCall)]
      public static extern Int32 RS_RK512_GetErrorCode(Int32 Com);

      // RK512 read functions
      [DllImport("P_3964R.DLL", CallingConvention = CallingConvention.StdCall)]
      public static extern Byte RS_RK512Read(Int32 Com, Int16 wType, Int16 wAddress, Int16 wSize, [MarshalAs(UnmanagedType.LPArray)] Byte[] lpRetBuffer);
      /// <summary>
      /// RS_RK512Read takes the area as wType, an Int16 wide enough for the RK512_TYPE_* bytes. The
      /// typed reads fix the area by their name and keep the same start, size and pointer-only
      /// buffer parameters, so each buffer must be sized before the call.
      /// </summary>
      [DllImport("P_3964R.DLL", CallingConvention = CallingConvention.StdCall)]
      public static extern Byte RS_RK512_DataModuleRead(Int32 Com, Int16 wDataModule, Int16 wStartAddress, Int16 wSize, [MarshalAs(UnmanagedType.LPArray)] Byte[] lpRetBuffer);
      [DllImport("P_3964R.DLL", CallingConvention = CallingConvention.StdCall)]
      public static extern Byte RS_RK512_ExtDataModuleRead(Int32 Com, Int16 wExtDataModule, Int16 wStartAddress, Int16 wSize, [MarshalAs(UnmanagedType.LPArray)] Byte[] lpRetBuffer);
      [DllImport("P_3964R.DLL", CallingConvention = CallingConvention.StdCall)]
      public static extern Byte RS_RK512_InputRead(Int32 Com, Int16 wStartAddress, Int16 wSize, [MarshalAs(UnmanagedType.LPArray)] Byte[] lpRetBuffer);
      [DllImport("P_3964R.DLL", CallingConvention = CallingConvention.StdCall)]
      public static extern Byte RS_RK512_OutputRead(Int32 Com, Int16 wStartAddress, Int16 wSize, [MarshalAs(UnmanagedType.LPArray)] Byte[] lpRetBuffer);
      [DllImport("P_3964R.DLL", CallingConvention = CallingConvention.StdCall)]
      public static extern Byte RS_RK512_MBRead(Int32 Com, Int16 wStartAddress, Int16 wSize, [MarshalAs(UnmanagedType.LPArray)] Byte[] lpRetBuffer);
      [DllImport("P_3964R.DLL", CallingConvention = CallingConvention.StdCall)]
      public static extern Byte RS_RK512_PeripheralRead(Int32 Com, Int16 wStartAddress, Int16 wSize, [MarshalAs(UnmanagedType.LPArray)] Byte[] lpRetBuffer);
      [DllImport("P_3964R.DLL", CallingConvention = CallingConvention.StdCall)]
      public static extern Byte RS_RK512_ExtPeripheralRead(Int32 Com, Int16 wStartAddress, Int16 wSize, [MarshalAs(UnmanagedType.LPArray)] Byte[] lpRetBuffer);
      [DllImport("P_3964R.DLL", CallingConvention = CallingConvention.StdCall)]
      public static extern Byte RS_RK512_CounterRead(Int32 Com, Int16 wStartAddress, Int16 wSize, [MarshalAs(UnmanagedType.LPArray)] Byte[] lpRetBuffer);
      [DllImport("P_3964R.DLL", CallingConvention = CallingConvention.StdCall)]
      public static extern Byte RS_RK512_TimerRead(Int32 Com, Int16 wStartAddress, Int16 wSize, [MarshalAs(UnmanagedType.LPArray)] Byte[] lpRetBuffer);
      [DllImport("P_3964R.DLL", CallingConvention = CallingConvention.StdCall)]
      public static extern Byte RS_RK512_SystemRead(Int32 Com, Int16 wStartAddress, Int16 wSize, [MarshalAs(UnmanagedType.LPArray)] Byte[] lpRetBuffer);
      [DllImport("P_3964R.DLL", CallingConvention = CallingConvention.StdCall)]
      public static extern Byte RS_RK512_MemoryRead(Int32 Com, Int16 wStartAddress, Int16 wSize, [MarshalAs(UnmanagedType.LPArray)] Byte[] lpRetBuffer);

      // RK512 write functions
      [DllImport("P_3964R.DLL", CallingConvention = CallingConvention.StdCall)]
      public static extern Byte RS_RK512Write(Int32 Com, Int16 wType, Int16 wAddress, [MarshalAs(UnmanagedType.LPArray)] Byte[] lpRetBuffer, ref Int16 lpwSize);
      /// <summary>
      /// Writes pass lpwSize by ref, unlike reads where wSize is by value, so the native call can
      /// change the caller's count variable.
      /// </summary>
      [DllImport("P_3964R.DLL", CallingConvention = CallingConvention.StdCall)]
      public static extern Byte RS_RK512_DataModuleWrite(Int32 Com, Int16 wDataModule, Int16 wStartAddress, [MarshalAs(UnmanagedType.LPArray)] Byte[] lpBuffer, ref Int16 lpwSize);
      [DllImport("P_3964R.DLL", CallingConvention = CallingConvention.StdCall)]
      public static extern Byte RS_RK512_ExtDataModuleWrite(Int32 Com, Int16 wExtDataModule, Int16 wStartAddress, [MarshalAs(UnmanagedType.LPArray)] Byte[] lpBuffer, ref Int16 lpwSize);
      [DllImport("P_3964R.DLL", CallingConvention = CallingConvention.StdCall)]
      public static extern Byte RS_RK512_InputWrite(Int32 Com, Int16 wStartAddress, [MarshalAs(UnmanagedType.LPArray)] Byte[] lpBuffer, ref Int16 lpwSize);
      [DllImport("P_3964R.DLL", CallingConvention = CallingConvention.StdCall)]
      public static extern Byte RS_RK512_OutputWrite(Int32 Com, Int16 wStartAddress, [MarshalAs(UnmanagedType.LPArray)] Byte[] lpBuffer, ref Int16 lpwSize);
      [DllImport("P_3964R.DLL", CallingConvention = CallingConvention.StdCall)]
      public static extern Byte RS_RK512_MBWrite(Int32 Com, Int16 wStartAddress, [MarshalAs(UnmanagedType.LPArray)] Byte[] lpBuffer, ref Int16 lpwSize);
      [DllImport("P_3964R.DLL", CallingConvention = CallingConvention.StdCall)]
      public static extern Byte RS_RK512_PeripheralWrite(Int32 Com, Int16 wStartAddress, [MarshalAs(UnmanagedType.LPArray)] Byte[] lpBuffer, ref Int16 lpwSize);
      [DllImport("P_3964R.DLL", CallingConvention = CallingConvention.StdCall)]
      public static extern Byte RS_RK512_ExtPeripheralWrite(Int32 Com, Int16 wStartAddress, [MarshalAs(UnmanagedType.LPArray)] Byte[] lpBuffer, ref Int16 lpwSize);
      [DllImport("P_3964R.DLL", CallingConvention = CallingConvention.StdCall)]
      public static extern Byte RS_RK512_CounterWrite(Int32 Com, Int16 wStartAddress, [MarshalAs(UnmanagedType.LPArray)] Byte[] lpBuffer, ref Int16 lpwSize);
      [DllImport("P_3964R.DLL", CallingConvention = CallingConvention.StdCall)]
      public static extern Byte RS_RK512_TimerWrite(Int32 Com, Int16 wStartAddress, [MarshalAs(UnmanagedType.LPArray)] Byte[] lpBuffer, ref Int16 lpwSize);
      [DllImport("P_3964R.DLL", CallingConvention = CallingConvention.StdCall)]
      public static extern Byte RS_RK512_SystemWrite(Int32 Com, Int16 wStartAddress, [MarshalAs(UnmanagedType.LPArray)] Byte[] lpBuffer, ref Int16 lpwSize);
      [DllImport("P_3964R.DLL", CallingConvention = CallingConvention.StdCall)]
      public static extern Byte RS_RK512_MemoryWrite(Int32 Com, Int16 wStartAddress, [MarshalAs(UnmanagedType.LPArray)] Byte[] lpBuffer, ref Int16 lpwSize);

      // Config structure for ADSAPI compatibility
      [CLSCompliant(false)]
      [StructLayout(LayoutKind.Sequential, Pack = 1)]
      public struct ADSAPICONFIG
      {
        /// <summary>
        /// Pack = 1 removes all padding: bUseBCC 0, bIsMaster 1, MZ1 2, MZ2 4, wRes1 6, then TZ at
        /// 8.
        /// </summary>
        public byte bUseBCC;
        public byte bIsMaster;
        public Int16 MZ1;
        public Int16 MZ2;
        public Int16 wRes1;
        /// <summary>
        /// TZ and TQ occupy offsets 8 and 12, and ErrorCode and ACKTimeOut follow at 16 and 20.
        /// </summary>
        public Int32 TZ;
        public Int32 TQ;
        public Int32 ErrorCode;
        public Int32 ACKTimeOut;
        public Int16 wCPU;
        public Int16 wKMByte;
        public Int16 wKMBit;
        /// <summary>
        /// wFlags sits at offset 30. Its UInt16 type is why this struct and the calls using it are
        /// marked CLSCompliant(false).
        /// </summary>
        public UInt16 wFlags;
        public Int16 wRes2;
        public Int16 wRes3;

        /// <summary>
        /// At offset 36. The ADSAPI constructor tests this field for EV_3964_JOB before it touches
        /// pJobData.
        /// </summary>
        public Int32 dwEvents;  // 3964 Event, a combination of EV_3964_*
        public Int32 dwRes3;
        /// <summary>
        /// dwRes4 at offset 44 is the field Get3964JobQueueCount reads after sending the
        /// GETJOBCOUNT request.
        /// </summary>
        public Int32 dwRes4;

        /// <summary>
        /// IntPtr follows the process bitness: pRes is at 48, and pJobData is at 52 on 32-bit or 56
        /// on 64-bit, for a total of 56 or 64 bytes. A process loads only a DLL of its own bitness,
        /// so both sides see the same layout.
        /// </summary>
        public IntPtr pRes;   // reserved
        /// <summary>
        /// The ADSAPI constructor dereferences this pointer with PtrToStructure when the job event
        /// bit is set, so it must then point to a readable job record.
        /// </summary>
        public IntPtr pJobData; // Job structure on Events


      }


      // RZ3964-Job-Structure
      // RK512-Packet-Structure

      public struct TJOB3964RK512_A
      {
        /// <summary>
        /// Sequential counterpart of TJOB3964RK512: thirteen Int32 fields at offsets 0 to 48 and
        /// Buffer at 52, with no overlaid fields.
        /// </summary>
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
        /// <summary>
        /// Only one byte of Buffer is marshaled inline.
        /// </summary>
        [System.Runtime.InteropServices.MarshalAs(UnmanagedType.ByValArray, SizeConst = 1)]
        public Byte[] Buffer;
      }

      /// <summary>
      /// Explicit layout is what allows two fields below to share one offset.
      /// </summary>
      [StructLayout(LayoutKind.Explicit)]
      public struct TJOB3964RK512
      {
        [FieldOffset(0)]
        public Int32 dwStructSize;
        [FieldOffset(4)]
        public Int32 Com;
        [FieldOffset(8)]
        public Int32 dwType;
        [FieldOffset(12)]
        public Int32 dwAddress;
        [FieldOffset(16)]
        public Int32 dwSize;
        [FieldOffset(20)]
        public Int32 b3964Last;
        [FieldOffset(24)]
        public Int32 bDK3964R;
        [FieldOffset(28)]
        public Int32 bMaster;
        [FieldOffset(32)]
        public Int32 dwJobAction;
        [FieldOffset(36)]
        public Int32 dwStatus;
        [FieldOffset(40)]
        public Int32 ErrorCode;
        [FieldOffset(44)]
        public Int32 dwRes1;
        /// <summary>
        /// bReaction and dwRes1 both occupy offset 44, so writing one overwrites the other. TimeOut
        /// and dwRes2 share offset 48 the same way.
        /// </summary>
        [FieldOffset(44)] // overlayed
        public Int32 bReaction;
        [FieldOffset(48)]
        public Int32 dwRes2;
        [FieldOffset(48)] // overlayed
        public Int32 TimeOut;
        /// <summary>
        /// Offset 52 is where the payload starts. The ADSAPI constructor finds it through
        /// Marshal.OffsetOf and reads the bytes from there.
        /// </summary>
        [FieldOffset(52)]
        [System.Runtime.InteropServices.MarshalAs(UnmanagedType.ByValArray, SizeConst = 1)]
        public Byte[] Buffer;
      }

      /// <summary>
      /// A snapshot of the native configuration and of the current job, taken once when the object
      /// is constructed. Nothing here refreshes it later.
      /// </summary>
      [CLSCompliant(false)]
      public class ADSAPI
      {
        /// <summary>
        /// The handle is kept from the constructor argument.
        /// </summary>
        int m_CommId;
        public ADSAPICONFIG Config;
        public TJOB3964RK512 JobData;

        public ADSAPI(int Com)
        {
          m_CommId = Com;

          // A new struct starts with every field zero and both pointers IntPtr.Zero.
          Config = new ADSAPICONFIG();
          // wFlags 0 puts no FLAG_3964_* command into the request, so the call only reads the
          // configuration.
          Config.wFlags = 0;
          // The byte result is ignored, so the steps below act on whatever the struct holds after
          // the call.
          RS_GetADSAPIConfig(m_CommId, ref Config);
          // pJobData is read only when the job event bit is reported. Otherwise JobData keeps its
          // default value.
          if (BitsSet(Config.dwEvents, P3964.EV_3964_JOB))
          {
            // PtrToStructure copies the fixed fields, and SizeConst 1 gives Buffer a one-element
            // array.
            JobData = (TJOB3964RK512)Marshal.PtrToStructure(Config.pJobData, typeof(TJOB3964RK512));
            // A dwSize of zero or less keeps that one-byte array and skips the payload copy.
            if (JobData.dwSize > 0)
            {
              // The inline one-byte array is replaced with one of the full payload length before
              // the copy.
              JobData.Buffer = new Byte[JobData.dwSize];
              IntPtr p1 = Config.pJobData;
              // OffsetOf returns the marshaled offset of Buffer, 52 per its FieldOffset.
              int p2 = (int)Marshal.OffsetOf(typeof(TJOB3964RK512), "Buffer");
              // Reads byte i from pJobData + 52 + i. With dwSize 3 the loop reads offsets 52, 53
              // and 54, so the native record must span at least 52 + dwSize bytes.
              for (int i = 0; i < JobData.dwSize; i++)
              {
                JobData.Buffer[i] = Marshal.ReadByte(p1, p2 + i);
              }
            }
          }
        }
      }

      //----------------------------------------------------------------------------------
      // Helperfunctions to get and clear the status of the queue of jobs
      //----------------------------------------------------------------------------------

      //--------------------------------------
      //        Events as Integer         
      //--------------------------------------
      public static int Get3964EventCode(Int32 Com)
      {
        // A fresh block with wFlags 0 asks for no command.
        ADSAPICONFIG Local_Config = new ADSAPICONFIG();
        // The return value is not checked. If the call leaves the new struct unwritten, the method
        // returns 0.
        RS_GetADSAPIConfig(Com, ref Local_Config);

        return Local_Config.dwEvents;
      }

      //--------------------------------------
      //      Jobs in queue
      //--------------------------------------
      public static Int64 Get3964JobQueueCount(Int32 Com)
      {
        // The count request is sent by setting FLAG_3964_GETJOBCOUNT in wFlags of a fresh block.
        ADSAPICONFIG local_Config = new ADSAPICONFIG();
        local_Config.wFlags = unchecked((UInt16)FLAG_3964_GETJOBCOUNT);

        // Only a return of exactly 1 is taken as success.
        if (RS_GetADSAPIConfig(Com, ref local_Config) == 1)
        {
          // The Int32 count widens to Int64 without loss.
          return (Int64)local_Config.dwRes4;
        }
        else
        {
          // Any other return gives 0, the same value as an empty queue.
          return 0;
        }
      }

      //--------------------------------------
      //   Clear Job queue / kill all jobs
      //--------------------------------------
      public static Boolean Clear3964JobQueue(Int32 Com)
      {
        ADSAPICONFIG local_Config = new ADSAPICONFIG();
        // The same Get call is used as a command carrier, this time with the clear-queue flag.
        local_Config.wFlags = unchecked((UInt16)FLAG_3964_CLEARJOBQUEUE);

        // Nothing is read back from the block. The result depends only on whether the call
        // returned 1.
        if (RS_GetADSAPIConfig(Com, ref local_Config) == 1)
          return true;
        else
          return false;
      }



    } //  class P3964
  }
}
