/*
 * Static helpers for a partial class whose native calls (ComGetSetConfig, ComGetSetConfigEx,
 * RS_GetSetTFQ, RS_RXPInTime, ComPortPresentEx and others) are used here but declared elsewhere.
 * Most helpers fill a parameter struct with flag values, make one native call and turn the result
 * into a .NET value, comparing success mostly against TRUE (exactly 1). Strings go to the native
 * side as zero-terminated byte buffers, encoded with the shared static FileNameEncoding or with
 * ASCII, and replies are read back from the same buffers. Bit and word helpers split and test the
 * packed integers those calls return.
 */
using System;
using System.Text;
using System.Runtime.InteropServices;

namespace SYRAVIO.Comm
{
    public partial class SuperCom
    {
        public static IntPtr Form_Handle = IntPtr.Zero;
        /// <summary>
        /// Read only by GetCallBackPtr; when false, callbacks are never routed through ComDelegate.
        /// </summary>
        public static bool  bUseSComDelegate = true;
        public static int nInvoked = 0;
        /// <summary>
        /// GetCallBackPtr ORs these bits into every event type it hands to ComDelegate.
        /// </summary>
        public static int ExtraBitsForDelegates = 0;
        public static Object  GlobalLock = new object();

        /// <summary>
        /// Lookup table for ByteToHexString, indexed by a 4-bit nibble value from 0 to 15.
        /// </summary>
        private readonly static char[] hex_a = "0123456789ABCDEF".ToCharArray();

        #region Constansts
        /// <summary>
        /// Byte constants for comparing native return values; `TRUE == call(...)` accepts only
        /// exactly 1, not any non-zero value.
        /// </summary>
        public static byte TRUE 
        {
            get { return 1; }
        }

        public static byte FALSE
        {
            get { return 0; }
        }
        #endregion Constansts
        /// <summary>
        /// Any value of 3 or less counts as OK, negative values included.
        /// </summary>
        public bool CAPI_INFO_OK(int a) 
        { 
            if (a <= 3) 
                return true; 
		    return false; 
        }

        /// <summary>
        /// C# masks an int shift count to its low 5 bits, so BIT_TO_SET 32 yields 1 and 31 yields
        /// int.MinValue.
        /// </summary>
        public int CIP_TO_MASK(int BIT_TO_SET) 
        { 
            return (1 << BIT_TO_SET); 
        }

        /// <summary>
        /// The high byte is the major part and the low byte the minor part, each printed in
        /// decimal: 0x0205 gives "2.5" and 0x020A gives "2.10".
        /// </summary>
        public static string ComGetVersionString ()
        {
            Int16 version = ComGetVersion();
            Byte a, b;
            b = (Byte)(version & 0xff);
            a = (Byte)(version >> 8 & 0xff);
            return a.ToString() + "." + b.ToString();
        }

        public static int SetLicense (string sSerial)
        {
            // The serial is encoded as ASCII into a freshly sized buffer with one trailing zero
            // byte.
            return ComLicense (CopyStringToZeroTerminatedBuffer(sSerial));
        }

        public static int GetComType (int Com)
        {
            // 0xff is returned unchanged when Com is outside 0..254 or when the config query does
            // not return exactly TRUE.
            int Type = 0xff;

            if (Com >= 0 && Com <= 254)
            {
                TRS232PARAM Config = new TRS232PARAM();
                Config.wFlags = 512; 

                if ( TRUE == SuperCom.ComGetSetConfig (Com, ref Config))
                {
                    Type = Config.ComType;
                }
            }

            return(Type);
        }

        static public bool IsTCPServerListen (int Com)
        {
            // True only when the config query with wFlags 64 returns exactly TRUE; an out-of-range
            // Com gives false without a native call.
            bool bRes = false;
            if (Com >= 0 && Com <= 254)
            {
                TSOCKETPARAMS Config = new TSOCKETPARAMS ();
                Config.szIP = new byte[64];  
                Config.wFlags = 64;
                if ( TRUE == ComGetSetConfig (Com, ref Config))
                {
                    bRes = true;
                }
            }

            return bRes;
        }

        public static IntPtr GetCallBackPtr (int CommId, int SComEventType, IntPtr hWnd, IntPtr intUserEventProc)
        {
            // ComDelegate is used only when delegates are enabled and a window handle is given;
            // otherwise the caller's procedure pointer is returned as is.
            if (bUseSComDelegate)
            {
                if (hWnd != IntPtr.Zero)
                {
                    return SuperCom.ComDelegate(CommId, SComEventType | SuperCom.ExtraBitsForDelegates, hWnd, intUserEventProc);
                }
            }
            return intUserEventProc;
        }

        public static void ThreadDelay (int ms)
        {
            try
            {
                // Any exception from Sleep is swallowed, including ArgumentOutOfRangeException for
                // a negative delay other than -1.
                System.Threading.Thread.Sleep (ms);
            }
            catch{}
        }

        public static int ReadBuffer (int Com, byte [] buffer, int offset, int OneChTimeOut, int count)
        {
            // Reads count bytes into buffer from offset in native calls of at most 32000 bytes,
            // staging each chunk in buf. It returns the total bytes read, which is below count
            // when a call reports RxLen 0. For example, count 70000 with every call filled reads
            // 32000, 32000, then 6000.
            byte [] buf = new byte[count]; 
            int i, save_offset=0;
            // RxLen starts at 1 so the loop condition lets the first read run.
            Int16 numBytes, RxLen = 1;
            for (save_offset=0; (count - save_offset) > 0 && RxLen > 0; save_offset+=RxLen)
            {
                if ((count - save_offset) > 32000)
                    numBytes = 32000;
                else
                    numBytes = (Int16)(count - save_offset);
                RS_RXPInTime (Com, buf, numBytes, OneChTimeOut, ref RxLen);
                for (i=0; i < RxLen; i++)
                {
                    buffer[offset++] = buf[i];
                }
            }
            return save_offset;
        }

        /// <summary>
        /// Like ReadBuffer, but it copies each chunk out of buffer before sending and advances by
        /// TxLen, the count actually written. After a short write, the next pass resends from the
        /// first unsent byte.
        /// </summary>
        public static int WriteBuffer (int Com, byte [] buffer, int offset, int OneChTimeOut, int count)
        {
            int save_offset = 0;
            Int16 numBytes, TxLen = 1;
            while ((count - save_offset) > 0 && TxLen > 0)
            {
                if ((count - save_offset) > 32000)
                    numBytes = 32000;
                else
                    numBytes = (Int16)(count - save_offset);
                byte [] buf = new byte[numBytes]; 

                for (int i=0; i < numBytes; i++)
                {
                    buf[i] = buffer[offset+i];
                }

                RS_TXPInTime (Com, buf, numBytes, OneChTimeOut, ref TxLen);
                save_offset += TxLen;
                offset += TxLen;
            }
            return save_offset;
        }

        public static bool SCOM_DP_FAILED(int retcode) 
        {
            // Packed result: the low word is the start index and the high word the end index, and
            // a zero in either half means failure. 0x00030001 is OK, with start 1 and end 3;
            // 0x00030000 fails.
            if (LOWORD(retcode) == 0 || HIWORD(retcode) == 0)
                return true;
            else
                return false;
        }

        public static bool SCOM_DP_OK(int retcode) 
        { 
            return !(SCOM_DP_FAILED(retcode)); 
        }

        public static int SCOM_DP_START_WHICH(int retcode) {
            return LOWORD(retcode); 
        }

        public static int SCOM_DP_END_WHICH(int retcode) {
            return HIWORD(retcode); 
        }

        public static void TFQ_Clear(int Com)
        {
            // Only dwFlags is set; the rest of the struct keeps its default zero values.
            QUEUEDATA Q = new QUEUEDATA();
            Q.dwFlags = (int)PRQD_Flags.PRQD_QUEUE_CLEAR;
            SuperCom.RS_GetSetTFQ(Com, ref Q);
        }

        public static int TFQ_QueueCount(int Com)
        {
            // Passing IntPtr.Zero instead of a struct, the raw native result is returned as the
            // queue count.
            return SuperCom.RS_GetSetTFQ (Com, IntPtr.Zero);
        }

        public static long TFQ_QueueFileSize (int Com) 
        {
            QUEUEDATA Q = new QUEUEDATA();
            Q.dwFlags = 0x80;
            SuperCom.RS_GetSetTFQ(Com, ref Q);

            // Valid only if the native call filled the struct; its return value is not checked
            // here.
            return Q.TotalFileSize;
        }

        public static int TFQ_GetErrorCode(int Com)
        {
            QUEUEDATA Q = new QUEUEDATA();
            Q.dwFlags = (int)PRQD_Flags.PRQD_GET_FILE_INFO;
            Q.dwAt = (int)PRQD_Actions.PRQD_AT_CURRENT;
            int iRes =  SuperCom.RS_GetSetTFQ(Com, ref Q);
            // Only a result of exactly 1 means XData was filled; any other result yields 0.
            if (iRes == 1)
                return (int) Q.XData.nErrorCode;
            return 0;
        }

        public static string TFQ_GetFileName(int Com)
        {
            QUEUEDATA Q = new QUEUEDATA();
            Q.dwFlags = (int)PRQD_Flags.PRQD_GET_FILE_INFO;
            Q.dwAt = (int)PRQD_Actions.PRQD_AT_CURRENT;
            int iRes =  SuperCom.RS_GetSetTFQ(Com, ref Q);
            if (iRes == 1)
                return Marshal.PtrToStringAnsi (Q.XData.pFileName);
            return "";
        }

        public static bool TFQ_Stop(int Com)
        {
            QUEUEDATA Q = new QUEUEDATA();
            // Differs from TFQ_TriggerStop only in dwRes1, 0 here and 1 there.
            Q.dwFlags = 0x10;
            Q.dwRes1 = 0;
            return (SuperCom.RS_GetSetTFQ(Com, ref Q) == 1);
        }

        public static bool TFQ_TriggerStop(int Com)
        {
            QUEUEDATA Q = new QUEUEDATA();
            Q.dwFlags = 0x10;
            Q.dwRes1 = 1;
            return (SuperCom.RS_GetSetTFQ(Com, ref Q) == 1);
        }

        public static bool TFQ_StopStatus(int Com)
        {
            QUEUEDATA Q = new QUEUEDATA();
            // Combines the status flag used by TFQ_Status with the 0x10 flag used by the two stop
            // calls.
            Q.dwFlags = 0x200 | 0x10;
            return (SuperCom.RS_GetSetTFQ(Com, ref Q) == 1);
        }

        public static bool TFQ_Status(int Com)
        {
            QUEUEDATA Q = new QUEUEDATA();
            Q.dwFlags = 0x200;
            return (SuperCom.RS_GetSetTFQ(Com, ref Q) == 1);
        }

        static public bool CompareBuffer (ref byte [] buf1, ref byte [] buf2)
        {
            // Both arrays must be non-null; a length mismatch returns false before any element is
            // compared.
            int i, nLen1 = buf1.GetLength(0), nLen2 = buf2.GetLength(0);
            if (nLen1 != nLen2)
                return false;

            for (i=0; i < nLen1; i++)
            {
                if (buf1[i] != buf2[i])
                    return false;
            }

            return true;
        }

        public static Encoding FileNameEncoding {
            get { return fileNameEncoding; }
            set { fileNameEncoding = value; }
        }

        /// <summary>
        /// Shared by CopyStringToByteArray(ref, s) and StringToFileAnsiBuffer; setting it to null
        /// makes both fall back to ASCII.
        /// </summary>
        private static Encoding fileNameEncoding = Encoding.GetEncoding(1252); // Western European Windows

        private  static void h_CopyStringToByteArray(Encoding enc, ref Byte[] Buffer, String s)
        {
            int i, nLen;

            byte[] bytes = enc.GetBytes(s);
            nLen = bytes.Length;

            // expect buffer maybe less, just copy a performed len
            if (Buffer.GetLength(0) > nLen)
            {
                for (i=0; i < nLen; i++)
                {
                    Buffer[i] = bytes[i];
                }
                Buffer[nLen] = 0; // terminator
            }
        }

        public static void CopyStringToByteArray(Encoding enc, ref Byte[] Buffer, String s)
        {
            h_CopyStringToByteArray(enc, ref Buffer, s);
        }

        public static void CopyStringToByteArray(ref Byte[] Buffer, String s)
        {
            if (SuperCom.FileNameEncoding == null)
            {
               h_CopyStringToByteArray(Encoding.ASCII, ref Buffer, s);
            }
            else
            {
                h_CopyStringToByteArray(SuperCom.FileNameEncoding, ref Buffer, s);
            }
        }

        public static void CopyFileNameToByteArray(Encoding enc, ref Byte[] Buffer, String sFileName)
        {
            h_CopyStringToByteArray(enc, ref Buffer, sFileName);
        }

        /// <summary>
        /// Always encodes as ASCII, whatever FileNameEncoding holds. With bAllocDestination false
        /// the caller's buffer must hold at least the encoded length; the terminator is written
        /// only if one more byte fits.
        /// </summary>
        public static void CopyStringToByteArray(ref Byte[] Buffer, String s, bool bAllocDestination)
        {
            int i, nLen;

           byte[] bytes = System.Text.Encoding.ASCII.GetBytes(s);
           nLen = bytes.Length;

           if (bAllocDestination)
           {
               if (Buffer == null)
               {
                   // size + 1 byte for null terminator.
                   Buffer = new Byte[nLen + 1];
               }
               else
               {
                   if (Buffer.Length < nLen + 1)
                   {
                       Buffer = new Byte[nLen + 1];
                   }
               }
           }

           for (i = 0; i < nLen; i++)
           {
               Buffer[i] = bytes[i];
           }

           // Add zero terminator.
           if (Buffer.Length > nLen)
           {
               Buffer[nLen] = 0; // terminator
           }
        }

        /// <summary>
        /// Reads until the first zero byte, so Buffer must contain one. Each byte maps to the char
        /// with the same code, so 0xE9 becomes U+00E9.
        /// </summary>
        public static void CopyByteArrayToString (ref String s, Byte[] Buffer)
        {
            int i = 0;
            s = "";
            while (Buffer[i] != 0)
            {
                s = s + Convert.ToChar(Buffer[i]).ToString();
                i++;
            }
        }

        /// <summary>
        /// Starting from null with allocation on gives an array of exactly length + 1: "AB" becomes
        /// 41 42 00.
        /// </summary>
        public static byte[] CopyStringToZeroTerminatedBuffer(string s)
        {
            Byte[] Buffer = null;
            SuperCom.CopyStringToByteArray(ref Buffer, s, true);
            return Buffer;
        }

        public static string CopyZeroTerminatedBufferToString(Byte[] Buffer)
        {
            String s = "";
            SuperCom.CopyByteArrayToString(ref s, Buffer);
            return s;
        }
        public static byte[] StringToByteArray(Encoding enc, String strval)
        {
            return enc.GetBytes(strval);
        }

        public static byte[] StringToByteArray(String strval)
        {
            return System.Text.Encoding.ASCII.GetBytes(strval);
        }

        public static string ByteArrayToString(byte[] ba)
        {
            return System.Text.Encoding.ASCII.GetString (ba);
        }

        public static byte[] StringToFileAnsiBuffer(string strFilePathName)
        {
            // Fixed 512-byte buffer, zero-filled on creation. A path whose encoded form takes 512
            // bytes or more is not copied, since the helper needs room for the terminator.
            byte[] Buffer = new byte[512];

            // Uses FileNameEncoding, falling back to ASCII when it is null.
            System.Text.Encoding WinAnsi = SuperCom.FileNameEncoding ?? System.Text.Encoding.ASCII;

            if (strFilePathName.Length > 0)
            {
                SuperCom.CopyFileNameToByteArray(WinAnsi, ref Buffer, strFilePathName);
            }
            else
            {
                Buffer[0] = 0;
            }
            return Buffer;
        }

        public static string ByteToHexString(byte [] ba)
        {
            if (ba == null || ba.Length == 0)
                return string.Empty;

            int nLen = ba.Length;

            // Two characters per byte, high nibble first: {0x1F, 0xA0} gives "1FA0".
            char[] result = new char[nLen << 1];

            for (int i = 0; i < nLen; i++)
            {
                byte chByte = ba[i];

                result[i << 1] = hex_a[chByte >> 4];
                // i << 1 | 1 is 2i + 1, the slot right after the high nibble.
                result[i << 1 | 1] = hex_a[chByte & 0x0F];
            }

            return new string(result);
        }

        /// <summary>
        /// Looks up a value in a "key=value;key=value" string. The first segment that contains the
        /// key plus "=" anywhere, ignoring case, wins, and the text between its first and second
        /// '=' is returned. "Port=5;Host=a" with key "host" gives "a"; no match gives "". Because
        /// the test is a substring test, a key can also match the end of a longer key.
        /// </summary>
        public static string GetStrVal (string str, string sKey)
        {
            string[] strArray = str.Split(';');
            int nLen = strArray.Length;

            if (sKey.IndexOf ("=") == -1)
            {
                sKey += "=";
            }
            
            for (int i=0; i < nLen; i++)
            {
                if (strArray [i].IndexOf (sKey, StringComparison.OrdinalIgnoreCase) != -1)
                {
                    string[] parts = strArray[i].Split ( new Char [] {'='} );
                    return (parts [1]);
                }
            }
            return "";
        }

        [CLSCompliant(false)]
        public static UInt32 MakeWord(Byte low, Byte high)
        {
            UInt32 v;
            // high goes to bits 8..15: low 0x34, high 0x12 gives 0x1234.
            v = (UInt32)(high) << 8 | low;
            return (v);
        }

        [CLSCompliant(false)]
        public static UInt32 MakeDWord(UInt16 low, UInt16 high)
        {
            UInt32 v;
            // high goes to bits 16..31: low 0x5678, high 0x1234 gives 0x12345678.
            v = (UInt32)(high) << 16 | low;
            return (v);
        }

        [CLSCompliant(false)]
        public static Byte LoByte(UInt16 wVal)
        {
                return (Byte)(wVal & 0xFF);
        }

        [CLSCompliant(false)]
        public static Byte HiByte(UInt16 wVal)
        {
                return (Byte)(wVal >> 8);
        }

        [CLSCompliant(false)]
        public static UInt32 LoWord(UInt32 dwVal)
        {
             return dwVal & 0xFFFF;
        }

        [CLSCompliant(false)] 
        public static UInt32 HiWord(UInt32 dwVal)
        {
            return dwVal >> 16;
        }

        [CLSCompliant(false)] 
        public static UInt32 ToUINT(int n)
        {
            // Reinterprets the bits in the default unchecked context, so -1 becomes 4294967295.
            return (UInt32)n;
        }

        /// <summary>
        /// Any non-zero byte is true; ToBool below behaves the same way.
        /// </summary>
        public static bool ToBoolean (Byte b)
        {
            if (b == 0)
                return false;
            else
                return true;
        }

        public static bool ToBool (Byte b)
        {
            if (b == 0)
                return false;
            else
                return true;
        }

        /// <summary>
        /// The enum overloads cast to int and defer to BitsSet(int, int).
        /// </summary>
        public static bool BitsSet(OnCommEventCode v, OnCommEventCode bits)
        {
            return BitsSet ((int) v, (int) bits);
        }

        public static bool BitsSet(int v, OnCommEventCode bits)
        {
            return BitsSet (v, (int) bits);
        }

        public static bool BitsSet(SNGStatus v, SNGStatus bits)
        {
            return BitsSet ((int) v, (int) bits);
        }

        public static bool BitsSet(int v, SNGStatus bits)
        {
            return BitsSet (v, (int) bits);
        }

        /// <summary>
        /// True only when every bit of the mask is set in v: v 0b1011 with bits 0b0011 is true,
        /// with bits 0b0110 it is false. A zero mask is always true.
        /// </summary>
        public static bool BitsSet(int v, int bits)
        {
            UInt32 uBits = (UInt32) bits;
            UInt32 uValue = (UInt32)v;
            if ((uBits & uValue) == uBits)
                return true;
            else
                return false;
        }


        public static Int32 SetBits (Int32 v, Int32 bits)
        {
            UInt32 uBits = (UInt32) bits;
            return (Int32) (v | uBits);
        }

        [CLSCompliant(false)] 
        public static UInt32 SetBits (UInt32  v, UInt32  bits)
        {
            return (v | bits);
        }
            
        public static Int32 ClearBits (Int32 v, Int32 bits)
        {
            UInt32 uBits = (UInt32) bits;
            // Clears the mask bits and keeps the rest: ClearBits(0x0F, 0x05) gives 0x0A.
            return (Int32) (v & (~uBits)); 
        }

        /// <summary>
        /// Both 16-bit overloads work on the unsigned 16-bit pattern and cast back, so a negative
        /// Int16 keeps its bits.
        /// </summary>
        public static Int16 SetBits (Int16 v, Int16 bits)
        {
            UInt16 uBits = (UInt16) bits;
            return (Int16) ((UInt16) v | uBits); 
        }

        [CLSCompliant(false)] 
        public static UInt16 SetBits (UInt16 v, UInt16  bits)
        {
            return (UInt16) (v | bits);
        }

        public static Int16 ClearBits (Int16 v, Int16 bits)
        {
            UInt16 uBits = (UInt16) bits;
            return (Int16)((UInt16)v & (UInt16) ~uBits); 
        }

        public static Int32 LOWORD(Int32 v) 
        {
            return v & 0xFFFF;
        }

        public static Int32 HIWORD(Int32 v) 
        {
            // Shifts as unsigned, so the result is always 0..65535: HIWORD(-1) is 65535, and
            // LOWORD(-1) is 65535 too.
            return (int) ((UInt32)(v & 0xFFFF0000) >> 16);
        }
        
        public static bool IsZMODEM (int p)
        {
            if (p == (int )Protocol.ZMODEM || p == (int )Protocol.ZMODEM32)
                return (true);
            else
                return (false);
        }

        public static bool IsExtXMODEM (int p)
        {
            // Any Protocol value numerically between XMODEMG and XMODEM1KExt passes, so the check
            // depends on the enum's numeric order.
            if (p >= (int) Protocol.XMODEMG && p <= (int) Protocol.XMODEM1KExt)
                return (true);
            return (false);
        }

        #region Added in version 2.1.0 - enabling full async tcp interface

        /// <summary>
        /// Call AFTER TCPInitListen. Returns array of all IP addresses serving the listen port
        /// </summary>
        /// <param name="Com"></param>
        /// <param name="dwFlags">Additional filterring flags (can specify both. e.g. (GAIF_MASK_IPv4 | GAIF_MASK_IPv6)</param>
        /// <returns>IP addresses string array</returns>
        public static string[] GetAllIPAddresses(int Com, int dwFlags)
        {
            string[] arrAddr = new string[0];

            if (Com >= 0 && Com <= 254)
            {

                TSOCKETPARAMS ConfigTCPex = new TSOCKETPARAMS();
                ConfigTCPex.szIP = new byte[64];

                // wFlags depends on whether ComValid reports the handle as valid.
                if (ComValid(Com) == TRUE)
                    ConfigTCPex.wFlags = -32512;
                else // allow to modify using connecting handle
                    ConfigTCPex.wFlags = -32768;

                ConfigTCPex.ComType = 22;
                ConfigTCPex.dwFlagsEx = 2;

                byte[] ExtraParams = new byte[1024];
                // The request text is written into the reply buffer: its size, then dwFlags as at
                // least two lowercase hex digits, for example dwFlags 3 gives "03".
                CopyStringToByteArray(ref ExtraParams, String.Format("{0}={1};{2}={3:x2};",
                    SET_CFGSTRBUFSIZE, ExtraParams.Length,
                    GET_ALLIP_FLAGS, dwFlags));

                if (TRUE == ComGetSetConfigEx (Com, ref ConfigTCPex, ExtraParams))
                {
                    // On success the native side has overwritten the buffer with a ';'-separated
                    // list, and empty entries are dropped. An out-of-range Com or a failed call
                    // returns an empty array.
                    arrAddr = CopyZeroTerminatedBufferToString(ExtraParams).Split(
                        new char[] { ';' }, StringSplitOptions.RemoveEmptyEntries);
                }
            }
            return arrAddr;
        }

        public static int GetConnectionTime(int Com)
        {
            if (Com >= 0 && Com <= 254)
            {
                TSOCKETPARAMS Tcp = new TSOCKETPARAMS();
                Tcp.szIP = new byte[64];

                Tcp.wFlags = -32252;
                Tcp.ComType = 22;
                Tcp.dwFlagsEx = 1;
                // Unlike most calls here, any non-zero result counts as success; otherwise 0 is
                // returned.
                if (ComGetSetConfigEx(Com, ref Tcp, IntPtr.Zero) != 0)
                {
                    return (int)Tcp.dwConnectTime;
                }
            }
            return 0;
        }

        public static bool GetTCPNoDelay(int Com)
        {
            // Queries run only for a handle that ComValid reports as 1; otherwise false is
            // returned.
            if (ComValid(Com) == 1)
            {
                TSOCKETPARAMS Tcp = new TSOCKETPARAMS();

                Tcp.wFlags = -32768;
                Tcp.dwFlagsEx = 16; // NoDelay query

                if (ComGetSetConfigEx(Com, ref Tcp, IntPtr.Zero) != 0)
                {
                    // The reply is read from bit 2048 of dwFlagsEx after the call.
                    if ((Tcp.dwFlagsEx & 2048) != 0)
                    {
                        return true;
                    }
                }
            }
            return false;
        }

        public static bool SetTCPNoDelay(int Com, bool bOnOff)
        {
            if (ComValid(Com) == 1)
            {
                TSOCKETPARAMS Tcp = new TSOCKETPARAMS();

                Tcp.wFlags = -32768;
                Tcp.dwFlagsEx = 2080;

                if (!bOnOff)
                {
                    // disable
                    Tcp.dwRes1 = 0;
                }
                else
                {
                    // enable
                    Tcp.dwRes1 = 1;
                }
                // This call's result is ignored; the state is read back instead, so the return
                // value reports the actual state after the attempt rather than the request.
                ComGetSetConfigEx(Com, ref Tcp, IntPtr.Zero);

                // check the new state
                return GetTCPNoDelay(Com);
            }
            return false;
        }

        public static string GetIPOptionsString(int Com)
        {
            int nMaxBufSize = 1024;
            byte[] Buf = new byte[nMaxBufSize];
            TSOCKETPARAMS Tcp = new TSOCKETPARAMS();

            Tcp.wFlags = -32768;
            Tcp.dwFlagsEx = 20;

            // Tells the native side the buffer size through a key=value string; on success the
            // reply overwrites the same buffer.
            CopyStringToByteArray(ref Buf, "STRBUFSIZE=" + nMaxBufSize.ToString() + ";");
            // No range or ComValid check is made before this call, and anything but exactly TRUE
            // yields "".
            if (ComGetSetConfigEx(Com, ref Tcp, Buf) == TRUE)
            {
                return CopyZeroTerminatedBufferToString(Buf);
            }
            return "";
        }

        public static int GetControllerCount()
        {
            TCOMPRESENTDATAEX extData = new TCOMPRESENTDATAEX();
            extData.dwFlags = 16;
            // These three controller queries differ only in dwFlags (16, 32, 64) and the
            // controller id, and each returns the raw native result.
            return ComPortPresentEx(0, 10, IntPtr.Zero, ref extData);
        }
      
        public static int GetControllerBChannels(int ControllerId)
        {
            TCOMPRESENTDATAEX extData = new TCOMPRESENTDATAEX();
            extData.dwFlags = 32;
            return ComPortPresentEx(ControllerId, 10, IntPtr.Zero, ref extData);
        }

        public static int GetControllerBChannelsConnected(int ControllerId)
        {
            TCOMPRESENTDATAEX extData = new TCOMPRESENTDATAEX();
            extData.dwFlags = 64;
            return ComPortPresentEx(ControllerId, 10, IntPtr.Zero, ref extData);
        }

        #endregion
    }
}
