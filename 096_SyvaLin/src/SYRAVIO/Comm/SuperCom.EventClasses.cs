/*
 * Bridges native SuperCom callbacks into .NET events and defines the argument objects those events
 * carry. For comm, file, connect and terminal callbacks, each Event class keeps a static delegate
 * table indexed by channel number and registers one shared static callback through
 * SuperCom.GetCallBackPtr. That callback takes the channel's handler chain under a class-wide
 * lock, wraps the native arguments in an EventArgs object and returns the handler's RetCode to
 * native code. Plugin events use one static event instead of a table, and data-packet events are
 * raised from managed code through CallUserDataPacketProc. File and terminal arguments copy native
 * structures in, and edited copies are written back after the handler returns.
 */
using System;
using System.Windows.Forms;
using System.Runtime.InteropServices;
using SYRAVIO.Comm;

	
namespace SYRAVIO.Comm {
        public partial class SuperCom
        {
            #region AutoRedialParameters
            /// <summary>
            /// Pack = 1 removes padding and Sequential keeps declaration order, so each field sits
            /// at the byte offset a byte-packed native record expects.
            /// </summary>
            [StructLayout(LayoutKind.Sequential, Pack = 1)]
            public struct TVT52DATA
            {
                public IntPtr VT52Proc;    // pointer to send a VT52 function code to terminal 
                /// <summary>
                /// Marshalled inline as exactly 20 bytes inside the structure rather than as a
                /// pointer to a separate buffer.
                /// </summary>
                [MarshalAs(UnmanagedType.ByValArray, SizeConst = 20)]
                public Byte[] Msg;
                public Byte ScanState;
            }

            /// <summary>
            /// Values count up from tcVT52NONE = 0 in declaration order, so tcVT52CURSORUP is 1,
            /// tcVT52CLEARSCR is 7 and tcVT52SHIFT_F4 is 13; inserting a member shifts every later
            /// code.
            /// </summary>
            public enum TVT52TERMCMD : int
            {
                // function codes sent to the termial
                tcVT52NONE = 0,
                tcVT52CURSORUP,
                tcVT52CURSORDOWN,
                tcVT52CURSORRIGHT,
                tcVT52CURSORLEFT,
                tcVT52CURSORHOME,
                tcVT52GOTOXY,
                tcVT52CLEARSCR,
                tcVT52CLEAREOL,
                tcVT52CLEAREOS,
                tcVT52SHIFT_F1,
                tcVT52SHIFT_F2,
                tcVT52SHIFT_F3,
                tcVT52SHIFT_F4
            }

            /// <summary>
            /// A C# struct without a StructLayout attribute still marshals sequentially; the IntPtr
            /// fields take 4 bytes in a 32-bit process and 8 in a 64-bit one, so the native size
            /// depends on process bitness.
            /// </summary>
            public struct XFDATA
            {
                public int Com;        // number of com channel to be used (1,2,...)
                public int nFunction;		// function Code 
                public int XProtocol;		// Xmodem,Ymodem,Zmodem etc.
                public int nErrorCode;     // will be filled by EasyComm
                public IntPtr InfoProc;		// Callback Proc      
                public IntPtr pFileName;		// Filename
                public long FileSize;		    // filesize
                public int dwRes1;
                public int dwRes2;
                public IntPtr pRes;
            }
        #endregion
        }
        
				
	//#############################################################################################		
	// Event Classes associated with SuperCom Events
  //	TCommEvents
  //
  //#############################################################################################
	public class OnCommEventArgs : System.EventArgs
  {
		#region
		//internal
		private int        m_CommId;
		private OnCommEventCode m_EventCode;
		private int        m_RetCode;
		private IntPtr     m_pData;

		public int ComId
		{
			get{return m_CommId;}
		}

		public OnCommEventCode EventCode
		{
			get{return m_EventCode;}
		}

    /// <summary>
    /// Passes the current code and the mask to SuperCom.ClearBits and stores the result, so anyone
    /// reading EventCode from this object afterwards sees the reduced set.
    /// </summary>
    public void ClearEventBits(int bits)
    {
        m_EventCode =(OnCommEventCode) SuperCom.ClearBits((int)m_EventCode,bits);
    }

    /// <summary>
    /// The handler writes its result here; stUserEventProc returns this value to the native caller
    /// once the handler has finished.
    /// </summary>
    public int RetCode{
			get{return m_RetCode;} 
			set{m_RetCode = value;}
		}

		public OnCommEventArgs (int Com, OnCommEventCode EventCode, IntPtr pData, int RetCode):base()
		{
			m_CommId    = Com;
		  m_EventCode = EventCode;
			m_pData     = pData;
      m_RetCode   = RetCode;
		}
		#endregion
	}

	//#############################################################################################		
	// Event Classes associated with SuperCom Events
  //	OnFileInfoProc()
  //
  //#############################################################################################
	public class OnFileEventArgs : System.EventArgs
  {
		#region variables
    
    private int        m_CommId;
    private Int16      m_Action;
    private int        m_Data;
    
    /// <summary>
    /// Managed copy of the native TFDATA; the setters below edit only this copy, and stUserFileProc
    /// writes it back over the native buffer after the handler returns.
    /// </summary>
    private SuperCom.TFDATA m_FileData;
    private int        m_RetCode;
    #endregion
		
		#region get/set properties
		public int ComId
		{
			get{return m_CommId;}
		}

    public Int16 Action
		{
			get{return m_Action;}
		}

    public int Data
		{
			get{return m_Data;}
		}                                                                                                    
             
    public SuperCom.TFDATA FileData
		{
			get{return m_FileData;}
		}

    /// <summary>
    /// m_FileData is a field, not a property result, so assigning to the nested ExtData member
    /// changes the stored copy rather than a temporary.
    /// </summary>
    public int ExtFileOptions
    {
			get{return m_FileData.ExtData.dwZMFileOptions;}
      set{m_FileData.ExtData.dwZMFileOptions = value;}
		}
    
    public int Protocol
		{
			get{return m_FileData.Protocol;}
		}

    public int ProtFlags
		{
			get{return m_FileData.ProtFlags;}
      set{m_FileData.ProtFlags = value;}
		}

    public int Flags2
		{
			get{return m_FileData.Flags2;}
      set{m_FileData.Flags2 = value;}
		}

    public DateTime FileDateTime
    {
      // Builds a DateTime from the six FileDate components; the DateTime constructor throws
      // ArgumentOutOfRangeException if any component is out of range, for instance a record with
      // Month or Day 0.
      get 
        { 
        return new DateTime(
          m_FileData.FileDate.Year,
          m_FileData.FileDate.Month,
          m_FileData.FileDate.Day,
          m_FileData.FileDate.Hour,
          m_FileData.FileDate.Min,
          m_FileData.FileDate.Sec);
          }
      // Each component is narrowed to Int16, which holds every value DateTime can produce (years
      // up to 9999); milliseconds are dropped, so 12:30:45.900 is stored as 12:30:45.
      set 
        {
        m_FileData.FileDate.Year  = (Int16) value.Year;
        m_FileData.FileDate.Month = (Int16) value.Month;
        m_FileData.FileDate.Day   = (Int16) value.Day;
        m_FileData.FileDate.Hour  = (Int16) value.Hour;
        m_FileData.FileDate.Min   = (Int16) value.Minute;
        m_FileData.FileDate.Sec   = (Int16) value.Second;
        }
    }
    
    /// <summary>
    /// The getter returns a copy of the struct, so changing a field of the returned value does not
    /// reach m_FileData; assign a whole TFDATE through the setter instead.
    /// </summary>
    public SuperCom.TFDATE FileDate
		{
			get{return m_FileData.FileDate;}
		  set{m_FileData.FileDate = value;}
    }

    public string  FileName
		{
			// Starts from an empty string and lets SuperCom.CopyByteArrayToString fill it from the
			// copy's FileName byte array.
			get
      {
        String s = "";
        SuperCom.CopyByteArrayToString(ref s,m_FileData.FileName);
        return s;        
      }

      // Writes into the copy's byte array by reference; the change reaches native memory only when
      // stUserFileProc marshals the copy back.
      set
      {
        SuperCom.CopyStringToByteArray(ref m_FileData.FileName,value);
      }

    }

    public int RetCode{
			get{return m_RetCode;} 
			set{m_RetCode = value;}
		}
    #endregion
		
		/// <summary>
		/// pFileData must point at a valid TFDATA block; PtrToStructure copies it at once, so later
		/// native changes to that block are not seen here.
		/// </summary>
		public OnFileEventArgs (int Com, Int16  Action, int Data, IntPtr pFileData, int RetCode):base()
		{
			m_CommId   = Com;
		    m_Action   = Action;
			m_Data     = Data;
			m_FileData = (SuperCom.TFDATA)Marshal.PtrToStructure(pFileData,typeof(SuperCom.TFDATA));
            m_RetCode  = RetCode;
		}
	}
	
	//#############################################################################################		
	// Event Classes associated with SuperCom Events
  // OnConnectInfoProc()
  //
  //#############################################################################################
	public class OnConnectEventArgs : System.EventArgs
  {
		#region variables
    private int        m_CommId;
    private Int16      m_Action;
    private int        m_Data;
    private int        m_RetCode;
    
    #endregion
		
		#region get/set properties
		public int ComId
		{
			get{return m_CommId;}
		}

    public Int16 Action
		{
			get{return m_Action;}
		}

    public int Data
		{
			get{return m_Data;}
		}                                                                                                    
             
    /// <summary>
    /// Starts with the value stUserConnectProc passes in, 1; whatever the handler leaves here
    /// becomes that callback's return value.
    /// </summary>
    public int RetCode{
			get{return m_RetCode;} 
			set{m_RetCode = value;}
		}
    #endregion
		
		public OnConnectEventArgs (int Com, Int16  Action, int Data, int RetCode):base()
		{
			m_CommId   = Com;
      m_Action   = Action;
			m_Data     = Data;
      m_RetCode  = RetCode;
		}
	}

  //#############################################################################################		
	// Event Classes associated with SuperCom Events
  // OnDataPacketProc()
  //
  //#############################################################################################
	public class OnDataPacketEventArgs:System.EventArgs
  {
		#region variables
    private int              m_CommId;
    private OnDataPacketEventCode m_Action;
    private int              m_RetCode;
    private Byte[]           m_RxData;
    #endregion

		#region get/set properties
		public int ComId                                                           
		{
			get{return m_CommId;}
		}

    public OnDataPacketEventCode Action
		{
			get{return m_Action;}
		}

    public int RetCode{
			get{return m_RetCode;} 
			set{m_RetCode = value;}
		}
                                   
    public Byte[] RxData{
			get{return m_RxData;} 
		}  
		#endregion

		/// <summary>
		/// Copies the first DataCount bytes into a new array of exactly that length, so RxData
		/// stays valid after the caller reuses its buffer; DataCount 0 gives an empty array, and a
		/// DataCount above DataBuffer.Length throws IndexOutOfRangeException.
		/// </summary>
		public OnDataPacketEventArgs (
            int Com, 
            OnDataPacketEventCode Action,
            Byte[] DataBuffer,
            int DataCount
            )
            :base()
		{
			m_CommId = Com;
			// CallUserDataPacketProc returns this 0 unless a handler changes it.
			m_RetCode= 0;
      m_Action = Action;
            m_RxData = new Byte[DataCount];

            for (int i=0;i<DataCount;i++)
            {
                m_RxData[i] =DataBuffer[i];
            } 
		}
	}
	
	//#############################################################################################		
	// Event Classes associated with SuperCom Events
  // OnPluginInfoProc()
  //
  //#############################################################################################
	public class OnPlugEventArgs:System.EventArgs
  {
		#region variables
    private OnPlugEventCode    m_EventCode;
    private string         m_Name;
    private int            m_Data;
    private int            m_RetCode;
    #endregion

    #region get/set properties
    
    public OnPlugEventCode EventCode
		{
			get{return m_EventCode;}
		}

    public string Name
		{
			get{return m_Name;}
		}

    public int Data
		{
			get{return m_Data;}
		}                                                                                                    
             
    public int RetCode{
			get{return m_RetCode;} 
			set{m_RetCode = value;}
		}
    #endregion

    public OnPlugEventArgs (            
            OnPlugEventCode    EventCode,
            IntPtr             pszName,
            int                Data
            )
            :base()
		{			
      m_RetCode  = 0;
      m_EventCode= EventCode;
			m_Data     = Data;
      
      // PtrToStringAnsi copies the zero-terminated ANSI text into a managed string during
      // construction; a zero pointer gives a null Name.
      m_Name     = Marshal.PtrToStringAnsi(pszName);
		}
	}
	
	//#############################################################################################		
	// Event Classes associated with SuperCom Events
  // OnTerminalInfoProc()
  //
  //#############################################################################################
	public class OnTerminalEventArgs:System.EventArgs
  {
		#region variables
    private int        m_CommId;
    private int        m_EventCode;
    private int        m_RetCode;
    private short      m_wParam;
    /// <summary>
    /// Works as a flag: 0 until ScrPos is read or assigned, then 1;
    /// ReturnStructureDataBackToSuperCom writes back only when it is 1.
    /// </summary>
    private short      m_ScrPosCnt;
    private SuperCom.TSCRPOS m_ScrPos;
    private Byte[]     m_Msg;
    #endregion

		#region get/set properties
		public int ComId                                                           
		{
			get{return m_CommId;}
		}

    public int EventCode
		{
			get{return m_EventCode;}
		}

    public int RetCode{
        get{return m_RetCode;} 
        set{m_RetCode = value;}
    }
                                   
    /// <summary>
    /// The first read loads a TSCRPOS from pParam and caches it; later reads return the cached
    /// value, including one assigned through the setter.
    /// </summary>
    public SuperCom.TSCRPOS ScrPos{
        get
        {
            if (m_ScrPosCnt==0)
            {
                // With a zero pointer there is nothing to read, so the cached position is filled
                // in directly instead.
                if (m_pParam!=IntPtr.Zero)
                {
                    m_ScrPos = (SuperCom.TSCRPOS)Marshal.PtrToStructure(m_pParam,typeof(SuperCom.TSCRPOS));
                }
                else
                {
                    m_ScrPos.X = 1;
                    m_ScrPos.X = 1;
                }
            }
            // Marks the position as touched even when it is only read, so the callback copies it
            // back to pParam afterwards.
            m_ScrPosCnt = 1;
            return m_ScrPos;
        }
        set
        {
            // Assigning also marks it touched; the new value reaches native memory only through
            // ReturnStructureDataBackToSuperCom.
            m_ScrPos   = value;
            m_ScrPosCnt = 1;
        }
    }
                                   
    /// <summary>
    /// The first read takes pParam as a zero-terminated UTF-16 string, converts it with
    /// SuperCom.StringToByteArray and caches the bytes; ScrPos reads the same pointer as a TSCRPOS,
    /// so only the reading that fits the data behind pParam is meaningful.
    /// </summary>
    public Byte[] Msg{
        get
        {
            if (m_Msg==null)
            {
                m_Msg = SuperCom.StringToByteArray(Marshal.PtrToStringUni(m_pParam));
            }
            return m_Msg;
        }
    }     

		public short wParam{ get{ return m_wParam; } }  
		public IntPtr pParam{ get{ return m_pParam; } }  
		#endregion

		/// <summary>
		/// Native pointer handed to the callback; this object reads and writes through it but never
		/// frees it.
		/// </summary>
		private IntPtr m_pParam = IntPtr.Zero;
		// send result of processing back to SuperCom
		public void ReturnStructureDataBackToSuperCom() 
		{
			// Copies the cached position over the native TSCRPOS only when pParam is non-zero and
			// ScrPos was read or set; with fDeleteOld false, nothing already at pParam is released
			// first.
			if (m_pParam!=IntPtr.Zero && (m_ScrPosCnt==1))
			{
				SuperCom.TSCRPOS SptrScrPos	= (SuperCom.TSCRPOS)Marshal.PtrToStructure(m_pParam,typeof(SuperCom.TSCRPOS));
				Marshal.StructureToPtr(m_ScrPos,m_pParam,false);
			}
		}

		public OnTerminalEventArgs (int Com, int Action, short wParam, IntPtr pParam):base()
		{
			m_CommId   = Com;
			m_RetCode  = 0;
			m_EventCode=Action;
			m_wParam = wParam;
			m_pParam = pParam;
		}
	}

	public class EventHelper
	{
		/// <summary>
		/// Index for GetWindowLong and SetWindowLong that selects the window procedure address.
		/// </summary>
		private const int GWL_WNDPROC = -4;
		/// <summary>
		/// Static and shared: only the first window handed to any EventHelper is subclassed, and
		/// its original procedure is kept here for forwarding and restoring.
		/// </summary>
		private static IntPtr stm_SuperComWndProc;
		/// <summary>
		/// Held in a static field so the delegate passed to SetWindowLong is not garbage-collected
		/// while the window still calls its native thunk.
		/// </summary>
		private static WNDPROC stm_SubWndProc;
		private static IntPtr stm_hWindowHandle;

		public delegate int WNDPROC(IntPtr hwnd, int msg, int wParam, int lParam);

		#region Unmanagend API Funcions
		[DllImport("user32", CallingConvention=CallingConvention.StdCall)]
		private static extern int GetWindowLong(IntPtr hwnd, int nIndex);
		[DllImport("user32", CallingConvention=CallingConvention.StdCall)]
		private static extern int SetWindowLong(IntPtr hwnd, int nIndex, IntPtr dwNewLong);
		[DllImport("user32", CallingConvention=CallingConvention.StdCall)]
		private static extern int SetWindowLong(IntPtr hwnd, int nIndex, WNDPROC pWndProc);
		/// <summary>
		/// Same user32 export as GetWindowLongW, declared to return a delegate so the installed
		/// procedure can be compared with stm_SubWndProc.
		/// </summary>
		[DllImport("user32", EntryPoint="GetWindowLongW", ExactSpelling=true, CallingConvention=CallingConvention.StdCall)]
		private static extern WNDPROC GetWindowProc(IntPtr hwnd, int nIndex);
		[DllImport("user32", CallingConvention=CallingConvention.StdCall)]
		private static extern int CallWindowProc(IntPtr WndProc, IntPtr hwnd, int msg, int wParam, int lParam);
		#endregion

		/// <summary>
		/// Only the first call with a non-zero handle, while none is stored, installs the subclass;
		/// later instances change nothing.
		/// </summary>
		public EventHelper(IntPtr hWindowHandle)
		{
			// set the event proc if it was not already done
			if (stm_hWindowHandle==IntPtr.Zero && hWindowHandle!=IntPtr.Zero)
			{
				stm_hWindowHandle = hWindowHandle;
				// Read before SetWindowLong replaces it, so every message can still be forwarded
				// to the original procedure.
				stm_SuperComWndProc = (IntPtr)GetWindowLong(hWindowHandle,GWL_WNDPROC);
				stm_SubWndProc = new WNDPROC(SubWindowProc);
				SetWindowLong(hWindowHandle,GWL_WNDPROC,stm_SubWndProc);
			}
		}

		/// <summary>
		/// Forwards a message to the saved procedure through CallWindowProc and returns its result;
		/// if nothing was saved it returns 0 and forwards nothing.
		/// </summary>
		private static int CallSuperComWndProc(int msg, int wParam, int lParam)
		{
			int ret = 0;
			if (stm_SuperComWndProc!=IntPtr.Zero) ret = CallWindowProc(stm_SuperComWndProc,stm_hWindowHandle,msg,wParam,lParam);
			return ret;
		}

		/// <summary>
		/// Forwards every message, WM_DESTROY included, to the saved procedure; on WM_DESTROY it
		/// first puts that procedure back, but only if the window still points at this subclass, so
		/// a procedure installed later over it is not replaced.
		/// </summary>
		protected static int SubWindowProc(IntPtr hwnd, int msg, int wParam, int lParam)
		{
			if (msg==WindowEvents.WM_DESTROY)
			{
				if (stm_SubWndProc!=null && stm_SubWndProc==GetWindowProc(stm_hWindowHandle,GWL_WNDPROC))
				{
					SetWindowLong(stm_hWindowHandle,GWL_WNDPROC,stm_SuperComWndProc);
					// Cleared so the finalizer's comparison fails and the restore is not repeated
					// after the window is gone.
					stm_SubWndProc = null;
				}
			}
			return CallSuperComWndProc(msg,wParam,lParam);
		}

		/// <summary>
		/// Restores the original procedure if the subclass is still installed; unlike
		/// SubWindowProc, it leaves stm_SubWndProc set.
		/// </summary>
		~EventHelper() 
		{
			if (stm_SubWndProc!=null && stm_SubWndProc==GetWindowProc(stm_hWindowHandle,GWL_WNDPROC))
			{
				SetWindowLong(stm_hWindowHandle,GWL_WNDPROC,stm_SuperComWndProc);
			}
		}
	}


	public partial class EventOnComm
	{
    private int                     m_CommId;
    private IntPtr                  m_UserEventProc;
    /// <summary>
    /// Stores the procedure ComGetSetEventProc returned when this instance installed its own
    /// callback pointer.
    /// </summary>
    private SuperCom.PUSEREVENTPROC cbPrevUserEventProc;
		
		#region events                                                      
  	public delegate void OnCommEvent(OnCommEventArgs e);
  	/// <summary>
  	/// Per-instance chain; every change is mirrored into stEvArray[m_CommId], which the static
  	/// callback reads.
  	/// </summary>
  	private event OnCommEvent m_eventHandler;
		public event OnCommEvent OnComm		
		{
			// Adds only after ReConnectEvent has filled this channel's slot; otherwise the handler
			// is silently dropped. Example: an instance built with handler A, then OnComm += B,
			// leaves both m_eventHandler and the slot holding A+B.
			add	
			{
				lock (csOnComm)
				{
					if (stEvArray[m_CommId]!=null)
					{
						m_eventHandler += value;
				    stEvArray[m_CommId] = m_eventHandler;
					}
				} //lock
			}
			// Removal is mirrored into the slot; removing the last handler leaves the slot null,
			// so stUserEventProc stops dispatching for the channel and later adds through OnComm
			// are ignored while the slot stays null.
			remove	
			{
				lock (csOnComm)
				{
					if (stEvArray[m_CommId]!=null && m_eventHandler!=null)
					{		
						m_eventHandler -= value;
						stEvArray[m_CommId] = m_eventHandler;
					}
				} //lock
			}
		}
		#endregion 

		#region Static Event related Variables
		/// <summary>
		/// Guards the static table, counter and shared callback used by every EventOnComm instance.
		/// </summary>
		private static Object csOnComm = new Object();
		private static IntPtr stm_wndHandle=IntPtr.Zero;
    private static SuperCom.PUSEREVENTPROC stcbUserEventProc = null;
    private static IntPtr stintUserEventProc = IntPtr.Zero;
	  private static int stUseCount = 0; 
	  /// <summary>
	  /// One handler chain per channel number, shared by all instances; a second instance for the
	  /// same channel overwrites the first one's slot.
	  /// </summary>
	  private static OnCommEvent[] stEvArray = null;	
		#endregion

	  /// <summary>
	  /// Creates the table on first use and keeps the first window handle any instance supplies;
	  /// ReConnectEvent takes csOnComm again on the same thread, which does not block because C#
	  /// locks are reentrant.
	  /// </summary>
	  public EventOnComm(int Com, IntPtr hWindowHandle, OnCommEvent eventHandler)
	  {
			m_CommId = Com;

			lock (csOnComm)
		{
			// create class event array if not already done
				if (stEvArray==null)
				{
          stEvArray=new OnCommEvent[255];
          for (int i=0;i<255;i++) stEvArray[i] = null;			      
				}
			// assign window handle if not already done
				if (stm_wndHandle==IntPtr.Zero) stm_wndHandle = hWindowHandle;
				
				Subscribe(eventHandler);
			}//lock
		}

		~EventOnComm()
	  {
        UnSubscribe();			
		}		

    private void Subscribe(OnCommEvent eventHandler)
    {
		m_eventHandler = eventHandler;
        ReConnectEvent();			    
    }    
                                                        
		/// <summary>
		/// DisConnectEvent runs while m_eventHandler still holds the handler; the handler is
		/// cleared only afterwards.
		/// </summary>
		private void UnSubscribe()
		{
			DisConnectEvent();
			m_eventHandler = null;
		}

		/// <summary>
		/// Connects only when a handler is set, SuperCom.ComValid returns 1 for the channel and
		/// this instance has no callback pointer yet, so once connected, repeated calls do nothing;
		/// the static delegate and its function pointer are created once and shared by every
		/// channel.
		/// </summary>
		public void ReConnectEvent()
		{
			lock (csOnComm)
			{
				if (m_eventHandler!=null)
				{
					if ((SuperCom.ComValid(m_CommId)==1) && (m_UserEventProc==IntPtr.Zero))
					{	
					stUseCount++;
							// crate the static class event unmanaged code wrapper here if not already done
							if (stcbUserEventProc == null)
					  {
                // Kept in a static field so the delegate behind stintUserEventProc stays reachable
                // as long as native code may call that pointer.
                stcbUserEventProc = new SuperCom.PUSEREVENTPROC(stUserEventProc);
							stintUserEventProc = Marshal.GetFunctionPointerForDelegate(stcbUserEventProc);
					  }
							// A non-zero result marks this instance as connected for later
							// ReConnectEvent calls.
							m_UserEventProc = SuperCom.GetCallBackPtr(m_CommId, 1,stm_wndHandle,stintUserEventProc);
							stEvArray[m_CommId] = m_eventHandler;
					// Installs the callback pointer for the channel and keeps the procedure
					// returned in cbPrevUserEventProc.
					cbPrevUserEventProc = SuperCom.ComGetSetEventProc(m_CommId,m_UserEventProc);
				    }
             
				}
			} //lock
		}

		public IntPtr UserEventProc{ get{ IntPtr ptr; lock (csOnComm) { ptr = m_UserEventProc; } return ptr; } }
		/// <summary>
		/// Shared by all channels: it takes the channel's chain from stEvArray under the lock, then
		/// invokes it outside the lock, so a slow handler does not block subscription changes on
		/// other threads.
		/// </summary>
		private static int stUserEventProc(byte Com, int SComEvents)
		{			
			int RetCode = 0;                            
			OnCommEvent eventProc;
			lock(csOnComm)
			{
				eventProc = stEvArray[Com];
			}
			if (eventProc!=null)
			{
				// If SComEvents contains every bit of SC64_RxPacketByBufferFull, ev_RXPACKET is
				// ORed in, so handlers that test only ev_RXPACKET also see packets completed by a
				// full buffer.
				if (((int)SComEvents&(int)OnCommEventCode.SC64_RxPacketByBufferFull)==(int)OnCommEventCode.SC64_RxPacketByBufferFull)			
				{
                    SComEvents |= (int) OnCommEventCode.ev_RXPACKET; 
				}	
				
				OnCommEventArgs e = new OnCommEventArgs(Com,(OnCommEventCode)SComEvents,IntPtr.Zero,RetCode);
				// An event code of 0 is not dispatched, and the default RetCode 0 is returned.
				if (e.EventCode!=0) eventProc(e);
				RetCode = e.RetCode;
			}
			return RetCode;
		}	  
	}	

	/*#############################################################################*/	
	// Manage OnFile Events
	public partial class EventOnFile
	{        
	    private int                m_CommId;
        private IntPtr             m_UserEventProc;
	    
		#region events                                                      
  	public delegate void OnFileEvent(OnFileEventArgs e);
  	private event OnFileEvent m_eventHandler;
		public event OnFileEvent OnFile		
		{
			add	
			{
				lock (csOnFile)
				{
					if (stEvArray[m_CommId]!=null)
					{
						m_eventHandler += value;						  
				    stEvArray[m_CommId] = m_eventHandler;
				}
			} //lock
			}
			remove	
			{
				lock (csOnFile)
				{
					if (stEvArray[m_CommId]!=null && m_eventHandler!=null)
					{		
						m_eventHandler -= value;
						stEvArray[m_CommId] = m_eventHandler;
					}
				} //lock
			}
		}
		#endregion 

		#region Static Event related Variables
		private static Object csOnFile = new Object();
		private static IntPtr stm_wndHandle=IntPtr.Zero;
        private static SuperCom.PFILEINFOPROCPTR stcbUserEventProc = null;
        private static IntPtr stintUserEventProc = IntPtr.Zero;
	  private static int stUseCount = 0; 
	  private static OnFileEvent[] stEvArray = null;
		#endregion

	  public EventOnFile(int Com, IntPtr hWindowHandle, OnFileEvent eventHandler)
	  {
			m_CommId = Com;

			lock (csOnFile)
		  {
			 // create class event array if not already done
				if (stEvArray==null)
				{
					stEvArray=new OnFileEvent[255];
			    for (int i=0;i<255;i++) stEvArray[i] = null;
				}

				// assign window handle if not already done
				if (stm_wndHandle==IntPtr.Zero) stm_wndHandle = hWindowHandle;
				
				Subscribe(eventHandler);
			}//lock
		}

		~EventOnFile()
	    {
        UnSubscribe();			
		}		
																    
    private void Subscribe(OnFileEvent eventHandler)
    {
      	m_eventHandler = eventHandler;                       
        ReConnectEvent();			    
    }    
                                                                             
		private void UnSubscribe()
		{
			DisConnectEvent();
			m_eventHandler = null;
		}

        /// <summary>
        /// Unlike EventOnComm, the slot is refreshed from m_eventHandler on every call while the
        /// channel is valid, even after the callback pointer exists, so calling again restores a
        /// slot that another instance overwrote.
        /// </summary>
        public void ReConnectEvent()
		{
			lock (csOnFile)
			{
				if (m_eventHandler!=null)
				{
					if (SuperCom.ComValid(m_CommId)==1)
					{	
						if (m_UserEventProc==IntPtr.Zero)
						{		
			            stUseCount++;                       
						// crate the static class event unmanaged code wrapper here if not already done
						if (stcbUserEventProc == null)
					    {
                            stcbUserEventProc = new SuperCom.PFILEINFOPROCPTR(stUserFileProc);
                            stintUserEventProc = Marshal.GetFunctionPointerForDelegate(stcbUserEventProc);
					    }			                                       
				        m_UserEventProc = SuperCom.GetCallBackPtr(m_CommId, 4,stm_wndHandle,stintUserEventProc);
						} // if (m_UserEventProc==IntPtr.Zero)
								stEvArray[m_CommId] = m_eventHandler;				        
					} // if (SuperCom.ComValid(m_CommId)==1)		
				} // if (m_eventHandler!=null)
			} //lock
		}

		public IntPtr UserEventProc{ get{ IntPtr ptr; lock (csOnFile) { ptr = m_UserEventProc; } return ptr; } }
		/// <summary>
		/// Returns 1 when no handler is registered for the channel; otherwise it returns the
		/// handler's RetCode after writing the possibly edited file data back over pFileData.
		/// </summary>
		private static int stUserFileProc(byte Com, Int16 Action, int Data, IntPtr pFileData)
		{			
			int RetCode= 1;
			OnFileEvent eventProc;
			lock(csOnFile)
			{
				eventProc = stEvArray[Com];
			}
			if (eventProc!=null)
			{
				OnFileEventArgs e = new OnFileEventArgs(Com,Action,Data,pFileData,RetCode);
				eventProc(e);
				// send return result back to SuperCom
				Marshal.StructureToPtr(e.FileData,pFileData,true);
				RetCode = e.RetCode;
				
			}
			return RetCode;
		}	  
	}
	
	/*#############################################################################*/	
	// Manage OnConnect Events
	public partial class EventOnConnect
	{        
		private static IntPtr    stm_wndHandle;
        private static SuperCom.PCONNECTINFOPROC stcbUserEventProc;
		private static IntPtr    stintUserEventProc;
    
		#region   Class instance variables		
		private int              m_CommId;
		private IntPtr           m_UserEventProc;
		#endregion

		#region events                                                      
  	    public delegate void OnConnectEvent(OnConnectEventArgs e);
  	    private event OnConnectEvent m_eventHandler;
		public event OnConnectEvent OnConnect		
		{
			add	
			{
				lock (csOnConnect)
				{
					if (stEvArray[m_CommId]!=null)
					{
						m_eventHandler += value;						  
				    stEvArray[m_CommId] = m_eventHandler;			    
				}
			} //lock
			}
			remove	
			{
				lock (csOnConnect)
				{
					if (stEvArray[m_CommId]!=null && m_eventHandler!=null)
					{		
						m_eventHandler -= value;
						stEvArray[m_CommId] = m_eventHandler;
					}
				} //lock
			}
		}
		#endregion 

		#region Static Event related Variables
		private static Object csOnConnect = new Object();
		private static int stUseCount = 0; 
		private static OnConnectEvent[] stEvArray = null;
		#endregion

	    public EventOnConnect(int Com, IntPtr hWindowHandle, OnConnectEvent eventHandler)
	    {
			m_CommId = Com;		                
			lock (csOnConnect)
		    {
			    if (stEvArray==null) // create class event array if not already done
				{
					stEvArray=new OnConnectEvent[255];
			        for (int i=0;i<255;i++) stEvArray[i] = null;
				}
				if (stm_wndHandle==IntPtr.Zero)
					stm_wndHandle = hWindowHandle;
				
    			Subscribe(eventHandler);
			}
		}

		~EventOnConnect()
		{
			UnSubscribe();			
		}		
																    
    private void Subscribe(OnConnectEvent eventHandler)
    {
			m_eventHandler = eventHandler;                       
			ReConnectEvent();			    
    }
														                        
		private void UnSubscribe()
		{
			DisConnectEvent();
			m_eventHandler = null;
		}

		/// <summary>
		/// Same connection rules as EventOnFile.ReConnectEvent: one callback pointer per instance,
		/// and the channel slot refreshed on each call while the channel is valid.
		/// </summary>
		public void ReConnectEvent()
		{
			lock (csOnConnect)
			{
				if (m_eventHandler!=null)
				{
					if (SuperCom.ComValid(m_CommId)==1)
					{	
						if (m_UserEventProc==IntPtr.Zero)
						{
				            stUseCount++;                       
						    // crate the static class event unmanaged code wrapper here if not already done
						    if (stcbUserEventProc == null)
					        {
                                stcbUserEventProc = new SuperCom.PCONNECTINFOPROC(stUserConnectProc);
                                stintUserEventProc = Marshal.GetFunctionPointerForDelegate(stcbUserEventProc);
					        }			                                       
							m_UserEventProc = SuperCom.GetCallBackPtr(m_CommId, 2,stm_wndHandle,stintUserEventProc);
						} //if (m_UserEventProc==IntPtr.Zero)
				        stEvArray[m_CommId] = m_eventHandler;				        
					} //if (SuperCom.ComValid(m_CommId)==1)
				} //if (m_eventHandler!=null)
			} //lock
		}

		public IntPtr UserEventProc{ get{ IntPtr ptr; lock (csOnConnect) { ptr = m_UserEventProc; } return ptr; } }
		/// <summary>
		/// Returns 1 when no handler is registered for the channel, otherwise the RetCode the
		/// handler leaves.
		/// </summary>
		private static int stUserConnectProc(byte Com, Int16 Action, int Data, IntPtr pNotUsed)
		{			
			int RetCode= 1;
			OnConnectEvent eventProc;
			lock(csOnConnect)
			{
				eventProc = stEvArray[Com];
			}
			if (eventProc!=null)
			{
				OnConnectEventArgs e = new OnConnectEventArgs(Com,Action,Data,RetCode);
				eventProc(e);
				RetCode = e.RetCode;
				
			}
			return RetCode;
		}	  
	}
	
	/*#############################################################################*/	
	// Manage OnDataPacket Events
	public class EventOnDataPacket
	{        
        private int CommId;

		#region events                                                      
  	    public delegate void OnDataPacketEvent(OnDataPacketEventArgs e);
  	    private event OnDataPacketEvent m_eventHandler;
		/// <summary>
		/// CallUserDataPacketProc raises m_OnEvent; m_eventHandler remembers the handler this
		/// instance subscribed so it can be removed again.
		/// </summary>
		private event OnDataPacketEvent m_OnEvent; 
		#endregion

	    /// <summary>
	    /// Runs only in managed code: no native callback is registered, and the channel number only
	    /// labels the event args.
	    /// </summary>
	    public EventOnDataPacket(int Com, IntPtr hWindow, OnDataPacketEvent eventHandler)
	    {
			CommId = Com;		
			Subscribe(eventHandler);
		}

		~EventOnDataPacket()
		{
			UnSubscribe();			
		}		
																    
        private void Subscribe(OnDataPacketEvent eventHandler)
        {
			m_eventHandler = eventHandler;                       
			ReConnectEvent();			    
        }

        /// <summary>
        /// Removes the remembered handler from m_OnEvent; a second call finds m_eventHandler null
        /// and does nothing.
        /// </summary>
        private void UnSubscribe()
		{
			// Remove subscription from events
			if (m_eventHandler!=null)
			{
				m_OnEvent -= m_eventHandler;
				m_eventHandler = null;
			}
		}

        public void ReConnectEvent()
		{
			// check if event has already been subscribed
			// if so, attempt resubscription
			if (m_eventHandler!=null)
			{
				// Any earlier copy is removed first, so calling ReConnectEvent again leaves the
				// handler subscribed once.
				m_OnEvent -= m_eventHandler;
				m_OnEvent += m_eventHandler;
			}
		}

        /// <summary>
        /// Returns 0 when no handler is subscribed; otherwise it runs the handlers on a fresh copy
        /// of the first DataCount bytes and returns their RetCode.
        /// </summary>
        public int CallUserDataPacketProc(
                OnDataPacketEventCode EventCode, 
                Byte[] DataBuffer, 
                int DataCount
                )
		{  
			int RetCode = 0;
			if (m_OnEvent!=null)
			{ 
                OnDataPacketEventArgs e = new OnDataPacketEventArgs(
                            CommId, 
                            EventCode, 
                            DataBuffer,
                            DataCount);
				m_OnEvent(e);
				RetCode = e.RetCode;
			}
			return RetCode;
		}
		
	}
	
	/*#############################################################################*/	
	// Manage OnPlugin Events
	public partial class EventOnPlug
	{	        
	    private static IntPtr stm_wndHandle;
        private static IntPtr stintUserEventProc;
        private static SuperCom.PPLUGINFOPROC stcbUserEventProc;       
    
		#region   Class instance variables		
		private int              m_CommId;
		private IntPtr           m_UserEventProc;
		#endregion		

		#region events                                                      
  	public delegate void OnPlugEvent(OnPlugEventArgs e);
		/// <summary>
		/// Static, so every instance's handler joins one chain and each plugin notification reaches
		/// all of them.
		/// </summary>
		private static event OnPlugEvent stm_OnEvent;
  	private event OnPlugEvent m_eventHandler;
		#endregion 

		#region Static Event related Variables
		private static Object csOnPlug = new Object();
		#endregion

	  public EventOnPlug(int Com, IntPtr hWindowHandle, OnPlugEvent eventHandler)
	  {
			lock (csOnPlug)
			{
				// Plugin callbacks are not tied to a channel; m_CommId is 255 whatever Com is
				// passed.
				m_CommId = 255;
				if (stm_wndHandle==IntPtr.Zero) stm_wndHandle = hWindowHandle;
				
				Subscribe(eventHandler);
			}//lock
		}

		~EventOnPlug()
	  {
        UnSubscribe();			
		}		
																    
    private void Subscribe(OnPlugEvent eventHandler)
    {
			// The nested lock taken again in ReConnectEvent does not block, since C# locks are
			// reentrant on the same thread.
			lock (csOnPlug)
			{
      	m_eventHandler = eventHandler;                       
        ReConnectEvent();			    
			}
    }    
                                                        
		private void UnSubscribe()
		{
			lock (csOnPlug)
			{
				DisConnectEvent();
				m_eventHandler = null;
			}
		}

		public void ReConnectEvent()
		{
			lock (csOnPlug)
			{
						// Guarded by m_UserEventProc, so once a non-zero callback pointer is
						// stored, later calls neither request a new pointer nor add the handler to
						// stm_OnEvent again.
						if (m_eventHandler!=null && m_UserEventProc==IntPtr.Zero)
						{	
						    // crate the static class event unmanaged code wrapper here if not already done
						    if (stcbUserEventProc == null)
					        {
                                stcbUserEventProc = new SuperCom.PPLUGINFOPROC(stUserPlugProc);
                                stintUserEventProc = Marshal.GetFunctionPointerForDelegate(stcbUserEventProc);
					        }			                                       
							m_UserEventProc = SuperCom.GetCallBackPtr(m_CommId, 64,stm_wndHandle,stintUserEventProc);

				      stm_OnEvent += m_eventHandler;
						}
			} //lock
		}
		
		public IntPtr UserEventProc{ get{ IntPtr ptr; lock (csOnPlug) { ptr = m_UserEventProc; } return ptr; } }
		/// <summary>
		/// Ignores channels: one args object is passed through the whole static chain, so the
		/// RetCode returned is whatever the last handler to set it left, or 0 when none is
		/// subscribed.
		/// </summary>
		private static int stUserPlugProc(int dwEventCode, IntPtr pszName, int Data)
		{			
			
			int RetCode= 0;
			if (stm_OnEvent!=null)
			{
				OnPlugEventArgs e = new OnPlugEventArgs((OnPlugEventCode)dwEventCode,
                                    pszName, Data);
				stm_OnEvent (e);
				RetCode = e.RetCode;
			}
			return RetCode;
		}	  
	}
	
	/*#############################################################################*/	
	// Manage OnTerminal Events
	public partial class EventOnTerminal
	{	
        private int                  m_CommId;
        private IntPtr               m_UserEventProc;
     	#region events                                                      
        public delegate void OnTerminalEvent(OnTerminalEventArgs e);
        private event OnTerminalEvent m_eventHandler;
        public event OnTerminalEvent OnTerminal		
		{
			add	
			{
				lock (csOnTerminal)
				{
					if (stEvArray[m_CommId]!=null)
					{
						m_eventHandler += value;						  
				    stEvArray[m_CommId] = m_eventHandler;
				}
            }//lock
            }
			remove	
			{
				lock (csOnTerminal)
				{
					if (stEvArray[m_CommId]!=null && m_eventHandler!=null)
					{		
						m_eventHandler -= value;
						stEvArray[m_CommId] = m_eventHandler;
					}
				} //lock
			}
		}
		#endregion 

		#region Static Event related Variables
		private static Object csOnTerminal = new Object();
		private static IntPtr stm_wndHandle=IntPtr.Zero;
        private static SuperCom.PTERMPROC stcbUserEventProc = null;
        private static IntPtr stintUserEventProc = IntPtr.Zero;
	    private static int stUseCount = 0; 
        private static OnTerminalEvent[] stEvArray = null;	
	    #endregion
		
		public EventOnTerminal(int Com, IntPtr hWindowHandle, OnTerminalEvent eventHandler)
	    {
			m_CommId = Com;
			lock (csOnTerminal)
		    {
				if (stEvArray==null) // create class event array if not already done
				{
		            stEvArray = new OnTerminalEvent[255];
			        for (int i=0;i<255;i++) stEvArray[i] = null;
				}
				if (stm_wndHandle==IntPtr.Zero) stm_wndHandle = hWindowHandle;				
				Subscribe(eventHandler);
			}//lock
		}

		~EventOnTerminal()
	    {
        UnSubscribe();			
		}		
								    
    private void Subscribe(OnTerminalEvent eventHandler)
    {
    	m_eventHandler = eventHandler;                       
        ReConnectEvent();			    
    }    
                                                        
		private void UnSubscribe()
		{
			DisConnectEvent();
			m_eventHandler = null;
		}

		/// <summary>
		/// Same connection rules as EventOnFile.ReConnectEvent: one callback pointer per instance,
		/// and the channel slot refreshed on each call while the channel is valid.
		/// </summary>
		public void ReConnectEvent()
		{
			lock (csOnTerminal)
			{
				if (m_eventHandler!=null)
				{
					if (SuperCom.ComValid(m_CommId)==1)
					{	
						if (m_UserEventProc==IntPtr.Zero)
						{	
				          stUseCount++;                       
				          // crate the static class event unmanaged code wrapper here if not already 
							// done
						  if (stcbUserEventProc == null)
					      {
                            stcbUserEventProc = new SuperCom.PTERMPROC(stUserTerminalProc);
                            stintUserEventProc = Marshal.GetFunctionPointerForDelegate(stcbUserEventProc);
					      }
							m_UserEventProc = SuperCom.GetCallBackPtr(
                                        m_CommId, 
                                        128,
                                        stm_wndHandle,
                                        stintUserEventProc);
						} //if (m_UserEventProc==IntPtr.Zero)
				        stEvArray[m_CommId] = m_eventHandler;
					} //if (SuperCom.ComValid(m_CommId)==1)
				} //if (m_eventHandler!=null)
			} //lock
		}
		public IntPtr UserEventProc{ get{ IntPtr ptr; lock (csOnTerminal) { ptr = m_UserEventProc; } return ptr; } }
        /// <summary>
        /// Returns 0 when no handler is set for the channel. Example: a handler that leaves RetCode
        /// 2 gets any touched ScrPos written back to pParam and 2 returned; a handler that sets -1
        /// skips the write-back, and the callback returns 0.
        /// </summary>
        private static int stUserTerminalProc(
                                    byte      Com, 
                                    byte      Action,
                                    Int16     wParam,
                                    IntPtr    pParam )
		{			
			int RetCode= 0;
			OnTerminalEvent eventProc;
			lock(csOnTerminal)
			{
				eventProc = stEvArray[Com];
			}
			if (eventProc!=null)
			{
                OnTerminalEventArgs e= new OnTerminalEventArgs(
                                        Com,
                                        Action,
                                        wParam,
                                        pParam);
				eventProc(e);
				// send result of processing back to SuperCom
				if (e.RetCode!=-1)
				{
			    e.ReturnStructureDataBackToSuperCom();
					RetCode = e.RetCode;
				}
			}
			return RetCode;
		}
	}
}
