using System;
using System.Runtime.InteropServices;

namespace SYRAVIO.Comm
{
    // The data types of the serial library's interface that its callers use: the part of SuperCom
    // that holds them was not in the code base. Written from the callers; the layouts follow the
    // field order in which the callers fill them.
    public partial class SuperCom
    {
        [UnmanagedFunctionPointer(CallingConvention.StdCall)]
        public delegate int PUSEREVENTPROC(byte Com, int SComEvents);

        [UnmanagedFunctionPointer(CallingConvention.StdCall)]
        public delegate int PFILEINFOPROC(byte Com, short Action, int Data, ref TFDATA FileData);

        [UnmanagedFunctionPointer(CallingConvention.StdCall)]
        public delegate int PFILEINFOPROCPTR(byte Com, short Action, int Data, IntPtr pFileData);

        [UnmanagedFunctionPointer(CallingConvention.StdCall)]
        public delegate int PCONNECTINFOPROC(byte Com, short Action, int Data, IntPtr pNotUsed);

        [UnmanagedFunctionPointer(CallingConvention.StdCall)]
        public delegate int PPLUGINFOPROC(int dwEventCode, IntPtr pszName, int Data);

        [UnmanagedFunctionPointer(CallingConvention.StdCall)]
        public delegate int PTERMPROC(byte Com, byte Action, short wParam, IntPtr pParam);

        [StructLayout(LayoutKind.Sequential, Pack = 1)]
        public struct TSCRPOS
        {
            public short X;
            public short Y;
        }
        [StructLayout(LayoutKind.Sequential, Pack = 1)]
        public struct TFDATE
        {
            public short Year;
            public short Month;
            public short Day;
            public short Hour;
            public short Min;
            public short Sec;
        }

        [StructLayout(LayoutKind.Sequential, Pack = 1)]
        public struct TFEXTDATA
        {
            public int dwZMFileOptions;
            public int dwRes1;
            public int dwRes2;
        }

        [StructLayout(LayoutKind.Sequential, Pack = 1)]
        public struct TFDATA
        {
            public int Protocol;
            [MarshalAs(UnmanagedType.ByValArray, SizeConst = 260)]
            public byte[] FileName;
            public int FileSize;
            public TFDATE FileDate;
            public int ProtFlags;
            public int Flags2;
            public TFEXTDATA ExtData;
        }

        [StructLayout(LayoutKind.Sequential, Pack = 1)]
        public struct TRS232PARAM
        {
            public short wFlags;
            public byte ComType;
            public int BaudRate;
            public byte Parity;
            public byte DataBits;
            public byte StopBits;
        }

        [StructLayout(LayoutKind.Sequential, Pack = 1)]
        public struct TSOCKETPARAMS
        {
            public short wFlags;
            public byte ComType;
            [MarshalAs(UnmanagedType.ByValArray, SizeConst = 64)]
            public byte[] szIP;
            public short wPort;
            public byte MaxServerConnections;
            public int dwFlagsEx;
            public int dwConnectTime;
            public int dwRes1;
        }

        [StructLayout(LayoutKind.Sequential, Pack = 1)]
        public struct TCAPIPARAMS
        {
            public short wFlags;
            public byte ComType;
            public int dwController;
            public short wCIP_Value;
            public int dwCIP_Mask;
            [MarshalAs(UnmanagedType.ByValArray, SizeConst = 20)]
            public byte[] szOwnExtension;
        }

        [StructLayout(LayoutKind.Sequential, Pack = 1)]
        public struct TEVENTDATA
        {
            public int dwXThreshold;
        }

        [StructLayout(LayoutKind.Sequential, Pack = 1)]
        public struct TCOMPRESENTDATAEX
        {
            public int dwFlags;
        }

        [StructLayout(LayoutKind.Sequential, Pack = 1)]
        public struct TSOCKETINFO
        {
            public IntPtr hCom;
            [MarshalAs(UnmanagedType.ByValArray, SizeConst = 64)]
            public byte[] szIP;
            public short wPort;
        }

        [StructLayout(LayoutKind.Sequential, Pack = 1)]
        public struct TCAPIINFO
        {
            [MarshalAs(UnmanagedType.ByValArray, SizeConst = 20)]
            public byte[] szCalled;
            [MarshalAs(UnmanagedType.ByValArray, SizeConst = 20)]
            public byte[] szCalling;
        }

        [StructLayout(LayoutKind.Sequential, Pack = 1)]
        public struct TRS232INFO
        {
            public int BaudRate;
            public byte Parity;
            public byte DataBits;
            public byte StopBits;
        }

        [StructLayout(LayoutKind.Sequential, Pack = 1)]
        public struct QUEUEDATA
        {
            public int dwFlags;
            public int dwAt;
            public long TotalFileSize;
            public XFDATA XData;
            public int dwRes1;
        }

        [StructLayout(LayoutKind.Sequential, Pack = 1)]
        public struct TANSIDATA
        {
            public int dwFlags;
        }

        [StructLayout(LayoutKind.Sequential, Pack = 1)]
        public struct TTTYDATA
        {
            public int dwFlags;
        }

        /// <summary>The system parameters of an AS511 controller; the callers only pass it on.</summary>
        [StructLayout(LayoutKind.Sequential, Pack = 1)]
        public struct TSYSPAR
        {
            [MarshalAs(UnmanagedType.ByValArray, SizeConst = 44)]
            public byte[] Data;
        }

        /// <summary>The system parameters of an LSV2 controller; the callers only pass it on.</summary>
        [StructLayout(LayoutKind.Sequential, Pack = 1)]
        public struct _THNSYSPARS
        {
            [MarshalAs(UnmanagedType.ByValArray, SizeConst = 256)]
            public byte[] Data;
        }

        public enum HNMemParamId { }
        public enum RunInfoRequestType { }

        public enum TTERMTYPE { TT_VT52, TT_ANSI }

        public enum TVT52ACTION
        {
            cfVT52USER,
            cfVT52GOTOXY,
            cfVT52GETXY,
            cfVT52CHECKXY,
            cfVT52CLEAREOL,
            cfVT52CLEAREOS
        }

        public enum TANSIACTION
        {
            cfANSIUSER,
            cfANSIGOTOXY,
            cfANSIGETXY,
            cfANSICHECKXY,
            cfANSICLEARSCR,
            cfANSICLEAREOL,
            cfANSIINSCHAR,
            cfANSIDELCHAR,
            cfANSIINSLINE,
            cfANSIDELLINE,
            cfSCROLLUP,
            cfSCROLLDOWN
        }

        public enum TANSITERMCMD { }
        public enum TTTYTERMCMD { }

        public enum PRQD_Flags
        {
            PRQD_GET_FILE_INFO = 1,
            PRQD_QUEUE_CLEAR = 2,
            PRQD_TRIGGER_STOP = 4
        }

        public enum PRQD_Actions
        {
            PRQD_AT_CURRENT = 0
        }

        /// <summary>Config flags of ComGetSetConfig: read the link type, set the link type.</summary>
        public const short SCOMGCS_COMMTYPE = 0x0001;
        public const short SCOMGCS_SETCOMTYPE = 0x0100;

        /// <summary>The S7 (ISO on TCP) session layer of the library.</summary>
        public class S7ISOonTCP
        {
            [DllImport(@"PROTOCOL.DLL", EntryPoint = "RS_S7Ready", CallingConvention = CallingConvention.StdCall, ExactSpelling = true)]
            public static extern byte RS_S7Ready(int Com);

            [DllImport(@"PROTOCOL.DLL", EntryPoint = "RS_S7OpenSession", CallingConvention = CallingConvention.StdCall, ExactSpelling = true)]
            public static extern int RS_S7OpenSession(int Com);

            [DllImport(@"PROTOCOL.DLL", EntryPoint = "RS_S7CloseSession", CallingConvention = CallingConvention.StdCall, ExactSpelling = true)]
            public static extern int RS_S7CloseSession(int Com);

            [DllImport(@"PROTOCOL.DLL", EntryPoint = "RS_S7GetSetConfig", CallingConvention = CallingConvention.StdCall, ExactSpelling = true)]
            public static extern int RS_S7GetSetConfig(int Com, byte[] pszConfig);
        }
    }

    /// <summary>The window messages the event classes watch.</summary>
    public static class WindowEvents
    {
        public const int WM_DESTROY = 0x0002;
    }

    public partial class EventOnComm
    {
        /// <summary>Takes this port's handler out of the callback table (the reverse of ReConnectEvent).</summary>
        public void DisConnectEvent()
        {
            lock (csOnComm)
            {
                if (m_UserEventProc != IntPtr.Zero)
                {
                    SuperCom.ComGetSetEventProc(m_CommId, cbPrevUserEventProc);
                    stEvArray[m_CommId] = null;
                    m_UserEventProc = IntPtr.Zero;
                    stUseCount--;
                }
            }
        }
    }

    public partial class EventOnFile
    {
        /// <summary>Takes this port's handler out of the callback table (the reverse of ReConnectEvent).</summary>
        public void DisConnectEvent()
        {
            lock (csOnFile)
            {
                if (m_UserEventProc != IntPtr.Zero)
                {
                    stEvArray[m_CommId] = null;
                    m_UserEventProc = IntPtr.Zero;
                    stUseCount--;
                }
            }
        }
    }

    public partial class EventOnConnect
    {
        /// <summary>Takes this port's handler out of the callback table (the reverse of ReConnectEvent).</summary>
        public void DisConnectEvent()
        {
            lock (csOnConnect)
            {
                if (m_UserEventProc != IntPtr.Zero)
                {
                    stEvArray[m_CommId] = null;
                    m_UserEventProc = IntPtr.Zero;
                    stUseCount--;
                }
            }
        }
    }

    public partial class EventOnPlug
    {
        /// <summary>Takes this port's handler out of the callback table (the reverse of ReConnectEvent).</summary>
        public void DisConnectEvent()
        {
            lock (csOnPlug)
            {
                if (m_UserEventProc != IntPtr.Zero)
                {
                    stm_OnEvent -= m_eventHandler;
                    m_UserEventProc = IntPtr.Zero;
                }
            }
        }
    }

    public partial class EventOnTerminal
    {
        /// <summary>Takes this port's handler out of the callback table (the reverse of ReConnectEvent).</summary>
        public void DisConnectEvent()
        {
            lock (csOnTerminal)
            {
                if (m_UserEventProc != IntPtr.Zero)
                {
                    stEvArray[m_CommId] = null;
                    m_UserEventProc = IntPtr.Zero;
                    stUseCount--;
                }
            }
        }
    }
}
