/*
 * Exposes a native control-communication library, P_LSV2HN.DLL, to .NET as static members of the
 * nested Heidenhain class, together with the numeric and string constants its calls take and
 * return. The imports pass text as byte arrays and report results as int codes that callers
 * compare with HN_NO_ERROR. Several imports are bound under a different managed name through
 * EntryPoint so that a same-named wrapper further down can take strings instead of byte arrays.
 * Each wrapper builds zero-terminated buffers, calls the renamed import and converts any output
 * buffer back to a string. HN_SYSTEM_PARAMS reads a system-parameter block into a fixed buffer and
 * unpacks it into a _THNSYSPARS value.
 */
using System;
using System.Runtime.InteropServices;
using System.Security.Permissions;

namespace SYRAVIO.Comm
{
	public partial class SuperCom
    {
        public partial class PLSV2
        {
            public partial class Heidenhain
            {
                // >>>>> hndefs.h

                public const int HN_ERR_NONE = 0;
                /// <summary>
                /// HN_ERR_NONE and HN_NO_ERROR share the value 0; the wrappers below test against
                /// HN_NO_ERROR, so a success check written with either name behaves the same.
                /// </summary>
                public const int HN_NO_ERROR = 0;
                /// <summary>
                /// Codes from -1 down to -21 are negative, while the TNC_ERR_* codes below are
                /// positive. A caller can therefore tell the two groups apart by sign alone, and
                /// zero stays reserved for success.
                /// </summary>
                public const int HN_ERR_NO_RESPONSE = -1;
                public const int HN_ERR_RESPONSE = -2;
                public const int HN_ERR_CANNOT_OVERWRITE = -5;
                public const int HN_ERR_NO_MEMORY = -10;
                public const int HN_ERR_NO_MORE_FILES = -11;
                public const int HN_ERR_FILE_NOT_FOUND = -12;
                public const int HN_ERR_FILE_READ = -13;
                public const int HN_ERR_FILE_WRITE = -14;
                public const int HN_ERR_NOT_SUPPORTED = -15;
                public const int HN_ERR_FILE_EMPTY = -16;
                public const int HN_ERR_NOT_FOUND_OR_PROTECTED = -17;
                public const int HN_ERR_DIR_NOT_EMPTY = -18;
                public const int HN_ERR_NO_INDEX = -19;
                public const int HN_ERR_USER = -20;
                public const int HN_ERR_WRONG_PARAM = -21;
                /// <summary>
                /// These positive codes start at 20 and leave gaps, such as between 38 and 40 or 52
                /// and 55, so a range check cannot stand in for testing against a named constant.
                /// </summary>
                public const int TNC_ERR_BAD_DATA_FORMAT = 20;
                public const int TNC_ERR_UNEXPECTED_DATA_PACKET = 21;
                public const int TNC_ERR_UKNOWN_DATA_PACKET = 22;
                public const int TNC_ERR_NO_PRIVILEGE = 23;
                public const int TNC_ERR_UNEXPECTED_PARAMETER = 24;
                public const int TNC_ERR_FILE_BAD_LOGIN_KEY = 30;
                public const int TNC_ERR_BAD_FILE_NAME = 31;
                public const int TNC_ERR_FILE_DOES_NOT_EXISTS = 32;
                public const int TNC_ERR_OPEN_FILE = 33;
                public const int TNC_ERR_FILE_EXISTS = 34;
                public const int TNC_ERR_BAD_FILE = 35;
                public const int TNC_ERR_FILE_NO_DELETE = 36;
                public const int TNC_ERR_FILE_NO_CREATE = 37;
                public const int TNC_ERR_FILE_NO_CHANGE_ATTRIBUTE = 38;
                public const int TNC_ERR_MACHINE_PARAM_NOTFOUND = 40;
                public const int TNC_ERR_FILE_NO_CHANGE_DIR = 47;
                public const int TNC_ERR_FILE_NO_RENAME = 48;
                public const int TNC_ERR_LOGIN_NOTPOSSIBLE = 49;
                public const int TNC_ERR_PARAMETER_OR_FILEFORMAT = 50;
                public const int TNC_ERR_ILLEGAL_ADDRESS = 52;
                public const int TNC_ERR_DIRECTORY_DOES_NOT_EXISTS = 55;
                public const int TNC_ERR_WRONG_OPERATING_MODE = 56;
                public const int TNC_ERR_NO_MORE_ERRORS = 57;
                public const int TNC_ERR_PARAMETER_OUTOFRANGE = 72;
                public const int TNC_ERR_UNAVAILABLE_CONFIG_ENTRY = 79;

                // Attribut-Index für HN_FileExists() und HN_ChangeFileAttr()
                public const byte HN_ATTR_INDEX_READONLY = 0x00;
                /// <summary>
                /// These index values are bit positions for HN_ChangeFileAttr's AttrBitIndex
                /// parameter, not masks. Position 3 has no constant here.
                /// </summary>
                public const byte HN_ATTR_INDEX_HIDDEN = 0x01;
                public const byte HN_ATTR_INDEX_SYSTEM = 0x02;
                public const byte HN_ATTR_INDEX_DIR = 0x04;
                public const byte HN_ATTR_INDEX_ARCHIVE = 0x05;

                // Attribut-Masken für HN_FileExists()
                public const int HN_ATTR_READONLY = 0x00000001;
                public const int HN_ATTR_HIDDEN = 0x00000002;
                public const int HN_ATTR_SYSTEM = 0x00000004;
                /// <summary>
                /// Each mask equals 1 shifted left by the matching index above. For example, DIR
                /// index 4 gives 1 &lt;&lt; 4 = 0x10, ARCHIVE index 5 gives 0x20 and READONLY index
                /// 0 gives 0x01. Test an attribute word from HN_FileExists or HN_FileAttr with a
                /// mask, and pass the index, not the mask, to HN_ChangeFileAttr.
                /// </summary>
                public const int HN_ATTR_DIR = 0x00000010;
                public const int HN_ATTR_ARCHIVE = 0x00000020;
                /// <summary>
                /// HN_MAXVERSION also sizes the wrappers' buffers. HN_MAXVERSION * 64 gives 1024
                /// bytes, HN_MAXVERSION * 16 gives 256, and HN_MAXVERSION * 16 * 4 gives 1024
                /// again, so changing this value resizes every one of them.
                /// </summary>
                public const int HN_MAXTELEGRAM = 256;
                public const int HN_MAXVERSION = 16;
                public const int HN_MAXERROR = 256;
                public const int HN_MAXPASSWORD = 16;
                public const int HN_CMD_LENGTH = 4;
                /// <summary>
                /// Area names are plain strings, while HN_LogIn and HN_LogOut take byte[]
                /// arguments. Callers must turn these into zero-terminated byte arrays first, as
                /// the wrappers do with CopyStringToZeroTerminatedBuffer.
                /// </summary>
                public const string AREA_INSPECT = "INSPECT";
                public const string AREA_FILE = "FILE";
                public const string AREA_DATA = "DATA";
                public const string AREA_PLCDEBUG = "PLCDEBUG";
                public const string AREA_DIAGNOSTICS = "DIAGNOSTICS";
                public const string AREA_DNC = "DNC";
                public const string AREA_DSP = "DSP";
                /// <summary>
                /// The seven area values are distinct single bits, 0x01 through 0x40, one per
                /// AREA_* string in the same order, so several areas can be combined with | and
                /// tested with &amp;.
                /// </summary>
                public const int HN_AREA_VAL_INSPECT = 0x00000001;
                public const int HN_AREA_VAL_FILE = 0x00000002;
                public const int HN_AREA_VAL_DATA = 0x00000004;
                public const int HN_AREA_VAL_PLCDEBUG = 0x00000008;
                public const int HN_AREA_VAL_DIAGNOSTICS = 0x00000010;
                public const int HN_AREA_VAL_DNC = 0x00000020;
                public const int HN_AREA_VAL_DSP = 0x00000040;
                // general operations
                public const string HN_SET_MASTER = "IsMASTER";
                public const string HN_SET_OPTIMIZE_BUFFER = "IsML";

                /// <summary>
                /// The HN_BUFFERSIZE_* values are small selector codes, not byte counts.
                /// HN_BUFFERSIZE_4096, for instance, is 5, so passing a real size such as 4096
                /// where one of these codes is expected would not select that size.
                /// </summary>
                public const string HN_SET_BUFFER = "SetBuf";
                public const int HN_BUFFERSIZE_512 = 0x0001;
                public const int HN_BUFFERSIZE_1024 = 0x0002;
                public const int HN_BUFFERSIZE_2048 = 0x0003;
                public const int HN_BUFFERSIZE_3072 = 0x0004;
                public const int HN_BUFFERSIZE_4096 = 0x0005;
                /// <summary>
                /// 0x00FF lies outside the 1..5 run of the other size codes, so a range check on
                /// these codes must allow it separately.
                /// </summary>
                public const int HN_BUFFERSIZE_BEST = 0x00FF;
                public const string HN_SET_TO_REPLY = "TOReply";
                public const string HN_SET_FILE_MODE = "FMODE";
                public const string HN_SET_DONT_OVERRIDE_SETTINGS = "DontOverride";

                // Status-Flags
                public const int HN_ST_ENABLE_M_CR = 0x00000001;
                /// <summary>
                /// Each status flag is a single bit, so they combine with | into one int. The bits
                /// 0x400 and 0x2000 have no name in this list.
                /// </summary>
                public const int HN_ST_ENABLE_MPXX = 0x00000002;
                public const int HN_ST_ENABLE_MP_TC = 0x00000004;
                public const int HN_ST_ENABLE_M_LB = 0x00000008;
                public const int HN_ST_ENABLE_X_PC = 0x00000010;
                public const int HN_ST_ENABLE_M_RI = 0x00000020;
                public const int HN_ST_ENABLE_M_TD = 0x00000040;
                public const int HN_ST_ENABLE_M_AD = 0x00000080;
                public const int HN_ST_ENABLE_M_DS = 0x00000100;
                public const int HN_ST_ENABLE_M_EV = 0x00000200;
                public const int HN_ST_ENABLE_M_PC = 0x00000800;
                public const int HN_ST_ENABLE_M_DV = 0x00001000;
                public const int HN_ST_ENABLE_PAL_C = 0x00004000;
                public const int HN_ST_ENABLE_M_SC = 0x00008000;

                // Flags = ? -> HN_SendFileEx() dwFlags
                public const int HN_SF_OVERWRITE = 0x00000001;
                // Flags = ? -> HN_ActivateAndRunEx(),
                // HN_ActivateEx(), HN_RunActivatedEx(), HN_NCStartEx()
                public const int HN_FLAG_SMP_PERSISTENT = 0x00000000;
                /// <summary>
                /// HN_FLAG_SMP_PERSISTENT is 0, so it cannot be detected with &amp;. A flags value
                /// means persistent only when neither the TEMPORARY bit nor the PERSISTENT_ON_RESET
                /// bit is set.
                /// </summary>
                public const int HN_FLAG_SMP_TEMPORARY = 0x00000001;

                /// <summary>
                /// This is a separate bit, 0x2, so it can be set together with
                /// HN_FLAG_SMP_TEMPORARY; the code here does not stop the two from being combined.
                /// </summary>
                public const int HN_FLAG_SMP_PERSISTENT_ON_RESET = 0x00000002;

                // Flags = ? -> HN_MemoryGetLog()
                public const int HN_GL_ZERO_OPTIONS = 0x00010000;
                /// <summary>
                /// The log options lie in bits 16 and 17, 0x10000 and 0x20000, leaving the low 16
                /// bits of the HN_GetLog dwOptions argument free for other values.
                /// </summary>
                public const int HN_GL_FORMAT_FIELDS = 0x00020000;

                // <<<<< hndefs.h 


                // >>>>> hnproto.h

                [DllImport("P_LSV2HN.DLL", CallingConvention = CallingConvention.StdCall), SecurityPermission(SecurityAction.LinkDemand)]
                public static extern short HN_GetVersion();

                /// <summary>
                /// Every import in this block uses StdCall and carries a LinkDemand. Each byte[]
                /// argument is passed to native code as a pointer to its first element, so output
                /// arrays must be allocated by the caller and be large enough for what the native
                /// side writes.
                /// </summary>
                [DllImport("P_LSV2HN.DLL", CallingConvention = CallingConvention.StdCall), SecurityPermission(SecurityAction.LinkDemand)]
                public static extern byte HN_GetSetMasterFlag(int Com, byte bIsMaster);

                [DllImport("P_LSV2HN.DLL", CallingConvention = CallingConvention.StdCall), SecurityPermission(SecurityAction.LinkDemand)]
                public static extern int HN_SetConfig(int Com, byte[] pszHNConfig);

                [DllImport("P_LSV2HN.DLL", CallingConvention = CallingConvention.StdCall), SecurityPermission(SecurityAction.LinkDemand)]
                public static extern int HN_SetBufferSize(int Com, int dwBufferSizeVal);

                [DllImport("P_LSV2HN.DLL", CallingConvention = CallingConvention.StdCall), SecurityPermission(SecurityAction.LinkDemand)]
                public static extern int HN_Alive(int Com);

                /// <summary>
                /// The caller supplies pszErrorText. pwErrorLen is passed by ref, so the native
                /// side can both read the capacity and write back a length; set it to the array's
                /// length before the call.
                /// </summary>
                [DllImport("P_LSV2HN.DLL", CallingConvention = CallingConvention.StdCall), SecurityPermission(SecurityAction.LinkDemand)]
                public static extern int HN_GetLastError(int Com, byte[] pszErrorText, ref short pwErrorLen);

                [DllImport("P_LSV2HN.DLL", CallingConvention = CallingConvention.StdCall), SecurityPermission(SecurityAction.LinkDemand)]
                public static extern int HN_LogIn(int Com, byte[] pszArea);

                [DllImport("P_LSV2HN.DLL", CallingConvention = CallingConvention.StdCall), SecurityPermission(SecurityAction.LinkDemand)]
                public static extern int HN_LogOut(int Com, byte[] pszArea);

                [DllImport("P_LSV2HN.DLL", CallingConvention = CallingConvention.StdCall), SecurityPermission(SecurityAction.LinkDemand)]
                public static extern int HN_GetTNCVersion(int Com, byte[] pszVersion);

                /// <summary>
                /// EntryPoint binds the native HN_GetTNCVersionEx under the managed name
                /// HNGetTNCVersionEx. That frees the name HN_GetTNCVersionEx for the
                /// string-returning wrapper below. HN_GetMachineParameters,
                /// HN_SetMachineParameters, HN_ActivateAndRun, HN_Activate and the HN_Data*
                /// functions are renamed the same way.
                /// </summary>
                [DllImport("P_LSV2HN.DLL", EntryPoint = "HN_GetTNCVersionEx", CallingConvention = CallingConvention.StdCall), SecurityPermission(SecurityAction.LinkDemand)]
                public static extern int HNGetTNCVersionEx(int Com, byte[] pszVersion);

                /// <summary>
                /// The three HN_GetSystemParam overloads bind to one native function and differ
                /// only in how the output block is passed: by ref as _THNSYSPARS, as a raw IntPtr,
                /// or as a byte array. HN_SYSTEM_PARAMS uses the byte-array form.
                /// </summary>
                [DllImport("P_LSV2HN.DLL", CallingConvention = CallingConvention.StdCall), CLSCompliant(false), SecurityPermission(SecurityAction.LinkDemand)]
                public static extern int HN_GetSystemParam(int Com, ref _THNSYSPARS pSysPar);

                [DllImport("P_LSV2HN.DLL", CallingConvention = CallingConvention.StdCall), SecurityPermission(SecurityAction.LinkDemand)]
                public static extern int HN_GetSystemParam(int Com, IntPtr pSysPar);

                [DllImport("P_LSV2HN.DLL", CallingConvention = CallingConvention.StdCall), SecurityPermission(SecurityAction.LinkDemand)]
                public static extern int HN_GetSystemParam(int Com, byte[] pSysPar);

                [DllImport("P_LSV2HN.DLL", CallingConvention = CallingConvention.StdCall), SecurityPermission(SecurityAction.LinkDemand)]
                public static extern int HN_UseMemInfo(int Com, HNMemParamId MemParamId);

                /// <summary>
                /// The status word is read into a ref int and written back as an int by
                /// HN_SetTNCStatus, so a read-modify-write round trip uses the same 32-bit layout.
                /// </summary>
                [DllImport("P_LSV2HN.DLL", CallingConvention = CallingConvention.StdCall), SecurityPermission(SecurityAction.LinkDemand)]
                public static extern int HN_GetTNCStatus(int Com, ref int pdwTNCStatus);

                [DllImport("P_LSV2HN.DLL", CallingConvention = CallingConvention.StdCall), SecurityPermission(SecurityAction.LinkDemand)]
                public static extern int HN_SetTNCStatus(int Com, int dwTNCStatus);

                [DllImport("P_LSV2HN.DLL", EntryPoint = "HN_GetMachineParameters", CallingConvention = CallingConvention.StdCall), SecurityPermission(SecurityAction.LinkDemand)]
                public static extern int HNGetMachineParameters(int Com, byte[] pszWhichParam, byte[] pszMachineParamStringValues);

                [DllImport("P_LSV2HN.DLL", EntryPoint = "HN_SetMachineParameters", CallingConvention = CallingConvention.StdCall), SecurityPermission(SecurityAction.LinkDemand)]
                public static extern int HNSetMachineParameters(int Com, int dwMode, byte[] pszSetNameValues);

                /// <summary>
                /// pszCurrentDir must be a caller-allocated array large enough for the returned
                /// path. The free space arrives through the ref int.
                /// </summary>
                [DllImport("P_LSV2HN.DLL", CallingConvention = CallingConvention.StdCall), SecurityPermission(SecurityAction.LinkDemand)]
                public static extern int HN_GetCurrentDir(int Com, byte[] pszCurrentDir, ref int pdwFreeSpace);

                [DllImport("P_LSV2HN.DLL", CallingConvention = CallingConvention.StdCall), SecurityPermission(SecurityAction.LinkDemand)]
                public static extern int HN_ChangeDir(int Com, byte[] pszTNCPath);

                [DllImport("P_LSV2HN.DLL", CallingConvention = CallingConvention.StdCall), SecurityPermission(SecurityAction.LinkDemand)]
                public static extern int HN_MakeDir(int Com, byte[] pszTNCPath);

                /// <summary>
                /// This import is bound to the native HN_MakeDir entry point, so HN_CreateDir and
                /// HN_MakeDir call the same function under two managed names.
                /// </summary>
                [DllImport("P_LSV2HN.DLL", EntryPoint = "HN_MakeDir", CallingConvention = CallingConvention.StdCall), SecurityPermission(SecurityAction.LinkDemand)]
                public static extern int HN_CreateDir(int Com, byte[] pszTNCPath);

                [DllImport("P_LSV2HN.DLL", CallingConvention = CallingConvention.StdCall), SecurityPermission(SecurityAction.LinkDemand)]
                public static extern int HN_RemoveDir(int Com, byte[] pszTNCPath);

                /// <summary>
                /// The size, the attribute mask (test it with HN_ATTR_*) and the date are all
                /// returned through ref parameters, so the caller must pass initialized variables.
                /// </summary>
                [DllImport("P_LSV2HN.DLL", CallingConvention = CallingConvention.StdCall), SecurityPermission(SecurityAction.LinkDemand)]
                public static extern int HN_FileExists(int Com, byte[] pszFileName, ref int pdwFileSize, ref int pdwAttr, ref TFDATE pDate);

                [DllImport("P_LSV2HN.DLL", CallingConvention = CallingConvention.StdCall), SecurityPermission(SecurityAction.LinkDemand)]
                public static extern int HN_DeleteFile(int Com, byte[] pszFileName);

                [DllImport("P_LSV2HN.DLL", CallingConvention = CallingConvention.StdCall), SecurityPermission(SecurityAction.LinkDemand)]
                public static extern int HN_RenameFile(int Com, byte[] pszFromFileName, byte[] pszToFileName);

                [DllImport("P_LSV2HN.DLL", CallingConvention = CallingConvention.StdCall), SecurityPermission(SecurityAction.LinkDemand)]
                public static extern int HN_CopyFile(int Com, byte[] pszFromFileName, byte[] pszToFileName);

                [DllImport("P_LSV2HN.DLL", CallingConvention = CallingConvention.StdCall), SecurityPermission(SecurityAction.LinkDemand)]
                public static extern int HN_SetFileTime(int Com, byte[] pszFileName, ref TFDATE pDate);

                /// <summary>
                /// AttrBitIndex takes an HN_ATTR_INDEX_* position such as 4 for a directory, not
                /// the mask 0x10. bSetOrClear is a byte flag.
                /// </summary>
                [DllImport("P_LSV2HN.DLL", CallingConvention = CallingConvention.StdCall), SecurityPermission(SecurityAction.LinkDemand)]
                public static extern int HN_ChangeFileAttr(int Com, byte[] pszFileName, byte AttrBitIndex, byte bSetOrClear);

                /// <summary>
                /// The directory-listing calls all take the same ref IntPtr, so a handle written by
                /// the native side carries over from call to call. dwIndex selects an entry in
                /// HN_FileName, HN_FileAttr, HN_FileSize and HN_FileTime.
                /// </summary>
                [DllImport("P_LSV2HN.DLL", CallingConvention = CallingConvention.StdCall), SecurityPermission(SecurityAction.LinkDemand)]
                public static extern int HN_FileFirst(int Com, ref System.IntPtr pDir);

                [DllImport("P_LSV2HN.DLL", CallingConvention = CallingConvention.StdCall), SecurityPermission(SecurityAction.LinkDemand)]
                public static extern int HN_FileNext(int Com, ref System.IntPtr pDir);

                [DllImport("P_LSV2HN.DLL", CallingConvention = CallingConvention.StdCall), SecurityPermission(SecurityAction.LinkDemand)]
                public static extern int HN_FileCount(int Com, ref System.IntPtr pDir);

                /// <summary>
                /// dwBufferLen tells the native side how much room pszFileName has, so it should
                /// match the array's real length.
                /// </summary>
                [DllImport("P_LSV2HN.DLL", CallingConvention = CallingConvention.StdCall), SecurityPermission(SecurityAction.LinkDemand)]
                public static extern int HN_FileName(int Com, ref System.IntPtr pDir, int dwIndex, byte[] pszFileName, int dwBufferLen);

                [DllImport("P_LSV2HN.DLL", CallingConvention = CallingConvention.StdCall), SecurityPermission(SecurityAction.LinkDemand)]
                public static extern int HN_FileAttr(int Com, ref System.IntPtr pDir, int dwIndex, ref int pdwAttr);

                [DllImport("P_LSV2HN.DLL", CallingConvention = CallingConvention.StdCall), SecurityPermission(SecurityAction.LinkDemand)]
                public static extern int HN_FileSize(int Com, ref System.IntPtr pDir, int dwIndex, ref int pdwFileSize);

                [DllImport("P_LSV2HN.DLL", CallingConvention = CallingConvention.StdCall), SecurityPermission(SecurityAction.LinkDemand)]
                public static extern int HN_FileTime(int Com, ref System.IntPtr pDir, int dwIndex, ref TFDATE pDate);

                /// <summary>
                /// HN_FileClose takes the same ref IntPtr as the other listing calls and ends the
                /// sequence that begins with HN_FileFirst.
                /// </summary>
                [DllImport("P_LSV2HN.DLL", CallingConvention = CallingConvention.StdCall), SecurityPermission(SecurityAction.LinkDemand)]
                public static extern int HN_FileClose(int Com, ref System.IntPtr pDir);

                /// <summary>
                /// InfoProc is a raw function pointer. A managed delegate converted with
                /// Marshal.GetFunctionPointerForDelegate must be kept reachable by the caller for
                /// the whole transfer, or the garbage collector may collect it while native code
                /// still calls it.
                /// </summary>
                [DllImport("P_LSV2HN.DLL", CallingConvention = CallingConvention.StdCall), SecurityPermission(SecurityAction.LinkDemand)]
                public static extern int HN_SendFile(int Com, byte[] pszSourceFileName, byte[] pszDestFileName, System.IntPtr InfoProc);

                /// <summary>
                /// dwFlags takes HN_SF_OVERWRITE (0x1); this is the only HN_SendFileEx flag defined
                /// here.
                /// </summary>
                [DllImport("P_LSV2HN.DLL", CallingConvention = CallingConvention.StdCall), SecurityPermission(SecurityAction.LinkDemand)]
                public static extern int HN_SendFileEx(int Com, byte[] pszSourceFileName, byte[] pszDestFileName, System.IntPtr InfoProc, int dwFlags);

                [DllImport("P_LSV2HN.DLL", CallingConvention = CallingConvention.StdCall), SecurityPermission(SecurityAction.LinkDemand)]
                public static extern int HN_ReceiveFile(int Com, byte[] pszSourceFileName, byte[] pszDestFileName, System.IntPtr InfoProc);

                /// <summary>
                /// pdwLen is passed by ref, so it carries the requested length in and the length
                /// actually read back out. pRetBuffer must hold at least that many bytes.
                /// </summary>
                [DllImport("P_LSV2HN.DLL", CallingConvention = CallingConvention.StdCall), SecurityPermission(SecurityAction.LinkDemand)]
                public static extern int HN_ReadMemory(int Com, int dwAddress, byte[] pRetBuffer, ref int pdwLen);

                [DllImport("P_LSV2HN.DLL", CallingConvention = CallingConvention.StdCall), SecurityPermission(SecurityAction.LinkDemand)]
                public static extern int HN_WriteMemory(int Com, int dwAddress, byte[] pRetBuffer, int dwLen);

                [DllImport("P_LSV2HN.DLL", CallingConvention = CallingConvention.StdCall), SecurityPermission(SecurityAction.LinkDemand)]
                public static extern int HN_ReadMemoryEx(int Com, int dwAddress, byte[] pRetBuffer, ref int pdwLen);

                [DllImport("P_LSV2HN.DLL", CallingConvention = CallingConvention.StdCall), SecurityPermission(SecurityAction.LinkDemand)]
                public static extern int HN_WriteMemoryEx(int Com, int dwAddress, byte[] pRetBuffer, int dwLen);

                [DllImport("P_LSV2HN.DLL", CallingConvention = CallingConvention.StdCall), SecurityPermission(SecurityAction.LinkDemand)]
                public static extern int HN_GetTNCDateTime(int Com, ref TFDATE pDate);

                [DllImport("P_LSV2HN.DLL", CallingConvention = CallingConvention.StdCall), SecurityPermission(SecurityAction.LinkDemand)]
                public static extern int HN_SetTNCDateTime(int Com, ref TFDATE pDate);

                /// <summary>
                /// This call takes no Com handle and works only on the response bytes passed in.
                /// pwErrorTextLen is in/out, like the length of HN_GetLastError.
                /// </summary>
                [DllImport("P_LSV2HN.DLL", CallingConvention = CallingConvention.StdCall), SecurityPermission(SecurityAction.LinkDemand)]
                public static extern int HN_ErrorFromResponse(byte[] pszResponse, int wResponseLen, byte[] pszErrorText, ref int pwErrorTextLen);

                [DllImport("P_LSV2HN.DLL", CallingConvention = CallingConvention.StdCall), SecurityPermission(SecurityAction.LinkDemand)]
                public static extern short HN_SwapWord(short wVal);

                [DllImport("P_LSV2HN.DLL", CallingConvention = CallingConvention.StdCall), SecurityPermission(SecurityAction.LinkDemand)]
                public static extern int HN_SwapDWord(int dwVal);

                /// <summary>
                /// HN_ActivateAndRun and HN_Activate are renamed through EntryPoint so that the
                /// string wrappers below can take their native names.
                /// </summary>
                [DllImport("P_LSV2HN.DLL", EntryPoint = "HN_ActivateAndRun", CallingConvention = CallingConvention.StdCall), SecurityPermission(SecurityAction.LinkDemand)]
                public static extern int HNActivateAndRun(int Com, byte[] szFilePathName);

                [DllImport("P_LSV2HN.DLL", EntryPoint = "HN_Activate", CallingConvention = CallingConvention.StdCall), SecurityPermission(SecurityAction.LinkDemand)]
                public static extern int HNActivate(int Com, byte[] szFilePathName);

                [DllImport("P_LSV2HN.DLL", CallingConvention = CallingConvention.StdCall), SecurityPermission(SecurityAction.LinkDemand)]
                public static extern int HN_RunActivated(int Com);

                [DllImport("P_LSV2HN.DLL", CallingConvention = CallingConvention.StdCall), SecurityPermission(SecurityAction.LinkDemand)]
                public static extern int HN_NCStart(int Com);

                [DllImport("P_LSV2HN.DLL", CallingConvention = CallingConvention.StdCall), SecurityPermission(SecurityAction.LinkDemand)]
                public static extern int HN_NCStop(int Com);

                [DllImport("P_LSV2HN.DLL", CallingConvention = CallingConvention.StdCall), SecurityPermission(SecurityAction.LinkDemand)]
                public static extern int HN_PLCStart(int Com);

                [DllImport("P_LSV2HN.DLL", CallingConvention = CallingConvention.StdCall), SecurityPermission(SecurityAction.LinkDemand)]
                public static extern int HN_PLCStop(int Com);

                /// <summary>
                /// The parameter name pszRetValBuffer256 points to a 256-byte buffer. The
                /// HN_DataGetValue wrapper allocates HN_MAXVERSION * 16 = 256 bytes to match.
                /// </summary>
                [DllImport("P_LSV2HN.DLL", EntryPoint = "HN_DataGetValue", CallingConvention = CallingConvention.StdCall), SecurityPermission(SecurityAction.LinkDemand)]
                public static extern int HNDataGetValue(int Com, byte[] pszValName, ref byte pcRetType, byte[] pszRetValBuffer256);

                [DllImport("P_LSV2HN.DLL", EntryPoint = "HN_DataSetValue", CallingConvention = CallingConvention.StdCall), SecurityPermission(SecurityAction.LinkDemand)]
                public static extern int HNDataSetValue(int Com, byte[] pszValName, byte cType, byte[] pszValBuffer256);

                [DllImport("P_LSV2HN.DLL", EntryPoint = "HN_DataSetTypeToName", CallingConvention = CallingConvention.StdCall), SecurityPermission(SecurityAction.LinkDemand)]
                public static extern int HNDataSetTypeToName(byte cType, byte[] pszValBuffer256);

                [DllImport("P_LSV2HN.DLL", EntryPoint = "HN_GetRunInfoEx", CallingConvention = CallingConvention.StdCall), SecurityPermission(SecurityAction.LinkDemand)]
                public static extern int HNGetRunInfoEx(int Com, int dwRunInfoRequestType, byte[] pszRetBuffer);

                /// <summary>
                /// The start and end dates are passed by ref, and pdwMaxRun is in/out. pInfoProc
                /// follows the same delegate-lifetime rule as InfoProc in HN_SendFile.
                /// </summary>
                [DllImport("P_LSV2HN.DLL", EntryPoint = "HN_GetLog", CallingConvention = CallingConvention.StdCall), SecurityPermission(SecurityAction.LinkDemand)]
                public static extern int HNGetLog(int Com, ref TFDATE pStartDate, ref TFDATE pEndDate, byte[] pszFileName, int dwOptions, ref int pdwMaxRun, System.IntPtr pInfoProc);

                // <<<<< hnproto.h

                // ================ High Level Wrapper =========================
                public static int HN_GetTNCVersionEx(int Com, ref string strVersionStrings)
                {
                    // The buffer is HN_MAXVERSION * 64 = 16 * 64 = 1024 bytes. If the native side
                    // writes nothing, byte 0 stays zero, so the buffer starts out empty.
                    byte[] szVersionStrings = new byte[HN_MAXVERSION * 64];
                    szVersionStrings[0] = 0;
                    int nRetCode = HNGetTNCVersionEx(Com, szVersionStrings);
                    // Unlike the wrappers below, this one converts the buffer on success without
                    // first checking byte 0, so an empty native result turns into whatever the
                    // conversion gives for a leading zero.
                    if (nRetCode == HN_NO_ERROR)
                    {
                        strVersionStrings = CopyZeroTerminatedBufferToString(szVersionStrings);
                    }
                    else
                    {
                        // On failure the ref string is overwritten with "" rather than left
                        // unchanged, so callers always get a non-null string and must read the
                        // return code to tell an error from an empty result.
                        strVersionStrings = "";
                    }

                    return nRetCode;
                }

                public static int HN_GetMachineParameters(int Com, string strWhichParam, ref string strMachineParamStringValues)
                {
                    byte[] szWhichParam = CopyStringToZeroTerminatedBuffer(strWhichParam);
                    // The reply buffer is 1024 bytes (16 * 64), the same size as the version
                    // buffer.
                    byte[] szMachineParamStringValues = new byte[HN_MAXVERSION * 64];
                    szMachineParamStringValues[0] = 0;
                    int nRetCode = HNGetMachineParameters(Com, szWhichParam, szMachineParamStringValues);
                    // Both conditions must hold: the call must succeed and byte 0 must be nonzero.
                    // A successful call that writes an empty string therefore gives "", the same
                    // as a failure, and only nRetCode tells them apart.
                    if (nRetCode == HN_NO_ERROR && szMachineParamStringValues[0] != 0)
                    {
                        strMachineParamStringValues = CopyZeroTerminatedBufferToString(szMachineParamStringValues);
                    }
                    else
                    {
                        strMachineParamStringValues = "";
                    }

                    return nRetCode;
                }

                public static int HN_SetMachineParameters(int Com, int dwMode, string pszSetNameValues)
                {
                    // The name/value text is sent as one zero-terminated buffer; dwMode is passed
                    // through unchanged.
                    byte[] szSetNameValues = CopyStringToZeroTerminatedBuffer(pszSetNameValues);
                    return HNSetMachineParameters(Com, dwMode, szSetNameValues);
                }

                public static int HN_ActivateAndRun(int Com, string sFilePathName)
                {
                    // The path string is turned into a zero-terminated byte array because the
                    // renamed import takes byte[]. HN_Activate below follows the same pattern.
                    byte[] szFilePathName = CopyStringToZeroTerminatedBuffer(sFilePathName);
                    return HNActivateAndRun(Com, szFilePathName);
                }

                public static int HN_Activate(int Com, string sFilePathName)
                {
                    byte[] szFilePathName = CopyStringToZeroTerminatedBuffer(sFilePathName);
                    return HNActivate(Com, szFilePathName);
                }

                public static int HN_DataGetValue(int Com, string sValName, ref byte cRetType, ref string sRetValBuffer)
                {
                    // The value buffer is HN_MAXVERSION * 16 = 256 bytes, which matches the
                    // 256-byte size that the import's parameter name calls for.
                    byte[] szRetValBuffer = new byte[HN_MAXVERSION * 16];
                    szRetValBuffer[0] = 0;
                    byte[] szValName = CopyStringToZeroTerminatedBuffer(sValName);
                    int nRetCode = HNDataGetValue(Com, szValName, ref cRetType, szRetValBuffer);
                    // cRetType is written by the native call through ref before this check, so it
                    // is updated even when the value text comes back as "".
                    if (nRetCode == HN_NO_ERROR && szRetValBuffer[0] != 0)
                    {
                        sRetValBuffer = CopyZeroTerminatedBufferToString(szRetValBuffer);
                    }
                    else
                    {
                        sRetValBuffer = "";
                    }

                    return nRetCode;
                }

                public static int HN_DataSetValue(int Com, string sValName, byte cType, string sValBuffer)
                {
                    byte[] szValName = CopyStringToZeroTerminatedBuffer(sValName);
                    byte[] szValBuffer = CopyStringToZeroTerminatedBuffer(sValBuffer);
                    return HNDataSetValue(Com, szValName, cType, szValBuffer);
                }

                public static int HN_DataSetTypeToName(byte cType, ref string sRetValBuffer)
                {
                    // A 256-byte buffer, as in HN_DataGetValue; this function needs no connection
                    // handle and maps only a type byte to a name.
                    byte[] szRetValBuffer = new byte[HN_MAXVERSION * 16];
                    szRetValBuffer[0] = 0;
                    int nRetCode = HNDataSetTypeToName(cType, szRetValBuffer);
                    if (nRetCode == HN_NO_ERROR && szRetValBuffer[0] != 0)
                    {
                        sRetValBuffer = CopyZeroTerminatedBufferToString(szRetValBuffer);
                    }
                    else
                    {
                        sRetValBuffer = "";
                    }

                    return nRetCode;
                }


                public static int HN_GetRunInfoEx(int Com, RunInfoRequestType dwRunInfoRequestType, ref string sRetStringBuffer)
                {
                    // The buffer is HN_MAXVERSION * 16 * 4 = 1024 bytes.
                    byte[] szRetStringBuffer = new byte[HN_MAXVERSION * 16 * 4];
                    szRetStringBuffer[0] = 0;
                    int nRetCode = HNGetRunInfoEx(Com, (int)dwRunInfoRequestType, szRetStringBuffer);
                    // Here the buffer is converted through CopyByteArrayToString whatever nRetCode
                    // holds, so on failure sRetStringBuffer reflects what the buffer held rather
                    // than being set to "".
                    CopyByteArrayToString(ref sRetStringBuffer, szRetStringBuffer);

                    return nRetCode;
                }

                public static int HN_GetLog(int Com, ref TFDATE pStartDate, ref TFDATE pEndDate, string sFileName, int dwOptions, ref int pdwMaxRun, System.IntPtr pInfoProc)
                {
                    // Only the file name needs converting; the dates, options, run count and
                    // callback pointer go straight through to the native HN_GetLog.
                    byte[] szFileName = CopyStringToZeroTerminatedBuffer(sFileName);
                    return HNGetLog(Com, ref pStartDate, ref pEndDate, szFileName, dwOptions, ref pdwMaxRun, pInfoProc);
                }

                /// <summary>
                /// Reads the system-parameter block once, in the constructor. A caller creates one
                /// instance per read and checks RetCode before relying on Values.
                /// </summary>
                [CLSCompliant(false)]
                public class HN_SYSTEM_PARAMS
                {
                    /// <summary>
                    /// Holds the values unpacked from szBuffer by the constructor; nothing else
                    /// writes this field after construction.
                    /// </summary>
                    private _THNSYSPARS m_SysPars;
                    private int m_RetCode;

                    [CLSCompliant(false)]
                    public _THNSYSPARS Values
                    {
                        get
                        {
                            return m_SysPars;
                        }
                    }

                    public int RetCode
                    {
                        get
                        {
                            return m_RetCode;
                        }
                    }

                    /// <summary>
                    /// A fixed 256-byte receive area. _THNSYSPARS must fit within 256 bytes, or
                    /// PtrToStructure would read past the end of the array.
                    /// </summary>
                    private byte[] szBuffer = new byte[256];
                    public unsafe HN_SYSTEM_PARAMS(int Com)
                    {
                        // This calls the byte[] overload of HN_GetSystemParam, so the native side
                        // writes raw bytes into szBuffer. The field initializer has already
                        // allocated szBuffer before this constructor body runs.
                        m_RetCode = HN_GetSystemParam(Com, szBuffer);

                        unsafe
                        {
                            // fixed pins szBuffer so the garbage collector cannot move it while
                            // the raw pointer is in use. The pointer is valid only inside this
                            // block.
                            fixed (byte* pTemp = szBuffer)
                            {
                                // PtrToStructure unpacks the raw bytes into a _THNSYSPARS using
                                // that type's marshalling layout. It runs whatever code m_RetCode
                                // holds, so Values reflects the buffer's contents even after a
                                // failed call.
                                m_SysPars = (_THNSYSPARS)Marshal.PtrToStructure(new IntPtr(pTemp), typeof(_THNSYSPARS));
                            }
                        }
                    }
                }

            }
        }
    }
}
