/*
 * Sends files and device commands over a serial port with the SuperCom library's ZMODEM support,
 * waits for the device's reply file, and parses the device's directory listing so callers can
 * browse it. A transfer closes and reopens the port, queues a file and then polls
 * IsTransmissionStop, which reads static fields that the CMYSCOM event overrides update from
 * library events (byte counts, sizes, file name, state bits). The same poll forwards progress to
 * whichever callbacks are registered and turns a callback answer of 1 into a cancel request. The
 * command wrappers each build a CCommandFile, call transmitFileZModem and then drop it.
 * readFolderInfo fetches or reuses a listing file and fills a static entry list, which the
 * navigation methods filter by the current device path and walk with an index cursor.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using System.Runtime.InteropServices;

using System.IO;

using System.Diagnostics;
using SYRAVIO.Comm;
using SyvaLin.GeneralUtilities;
using SyvaLin.Utils;
using System.IO.Ports;
using System.Windows.Forms;

namespace SyvaLin.SerialCom
{
  public class CRJVCommSerial
  {
    /// <summary>
    /// Supplies strTempWorkingDir, used both as the library's download folder and as the folder in
    /// which command files are created.
    /// </summary>
    private CGlobalString m_GlobalString = null;
    /// <summary>
    /// BaudRate, DataBits and Parity are only combined into the library's settings string in
    /// initComPort, so changing them affects the port after the next initComPort call.
    /// </summary>
    private int m_BaudRate;
    private int m_DataBits;
    private string m_Parity = "";

    /// <summary>
    /// Set by each command wrapper just before transmitFileZModem, which refuses to run while it is
    /// null; most wrappers set it back to null afterwards.
    /// </summary>
    private CCommandFile m_CommandFile;

    /// <summary>
    /// Static action text and id handed to the progress callbacks as iActualAction: 8 for a plain
    /// send, the command's own id while its command file goes out, id*10+1 while its reply is
    /// received, 98 once the queue ends and 99 in the post-cancel wait.
    /// </summary>
    private static string m_strActualAction;
    private static int m_iActualAction;

    /// <summary>
    /// Local target path to which a received file is copied by UploadFileZMDM and
    /// extractDeviceIDFileZMDM.
    /// </summary>
    private string m_strLocalFileDescr = "";

    /// <summary>
    /// Cursor into m_ActiveFolderList; entry 0 is the folder's own header entry, so file entries
    /// start at index 1.
    /// </summary>
    private int m_iItem;
    /// <summary>
    /// Device path used to filter the parsed listing; compared by exact string, so it is kept
    /// without a trailing slash.
    /// </summary>
    private CDirectory m_CurrentDir;

    //------------------------
    //- character encoding
    //------------------------
    private int m_iCodePageForZModemFileName = 1252;

    //------------------------
    //- SuperCom Kommando
    //------------------------
    public delegate int TdlgtProgressInfo(int imaxCount, int iActualCount, int iStop, int iActualAction, string strFile);
    /// <summary>
    /// The four progress callback slots are static, so every instance shares them;
    /// IsTransmissionStop calls each one that is not null.
    /// </summary>
    private static TdlgtProgressInfo m_dlgtProgressFunc = null;
    private static Func<int, int, int, int, string, int> m_GFPReportProgressFunc = null;

    //-------------------------
    //- Indicator for logging
    //-------------------------
    static long m_lOpMode;
    /// <summary>
    /// Backs LogAll; when on, LogToMemory and LogMonitor also forward every message to Log (console
    /// and message handler). The constructor switches it on.
    /// </summary>
    static bool m_bMonitorLogging;
    public enum TenLogging
    {
      enON = 0,
      enOFF = 1
    };

    //----------------------------------------
    //- diagnostic information of the process
    //----------------------------------------
    [Flags]
    enum TenCommState
    {
      /// <summary>
      /// Flags are written by OnFile. Most events overwrite the whole value; only QueueFinished is
      /// OR'ed in, so after a receive the state can be receiveFinished|QueueFinished (0x20|0x80 =
      /// 0xA0), which is what the stop test looks for.
      /// </summary>
      _enCS_none             = 0,
      _enCS_started          = 0x0001,
      _enCS_sending          = 0x0002,
      _enCS_receiving        = 0x0004,
      _enCS_transmitting     = 0x0008,
      _enCS_sendFinished     = 0x0010,
      _enCS_receiveFinished  = 0x0020,
      _enCS_UserBreak        = 0x0040, //-SCOMM_EV_BREAK
      _enCS_QueueFinished    = 0x0080, //- SCOMM_EV_ABNORMAL_TERMINATION
    };
    /// <summary>
    /// Written from the library's event overrides and read by the polling loops;
    /// resetTransmissionControls returns it to none before each transfer phase.
    /// </summary>
    static TenCommState m_enCommState     = TenCommState._enCS_none;
    /// <summary>
    /// Latches receiveFinished or UserBreak seen since the last reset, so a later QueueFinished bit
    /// is still recognised after the state value has been overwritten.
    /// </summary>
    static TenCommState m_enCommStateBuffered = TenCommState._enCS_none;


    //-----------------------
    //- transmission control
    //-----------------------
    enum TenTrmStateCtrl
    {
      /// <summary>
      /// started is set by the transmit code, running once IsTransmissionStop sees JobProcessing
      /// true; a timeout only ends the wait while the state is not running, and running followed by
      /// JobProcessing false ends it.
      /// </summary>
      _enTRM_none    = 0,
      _enTRM_started = 0x0002,
      _enTRM_running = 0x0004,
      _enTRM_stopped = 0x0008
    };
    static TenTrmStateCtrl m_enTrmState     = TenTrmStateCtrl._enTRM_none;
    /// <summary>
    /// Start of the current idle period; restarted whenever a data event arrives, so the timeout
    /// measures time since the last data, not since the transfer began.
    /// </summary>
    static DateTime m_TimeTransmsnStart;
    /// <summary>
    /// Set by the bUserCancelRequest property or by a progress callback returning 1; while set,
    /// OnFile and OnConnect hand RetCode 0 back to the library. Cleared by
    /// resetTransmissionControls at the start of every phase.
    /// </summary>
    static bool m_bUserCancelRequest = false;
    /// <summary>
    /// Set by IsTransmissionStop once the idle period exceeds m_iMaxWaitOnLineBroken; also makes
    /// the event overrides return RetCode 0.
    /// </summary>
    static bool m_bCommTimeout       = false;
    /// <summary>
    /// Name reported by the library when a file starts arriving (OnFile action 5); used as the
    /// local path of the received file.
    /// </summary>
    static string m_strFileReceived  = "";
    /// <summary>
    /// Expected size of the incoming file from action 5; 0 means no file announced yet.
    /// </summary>
    static int m_iRcvFileSize        = 0;
    /// <summary>
    /// Size of the file being sent, taken from AppSCom.FileSize when action 8 fires; a send counts
    /// as complete only when m_lDataSent equals it.
    /// </summary>
    static long m_lZMDMSend_Size     = 0;
    static DateTime m_FileDate;
    /// <summary>
    /// Running byte counts from OnFile actions 1 (received) and 0 (sent).
    /// </summary>
    static long m_lDataRcvd          = 0;
    static long m_lDataSent          = 0;
    /// <summary>
    /// Raised by each data event and cleared by IsTransmissionStop after it restarts the idle
    /// timer.
    /// </summary>
    static bool m_bOnReceiving       = false;
    static bool m_bOnSending         = false;
    /// <summary>
    /// True while a file whose name starts with "command" is being sent; progress callbacks are
    /// suppressed during that time.
    /// </summary>
    static bool m_bCommandFileInProgress = false;
    /// <summary>
    /// Idle limit in seconds; lowered to 2 for the closing wait in sendFileZModem_DoWork and
    /// restored to 20 afterwards.
    /// </summary>
    static int  m_iMaxWaitOnLineBroken   = 20; //sec.

    private const bool bOverwrite = true;
    /// <summary>
    /// Decides through IsFreeFolder which names getFirstItem and getNextItem return; must be set
    /// with setAccessManager before browsing, as it is dereferenced without a null check.
    /// </summary>
    private CAccessAuthorisation m_AccessAuthorisation;


    //------------------------
    //- SuperCom application
    //------------------------
    public static CMYSCOM AppSCom = null;

    //--------------------
    //- serial interface
    //--------------------
    private int m_iComPortNr;

    //-----------------------------
    //- callback function
    //-----------------------------
    [UnmanagedFunctionPointer(CallingConvention.StdCall)]
    private delegate int CallbackProgress
    (   [MarshalAs(UnmanagedType.I4)]int imaxCount,
        [MarshalAs(UnmanagedType.I4)]int iActualCount,
        [MarshalAs(UnmanagedType.I4)]int iStop,
        [MarshalAs(UnmanagedType.I4)]int iActualAction,
        [MarshalAs(UnmanagedType.BStr)]String strFile
    );
    /// <summary>
    /// Delegate built from a native function pointer by setCallbackProgressFunc; StdCall with a
    /// BSTR file name, matching the CallbackProgress declaration.
    /// </summary>
    private static CallbackProgress m_FPTRReportProgress = null;

    /// <summary>
    /// Managed form of the progress callback, set by setDlgtCallbackProgressFunc; its int return of
    /// 1 requests cancellation.
    /// </summary>
    public delegate int dlgtCallbackProgressFunction
    (   int imaxCount,
        int iActualCount,
        int iStop,
        int iActualAction,
        string strFile
    );
    private static dlgtCallbackProgressFunction m_FPTRReportProgressDlgt = null;
    public delegate int dlgtCallbackProgressGenerale( Object oFuncPtrProgress );

    /// <summary>
    /// Declared in this class so setCallbackProgressFunc can carry an attribute of this name; it
    /// has no members.
    /// </summary>
    [AttributeUsage(AttributeTargets.Method, AllowMultiple = false, Inherited = false)]
    public sealed class HandleProcessCorruptedStateExceptionsAttribute : Attribute
    {
      public HandleProcessCorruptedStateExceptionsAttribute()
      {
      }
    }

    private struct iQNXListPositions
    {
      private const int iAttr      = 0;
      private const int iLinkCount = 11;
      private const int iOwnerGroup= 14;
      private const int iSize      = 19;
      private const int iMOnth     = 35;
      private const int iDay       = 39;
      private const int iHourYear  = 42;
      private const int iName      = 48;
    }

    /// <summary>
    /// Formatted date and time strings returned by buildFileTime and copied into TFileData.
    /// </summary>
    private struct TDateTime
    {
      public string strDate;
      public string strTime;
    }

    //-----------------
    //- file handling
    //-----------------
    private enum TenQNXFileType
    {
        /// <summary>
        /// File kinds derived from the first character of a listing line's attribute field in
        /// extractFileData; _enCleared marks an entry reset by clearFileData.
        /// </summary>
        _enCleared            = 0
       ,_enRegular            = 1
       ,_enBlockSpecial       = 2
       ,_enCharacterSpecial   = 3
       ,_enDirectory          = 4
       ,_enFIFO               = 5
       ,_enSymbolicLink       = 6
       ,_enNamedSpecial       = 7
       ,_enSocketSpecial      = 8
       ,_enUndefined          = 9
    }

    private enum TenFileDataCtrlInfo
    {
      /// <summary>
      /// FolderStarted marks the header entry that opens a folder block, FolderContent the entries
      /// listed under it; DevicePathExist and typeCurrentFileList both rely on this split.
      /// </summary>
      _enFDCcleared      = 0,
      _enFDCFolderStarted  = 1,
      _enFDCFolderContent  = 2
    }

    /// <summary>
    /// One parsed listing entry. A folder header entry has an empty name and type "ftDirectory";
    /// content entries carry the folder they were listed under.
    /// </summary>
    private struct TFileData
    {
      public string strFolder;
      public TenFileDataCtrlInfo enCtrl;
      public string strName;
      public string strFileDate;
      public string strFileTime;
      public string strFileSize;
      public string strFileType;
      public string strAttributes;
      public TenQNXFileType enFileType;
    }

    //------------------------------
    //- expected device folders
    //------------------------------
    private class CDeviceFolder
    {
      /// <summary>
      /// Folders a valid listing must contain; entries are removed as they are found, so an empty
      /// list means all were present.
      /// </summary>
      private ArrayList m_FolderList = new ArrayList();

      /// <summary>
      /// A fresh instance is created per parse, so the expected set starts complete every time.
      /// </summary>
      public CDeviceFolder()
      {
        initFolderList();
      }

      /// <summary>
      /// Appends the five expected paths; calling it again appends duplicates, each of which check
      /// would then have to remove separately.
      /// </summary>
      public void initFolderList()
      {
        m_FolderList.Add("/ffsdata");
        m_FolderList.Add("/ffsapp");
        m_FolderList.Add("/ffsapp/application");
        m_FolderList.Add("/ffsapp/datamodel");
        m_FolderList.Add("/ffsapp/firmware");
      }

      /// <summary>
      /// Removes the first entry equal to strFolder (case-sensitive, exact match) and stops; an
      /// unknown folder leaves the list unchanged.
      /// </summary>
      public void check(string strFolder)
      {
        bool bFound = false;
        for (int i = 0; (i < m_FolderList.Count) && (bFound == false); i++)
        {
          if (m_FolderList[i].ToString() == strFolder)
          {
            m_FolderList.RemoveAt(i);
            bFound = true;
          }
        }
      }

      /// <summary>
      /// True once each expected folder has appeared as a header line in the listing.
      /// </summary>
      public bool isAllFound
      {
        get { return m_FolderList.Count == 0; }
      }
    }

    /// <summary>
    /// Static so every instance browses the same parsed listing; starts with room for 500 entries
    /// and is cleared on each readFolderInfo call.
    /// </summary>
    private static List<TFileData> m_genCurrentFileList = new List<TFileData>(500);
    /// <summary>
    /// Entries of m_CurrentDir only, rebuilt by getFirstItem; index 0 is the folder header entry.
    /// </summary>
    private List<TFileData> m_ActiveFolderList = new List<TFileData>();
    /// <summary>
    /// When true, readFolderInfo requests a fresh listing from the device instead of reusing the
    /// local file; set by the constructor, the delete and transfer commands and a change of device
    /// number.
    /// </summary>
    private bool m_bFirstReadFolderInfo = true;
    /// <summary>
    /// Device number read from the last ID file; a different number forces a new listing.
    /// </summary>
    private string m_strFNumber = "";
    /// <summary>
    /// Local path of the last received listing file; emptied before a new request and reused while
    /// the file still exists.
    /// </summary>
    private string m_strDevDirSpec = "";
    private CSomeTools m_Tool = new CSomeTools();



    /// <summary>
    /// Maps the boolean m_bMonitorLogging to the enum; any value other than enON switches logging
    /// off.
    /// </summary>
    public static CRJVCommSerial.TenLogging LogAll
    {
      get {
        if( m_bMonitorLogging )
        {
          return TenLogging.enON;
        }
        return TenLogging.enOFF;
      }
      set { if( TenLogging.enON == value ) { m_bMonitorLogging = true; } else { m_bMonitorLogging = false; } }
    }

    //------------------
    //- LogMessageTable
    //------------------
    public static CLogFile m_pLogToFile = null;
    private static CMsgHandler m_MsgHandler = null;


    /// <summary>
    /// Returns the result of SetLicense alone; the port is briefly opened at 115200 baud, even
    /// parity and closed again only when comPort matches a name the system lists exactly, e.g.
    /// "COM3". The library version string is filled only when the license call succeeded.
    /// </summary>
    public static bool CheckCOM( string comPort, out string versionSuperComDll, out string error )
    {
        error = "";
        versionSuperComDll = "";

        foreach (string sPort in System.IO.Ports.SerialPort.GetPortNames())
        {
            if (sPort.Equals(comPort))
            {
                var serialPort = new SYRAVIO.Comm.SerialPort(comPort, 115200, SYRAVIO.Comm.Parity.Even, 1, SYRAVIO.Comm.StopBits.One);
                serialPort.Open();
                var open = serialPort.IsOpen;
                serialPort.Close();

                break;
            }
        }

        bool bVal = SetLicense(out error);

        if(bVal == true)
        {
            versionSuperComDll = SYRAVIO.Comm.SuperCom.ComGetVersionString();
        }

        return bVal;
    }//CheckCOM


    /// <summary>
    /// Converts an exception from the library's license call into false plus the exception message;
    /// on success error stays "".
    /// </summary>
    public static bool SetLicense( out string error )
    {
        bool sucess = false;
        error = "";

        try
        {
            SYRAVIO.Comm.SuperCom.SetLicense("YOUR-SUPERCOM-LICENSE-KEY");
            sucess = true;
        }
        catch (System.Exception e)
        {
            sucess  = false;
            error = e.Message;
        }

        return sucess;
    }//SetLicense



    //-----------------------------
    //- Constructor
    //-----------------------------
    public CRJVCommSerial( CGlobalString GlobalString )
    {
      // The constructor switches full logging on for the shared static flag, affecting all
      // instances.
      LogAll = CRJVCommSerial.TenLogging.enON;
      m_GlobalString = GlobalString;

      // Not wrapped in try/catch, so a license exception here escapes from the constructor.
      SYRAVIO.Comm.SuperCom.SetLicense("YOUR-SUPERCOM-LICENSE-KEY");  //PC
      SYRAVIO.Comm.SuperCom.bUseSComDelegate = false;





      //- serial port default settings
      //-------------------------------
      iComPort = 1;
      // AppSCom is static, so constructing another instance replaces the shared object. It is
      // created with id iComPort - 1, so port 1 becomes id 0.
      AppSCom = new CMYSCOM(iComPort - 1);
      AppSCom.ComType = SYRAVIO.Comm.ComType.COMTYPE_RS232;
      AppSCom.DataMonitoring = false;

      // Keeps a larger library default but raises smaller ones to 10000.
      int iseconds = AppSCom.InTimeOut;
      if (iseconds < 10000)
      {
        iseconds = 10000;
      }
      AppSCom.InTimeOut = iseconds;



      //- transmission control
      //----------------------
      m_lDataRcvd = 0;
      m_lDataSent = 0;

      // These fields are static, so a new instance also resets the transfer state seen by every
      // other instance.
      m_enCommState = TenCommState._enCS_none;
      m_enCommStateBuffered = TenCommState._enCS_none;
      m_enTrmState = TenTrmStateCtrl._enTRM_none;
      m_strFileReceived = "";

      m_iMaxWaitOnLineBroken = 20; //sec.

      //- current device folder
      //-----------------------
      m_CurrentDir = new CDirectory();
      m_CurrentDir.Init();
      // Resets the port number set just above to 0, so strComPort reads "COM0" until initComPort
      // stores a real port.
      m_iComPortNr = 0;   //no connection

      //- serial port settings
      //----------------------
      BaudRate = 115200;
      Parity = "N";
      DataBits = 8;

      // Mode 4 keeps Log from writing to the console; only modes 5 and 6 print there.
      setOperationInteractive();

      m_bFirstReadFolderInfo = true;

      // Only the native callback is cleared; the other three static callback slots keep whatever
      // was set before.
      m_FPTRReportProgress = null;
    }  //CRJVCommSerial()

    //-----------------------------
    //- connection to a serial port
    //-----------------------------
    public int initComPort(int iPortNumber)
    {
      // Returns 0 on success or a negative code: -1040 for a number outside 1..255, -1054 when the
      // port is unavailable, -1050 when the library object cannot be created.
      int iRetValue = 0; // 0 = OK , <0 = error

      // Same range the iComPort setter accepts; checking first avoids the setter silently storing
      // 0.
      if ( (iPortNumber < 1) || (iPortNumber > 255) )
      {
        iRetValue = -1040;
        Log(iRetValue, Resource1.IDM_E_PORTNROUTOFRANGE);
        return iRetValue;
      }

      if(!m_Tool.isComPortAvailable(iPortNumber) )
      {
        iRetValue = -1054;
        Log(iRetValue, Resource1.IDM_E_COMPORTNOTAVAILABLE );
        return iRetValue;
      }


      //- set port number
      //-----------------
      iComPort = iPortNumber;

      //- create SuperCom object
      //------------------------
      if (AppSCom == null)
      {
        try
        {
          // The shared object is only null here before first construction or after openSerialPort
          // dropped it on an open failure.
          AppSCom = new CMYSCOM(iComPort - 1);
          AppSCom.ComType = SYRAVIO.Comm.ComType.COMTYPE_RS232;

          // Monitoring is switched off before its name and options change and switched on last, so
          // the new settings take effect when it starts.
          if (CRJVResources.local_bZMODEMWriteLogFile)
          {
            AppSCom.DataMonitoring = false;
            if (!string.IsNullOrEmpty(CRJVResources.local_strZMODEMLogFileName))
            {
              AppSCom.DataMonitoringName = CRJVResources.local_strZMODEMLogFileName;
            }
            AppSCom.DataMonitorOptions = CRJVResources.local_iZMODEMLogMode;
            AppSCom.DataMonitoring = true;
          }
          else
          {
            AppSCom.DataMonitoring = false;
          }
        }
        catch (System.Exception ex)
        {
          // Logs the failure under the positive id 1050 and the exception text under -1050, then
          // returns -1050.
          iRetValue = 1050;
          Log(iRetValue, Resource1.IDM_E_CLASSNOTINITIALISED);
          iRetValue = -1050;
          Log(iRetValue, ex.Message);

          return iRetValue;
        }
      }
      else
      {
        // An existing shared object is reused; only its CommPort is set to iComPort.
        AppSCom.CommPort = iComPort;
      }


      //- set serial port settings
      //--------------------------
      string strSettings = BaudRate.ToString();
      strSettings = strSettings + "," + Parity.ToString();
      strSettings = strSettings + "," + DataBits.ToString();
      strSettings = strSettings + "," + "1";  //stop bit
      AppSCom.Settings = strSettings;

      //- handshake
      //-----------
      AppSCom.Handshaking = SYRAVIO.Comm.Handshaking.SCOMM_HANDSHAKE_NONE;

      return iRetValue;
      //----------------------------------------------------------
    }  //initComPort

    //---------------------
    //- open serial port
    //---------------------
    public int openSerialPort()
    {
      // Returns 0 when the port is open and configured, -1054 when the port is unavailable, -1041
      // when it does not open.
      int iRetValue = 0; // 0 = OK , <0 = error

      // Checks the number last stored in iComPort, so initComPort must have stored a valid port
      // before this call.
      if (!m_Tool.isComPortAvailable(iComPort))
      {
        iRetValue = -1054;
        Log(iRetValue, Resource1.IDM_E_COMPORTNOTAVAILABLE);
        return iRetValue;
      }

      //- create SuperCom object
      //------------------------
      if (AppSCom == null)
      {
        AppSCom = new CMYSCOM(iComPort - 1);
        if (AppSCom == null)
        {
          iRetValue = -1;
          Log(iRetValue, "");
          return iRetValue;
        }

        AppSCom.ComType = SYRAVIO.Comm.ComType.COMTYPE_RS232;

        AppSCom.DataMonitoring = false;
      }

      // For port 3 the name is "COM3".
      AppSCom.COMName = string.Format("{0}{1}", "COM", iComPort);

      // Setting PortOpen requests the open; reading it back tells whether the open worked.
      AppSCom.PortOpen = true;

      // A failed open is read again once after two seconds; the open is not requested a second
      // time.
      if (AppSCom.PortOpen == false)
      {
        System.Threading.Thread.Sleep(2000);
      }
      //-----------------------------------------------------------

      if (AppSCom.PortOpen == false)
      {
        // The shared object is dropped on failure so the next initComPort or openSerialPort
        // creates a new one.
        closeSerialPort();
        AppSCom = null;
        iRetValue = -1041;
        Log(iRetValue, Resource1.IDM_E_REQUESTEDPORTCANNOTBEOPENED);
        return iRetValue;
      }
      string sTempWorkingDir = m_GlobalString.strTempWorkingDir;
      // Received files land in the temp working folder; OnFile reports their names into
      // m_strFileReceived.
      AppSCom.FileDownLoadDir = sTempWorkingDir;

      //- add protocols
      //---------------
      AppSCom.TriggerAction = SYRAVIO.Comm.TriggerAction.SCOMM_TRIGGER_ADD_ZMODEM;
      AppSCom.TriggerAction = SYRAVIO.Comm.TriggerAction.SCOMM_TRIGGER_ADD_KERMIT;
      AppSCom.TriggerAction = SYRAVIO.Comm.TriggerAction.SCOMM_TRIGGER_ADD_EXMODEM;

      //- higly extended
      //----------------
      AppSCom.Protocol = SYRAVIO.Comm.Protocol.PROTOCOL_ZMODEM;

      // Do not  use ZModem Protocol UTF8 filename
      AppSCom.SetFileNameEncoding( System.Text.Encoding.GetEncoding(m_iCodePageForZModemFileName) ) ;


      if (CRJVResources.local_bZMODEMWriteLogFile)
      {
        AppSCom.DataMonitoring = false;
        if(!string.IsNullOrEmpty(CRJVResources.local_strZMODEMLogFileName))
        {
          AppSCom.DataMonitoringName = CRJVResources.local_strZMODEMLogFileName;
        }
        AppSCom.DataMonitorOptions = CRJVResources.local_iZMODEMLogMode;
        AppSCom.DataMonitoring = true;
      }
      else
      {
        AppSCom.DataMonitoring = false;
      }


      // Any earlier value has been replaced by the early returns, so reaching here always means 0.
      iRetValue = 0;
      return iRetValue;
    } //openSerialPort()


    /// <summary>
    /// False both when no library object exists and when it exists with the port closed.
    /// </summary>
    public bool IsSerialPortOpen()
    {
      if (AppSCom == null)
      {
        return false;
      }

      return AppSCom.PortOpen;
    }

    //-----------------------
    //- character encoding
    //-----------------------
    public void setCodePageForZModemFileName( int codePage)
    {
      m_iCodePageForZModemFileName = codePage;

      if( IsSerialPortOpen() )
      {
        AppSCom.SetFileNameEncoding( System.Text.Encoding.GetEncoding(m_iCodePageForZModemFileName) ) ;
      } 
    }//setCodePageForZMODEMFileName


    //---------------------------
    //- close the serial port
    //---------------------------
    public void closeSerialPort()
    {
      // Closes the port but keeps the shared object, so its settings survive for the next open.
      if( AppSCom == null )  return;

      AppSCom.PortOpen = false;
    }

    //-----------------
    //- COM Port
    //-----------------
    public int iComPort
    {
      get
      {
        return m_iComPortNr;
      }
      set
      {
        // Out-of-range values are stored as 0, e.g. 300 gives 0 and strComPort "COM0".
        if( (value >= 1) && (value <= 255) )
        {
          m_iComPortNr = value;
        }
        else
        {
          m_iComPortNr = 0;
        }
      }
    }
    /// <summary>
    /// Built from the stored number without validation, so "COM0" means no port set.
    /// </summary>
    public string strComPort
    {
      get
      {
        return "COM" + m_iComPortNr.ToString();
      }
    }

    //-----------------
    //- BaudRate
    //-----------------
    public int BaudRate
    {
      get { return m_BaudRate; }
      set { m_BaudRate = value; }
    }

    //-----------------
    //- Data Bits
    //-----------------
    public int DataBits
    {
      get { return m_DataBits; }
      set { m_DataBits = value; }
    }

    //-----------------
    //- Port Parity
    //-----------------
    public string Parity
    {
      get { return m_Parity; }
      set {
            // Keeps only the first character, upper-cased: "even" becomes "E", "space" becomes "S"
            // and then falls back to "N". An empty string throws from Substring.
            m_Parity = value.ToString().ToUpper().Substring(0,1);
            if( (m_Parity != "N") && (m_Parity != "E") && (m_Parity != "O") )
            {
              m_Parity = "N";
            }
          }
    }


    //-------------------------
    //- Send File via ZMODEM
    //-------------------------
    public int sendFileZModem( string strLocalFileDescr)
    {
      // Runs the whole send synchronously on the caller's thread.
      return sendFileZModem_DoWork(strLocalFileDescr);
    }


    /// <summary>
    /// Sends one local file and waits for the transfer to end. Returns 0 or negative: -1053 for an
    /// empty path, -1069 when the file is not accessible or a temporary copy cannot be deleted,
    /// -1048 when nothing is queued, -98 on cancel, -1029 when nothing or not all was sent, -1111
    /// on an exception, or an openSerialPort code.
    /// </summary>
    public int sendFileZModem_DoWork(string strLocalFileDescr)
    {
      long lDataSent = 0;
      bool bStop = false;

      bool bCreatedASCIIFile = false;
      TResultMessage res = new TResultMessage(true);

      if (String.IsNullOrEmpty(strLocalFileDescr))
      {
        return -1053;
      }

      // A path that fails the ASCII check is copied to a default location; the copy is sent and
      // deleted again at ende.
      if (!CalvitecApplicationData.IsAscii(strLocalFileDescr))
      {
        strLocalFileDescr = CalvitecApplicationData.CopyToDefaultPath(strLocalFileDescr);
        bCreatedASCIIFile = true;
      }

      // Closing first means each transfer starts on a freshly opened and reconfigured port.
      closeSerialPort();
      res.iValue = openSerialPort();
      //-----------------------------
      if (res.iValue >= 0)
      {
        bStop = false;
        m_strFileReceived = "";

        bStop = false;
        // Clears counters and state left by the previous transfer so they cannot satisfy the
        // checks below.
        resetTransmissionControls();
        m_strActualAction = "sending file";
        m_iActualAction = 8;

        // The library sends the file named in AsciiFileName once FileTransmit is set.
        AppSCom.AsciiFileName = strLocalFileDescr;

        try
        {
          // Files named command... suppress progress callbacks until the first wait loop ends.
          if (Path.GetFileName(strLocalFileDescr).StartsWith("command"))
          {
            m_bCommandFileInProgress = true;
          }
          // Checked before queueing; the message points to the file-name code page as a cause.
          if (AppSCom.IsFileAccessible() == false)
          {
            res.iValue = -1069;
            LogToMemory(res.iValue, Resource1.IDM_E_FILEISNOTACCESSIBLECHECKCODEPAGE);
            LogToMemory(res.iValue, " --- sending failed");
            //--------------------------------------------------------------------------
            goto ende;
          }


          // TFQFileCount of 0 after the request means nothing entered the transmit queue.
          AppSCom.FileTransmit = true;
          if( AppSCom.TFQFileCount <= 0)
          {
            res.iValue = -1048;
            Log(res.iValue, Resource1.IDM_E_TRANSMISSIONFAILEDTOSTART);

            goto ende;
          }

          // Polls every 250 ms until the library job ends or IsTransmissionStop reports a stop
          // (user break, queue end, timeout or job end).
          while( (AppSCom.JobProcessing == true) && (bStop == false))
          {
            System.Threading.Thread.Sleep(250);
            bStop = IsTransmissionStop();
          }
          m_bCommandFileInProgress = false;

          // The cancel flag may have been set by a progress callback returning 1 during the wait.
          if (m_bUserCancelRequest == true)
          {
            res.iValue = -98;
            AppSCom.JobProcessing = false;

            goto ende;
          }
          //----------------------------------------------

          if (m_lDataSent == 0)
          {
            // Zero bytes sent means the transfer never got going; the two-second pause follows
            // before ending.
            res.iValue = -1029;
            LogToMemory(res.iValue, Resource1.IDM_E_SENDINGFILEFAILED);
            LogToMemory(res.iValue, " --- sending failed");

            System.Threading.Thread.Sleep(2000);

            goto ende;
          }
          //------------------------------------
          if ((m_lDataSent != 0) && (m_lDataSent == AppSCom.FileSize))
          {
            // A send is complete only when the sent counter equals AppSCom.FileSize, e.g. 4096 of
            // 4096; 4000 of 4096 gives -1029.
            lDataSent = m_lDataSent;
          }
          else
          {
            res.iValue = -1029;
            LogToMemory(res.iValue, Resource1.IDM_E_CMDFILESENDFAILED);
            LogToMemory(res.iValue, " --- Commandfile: sending incomplete");

            goto ende;
          }
          //-------------------------------------------------

          //-------------------------------------------
          bStop = false;
          // Second wait after a complete send: counters are reset and the idle limit drops to 2 s,
          // so the loop ends on queue end, user break, job end or about three idle seconds
          // (elapsed.Seconds > 2).
          resetTransmissionControls();
          m_iMaxWaitOnLineBroken = 2;   //sec.
          do
          {
            System.Threading.Thread.Sleep(250);
            bStop = IsTransmissionStop();
          } while (bStop == false);
          // Restores the default so later transfers get the normal idle limit.
          m_iMaxWaitOnLineBroken = 20;  //sec.

          if (m_bUserCancelRequest == true)
          {
            res.iValue = -98;
            AppSCom.JobProcessing = false;

            goto ende;
          }
        }
        catch (System.Exception ex)
        {
          // After an exception the code still falls through to stop the job and close the port
          // below.
          res.iValue = -1111;
          LogMonitor(res.iValue, " --- " + ex.Message.ToString());
        }


        //-------------------------------------------------
        AppSCom.JobProcessing = false;
        bStop = false;
        while (AppSCom.JobProcessing == true)
        {
          System.Threading.Thread.Sleep(50);
          if (m_enCommState != TenCommState._enCS_none)
          {
            bStop = IsTransmissionStop();
          }
        }
        //-------------------------------------------------
      } //if( res.iValue >= 0)
      //--------------------


    ende:
      string strMessage = "";
      // The temporary ASCII copy is removed; a failed delete replaces the result with -1069, even
      // after a successful send.
      if(  bCreatedASCIIFile )
      {
        if( bCreatedASCIIFile && (!String.IsNullOrEmpty(strLocalFileDescr)) )
        {
          if (CalvitecApplicationData.Delete(strLocalFileDescr, out strMessage) == false)
          {
            res.iValue  = -1069; 
          }
        }
      }

      closeSerialPort();

      //--------------------
      //- write LogMemory
      //--------------------
      printMemoryToFile();

      // The success line carries the byte count recorded when the send completed.
      if (res.iValue >= 0)
      {
        LogMonitor(0, Resource1.IDM_I_SUCCESS + ": " + strLocalFileDescr + "; size: " + lDataSent.ToString() + ";");
      }

      return res.iValue;
    } //sendFileZModem_DoWork

    //------------------------------
    //- Transfer (Send) File via
    //- ZMODEM
    //------------------------------
    public int transmitFileZModem()
    {
      // Runs the command exchange synchronously on the caller's thread.
      return transmitFileZModem_DoWork();
    }

    /// <summary>
    /// Sends m_CommandFile's generated file and, unless it is send-only, waits for the device's
    /// reply file. Returns 0 or negative: -1044 when no command file is set, -1045 when it is
    /// invalid, -1048 when nothing is queued, -98 on cancel, -1029 when the send failed or was
    /// incomplete, -1049 when the reply is incomplete, -1069 when a temporary copy cannot be
    /// deleted.
    /// </summary>
    public int transmitFileZModem_DoWork()
    {
      bool bDeleteFile = false;
      string sFileToBeTransmitted = "";

      //------------------
      //- check defaults
      //------------------
      if (m_CommandFile == null)
      {
        // Returns before the port is touched and before the command file is deleted at the end.
        Log(-1044, Resource1.IDM_E_COMMANDFILEDOESNOTEXIST);
        return -1044;
      }

      if (m_CommandFile.isValid() == false)
      {
        Log(-1045, Resource1.IDM_E_COMMANDFILEERROR);
        return -1045;
      }
      //------------------
      TResultMessage res = new TResultMessage(true);
      //------------------

      closeSerialPort();
      res.iValue = openSerialPort();

      //-----------------------------

      if (res.iValue >= 0)
      {
        //------------------------------------
        res = m_CommandFile.createCommandFile(); //Create ZMODEM ASCII file
        //------------------------------------
        if (res.bSuccess)
        {
          // Uses the path of the file just created; a path that fails the ASCII check is copied
          // and the copy deleted at ende.
          sFileToBeTransmitted = m_CommandFile.getCmdFileSpec();
          if (!CalvitecApplicationData.IsAscii(sFileToBeTransmitted))
          {
            sFileToBeTransmitted = CalvitecApplicationData.CopyToDefaultPath(sFileToBeTransmitted);
            bDeleteFile = true;
          }
          //------------------------------------------
          m_strActualAction = m_CommandFile.getActualActionText;
          m_iActualAction = m_CommandFile.getActualActionID;
          //--------------------------------------------------
          bool bStop = false;

          // Memory log lines are written to the log file by printMemoryToFile at the end.
          LogToMemory(999, " --- Commandfile: " + sFileToBeTransmitted);
          bStop = false;
          m_strFileReceived = "";

          // Reset before queueing so that only events of this exchange count.
          resetTransmissionControls();

          LogToMemory(999, " --- Commandfile: ready to send");
          AppSCom.AsciiFileName = sFileToBeTransmitted;
          AppSCom.FileTransmit = true;
          // Marking the job as started means a timeout ends the wait only until IsTransmissionStop
          // sees the job running.
          m_enTrmState = TenTrmStateCtrl._enTRM_started;
          if (Path.GetFileName(sFileToBeTransmitted).StartsWith("command"))
          {
            m_bCommandFileInProgress = true;
          }
          //==============================
          if (AppSCom.TFQFileCount <= 0)
          {
            // Nothing queued: the exchange skips straight to cleanup with -1048.
            res.iValue = -1048;
            LogToMemory(res.iValue, Resource1.IDM_E_TRANSMISSIONFAILEDTOSTART);
          }
          else
          {
            bStop = false;
            try
            {
              // Polls every 50 ms; exceptions from the loop are caught and the result checks below
              // still run.
              while ((AppSCom.JobProcessing == true) && (bStop == false))
              {
                System.Threading.Thread.Sleep(50);
                bStop = IsTransmissionStop();
              }
            }
            catch (System.Exception)
            {
            }



            m_bCommandFileInProgress = false;

            // Cancel during the send stops the job and skips the reply phase.
            if (m_bUserCancelRequest == true)
            {
              res.iValue = -98;
              AppSCom.JobProcessing = false;
            }
            //------------------------------------
            else
            {
              LogToMemory(999, " --- 1st loop closed / Commandfile: bytes sent = " + m_lDataSent.ToString());

              if (m_lDataSent == 0)
              {
                // Zero bytes sent ends the exchange with -1029 after a two-second pause.
                res.iValue = -1029;
                LogToMemory(res.iValue, Resource1.IDM_E_CMDFILESENDFAILED);
                LogToMemory(res.iValue, " --- Commandfile: sending failed");

                System.Threading.Thread.Sleep(2000);
              }
              else
              {
                // The send counts as complete when the sent counter equals the size captured at
                // OnFile action 8.
                if ((m_lDataSent != 0) && (m_lDataSent == m_lZMDMSend_Size))
                {
                  if (m_CommandFile != null)
                  {
                    // Send-only commands end here with 0 without waiting for a reply file.
                    if (m_CommandFile.IsSendOnly())
                    {
                      printMemoryToFile();
                      LogToMemory(999, " --- finished, only Commandfile was to be sent: ");

                      res.iValue = 0;
                    }
                    else
                    {
                      // Waits for the reply unless it has already fully arrived: nothing seen yet
                      // (size 0, count 0, no name) or partly seen (size 1000, 400 received) enters
                      // the wait; size 1000 with 1000 received skips it.
                      if ((m_iRcvFileSize == 0) && (m_lDataRcvd == 0) && (String.IsNullOrEmpty(m_strFileReceived)) ||
                          (m_iRcvFileSize != 0) && (m_iRcvFileSize !=  m_lDataRcvd))
                      {
                        bStop = false;
                        // Resetting clears the receive counters, so the checks after the wait
                        // judge only what arrives during it; m_strFileReceived is not cleared
                        // here.
                        resetTransmissionControls();
                        m_strActualAction = m_CommandFile.getActualActionText;
                        m_iActualAction = m_CommandFile.getActualActionID;
                        // Reply reception is reported with the command id times ten plus one, e.g.
                        // id 3 becomes 31.
                        m_iActualAction = m_iActualAction * 10 + 1; //first receive
                        m_enTrmState = TenTrmStateCtrl._enTRM_started;
                        {
                          // Ends only through IsTransmissionStop: queue end, user break, job end
                          // after running, or the idle timeout while not running.
                          do
                          {
                            System.Threading.Thread.Sleep(50);
                            bStop = IsTransmissionStop();
                            int iPercent = 0;
                            if (m_iRcvFileSize != 0)
                            {
                              iPercent = (int)(m_lDataRcvd * 100) / m_iRcvFileSize;
                            }
                          }
                          while (bStop == false);
                        }
                      }

                      // Cancel while waiting for the reply stops the job and jumps to cleanup with
                      // -98.
                      if (m_bUserCancelRequest == true)
                      {
                        res.iValue = -98;
                        AppSCom.JobProcessing = false;

                        goto ende;
                      }

                      LogToMemory(999, " --- received: bytes = " + m_lDataRcvd.ToString());
                      LogToMemory(999, " --- received: file = <" + m_strFileReceived + ">");
                      // The reply counts as complete only when an announced size exists and equals
                      // the received count; size 0 or e.g. 800 of 1000 gives -1049.
                      if ((m_iRcvFileSize == 0) || (m_iRcvFileSize != m_lDataRcvd))
                      {
                        res.iValue = -1049;
                        string str;
                        str = Resource1.IDM_T_FILE + " " + m_strFileReceived + " " + Resource1.IDM_E_NOTCOMPLETELYRECEIVED;
                        LogToMemory(res.iValue, str);

                        str = Resource1.IDM_T_FILE + " " + m_strFileReceived + " Bytes: <" + m_iRcvFileSize.ToString() + "> " + Resource1.IDM_E_NOTCOMPLETELYRECEIVED;
                        LogToMemory(res.iValue, str);
                      }

                      if (m_bUserCancelRequest == true)
                      {
                        bStop = false;
                        resetTransmissionControls();
                        m_iActualAction = 99;
                        m_enTrmState = TenTrmStateCtrl._enTRM_started;
                        do
                        {
                          System.Threading.Thread.Sleep(50);
                          bStop = IsTransmissionStop();
                        } while ((AppSCom.JobProcessing == true) && (bStop == false));
                      }
                    }
                  }
                }
                else
                {
                  // Sent counter differs from the announced send size, so the command file went
                  // out only partly.
                  res.iValue = -1029;
                  LogToMemory(res.iValue, Resource1.IDM_E_CMDFILESENDFAILED);
                  LogToMemory(res.iValue, " --- Commandfile: sending incomplete");
                }
              } // m_lDataSent == 0
            } //if (m_bUserCancelRequest == true)
          }
        }
      } //if( res.iValue >= 0)

    ende:
      string strMessage = "";
      // Only a temporary copy made above is deleted; a failed delete replaces the result with
      // -1069.
      if (bDeleteFile && !String.IsNullOrEmpty(sFileToBeTransmitted))
      {
        if (CalvitecApplicationData.Delete(sFileToBeTransmitted, out strMessage) == false)
        {
          res.iValue = -1069;
        }
      }

      //--------------------
      //- write LogMemory
      //--------------------
      printMemoryToFile();

      // The port is closed after every exchange, so the next command reopens it.
      closeSerialPort();

      // The command file is deleted on every path that reaches ende; both early returns leave
      // before this point.
      m_CommandFile.delete();
      LogMonitor(999, " --- Command file deleted");

      // A success line is logged only for a received file whose name contains "Device".
      if (res.iValue >= 0)
      {
        if( !String.IsNullOrEmpty(m_strFileReceived) && m_strFileReceived.Contains("Device"))
        {
          LogMonitor(0, Resource1.IDM_I_SUCCESS + ": " + m_strFileReceived + "; size: " + m_lDataRcvd.ToString() + ";");
        }
      }

      return res.iValue;
    } //transmitFileZModem

    //------------------------
    //- IsTransmissionStop()
    //- test stop conditions
    //------------------------
    static bool m_bStop = false;
    private static bool IsTransmissionStop_0()
    {
      m_bStop = false;

      if (m_enCommState == TenCommState._enCS_receiveFinished)
      {
        if ((m_enCommState & TenCommState._enCS_QueueFinished) == TenCommState._enCS_QueueFinished)
        {
          m_bStop = true;
        }
      }


      if (((m_enCommState & TenCommState._enCS_UserBreak) == TenCommState._enCS_UserBreak) ||
          ((m_enCommState & TenCommState._enCS_QueueFinished) == TenCommState._enCS_QueueFinished))
      {
        m_bStop = true;
      }

      return m_bStop;
    }//IsTransmissionStop()


    /// <summary>
    /// Checked once per poll by the wait loops; true ends the caller's loop. Order: a user break
    /// aborts the library job and returns at once; QueueFinished stops with action 98; the idle
    /// timeout and the job's running-to-stopped change can also stop; then the progress callbacks
    /// run and may raise the cancel flag.
    /// </summary>
    private static bool IsTransmissionStop()
    {
      bool bStop = false;

      TimeSpan elapsed = TimeSpan.Zero;
      string strMessage = "";

      int iRet = 0;

      //-------------------------------
      //----- check User Cancel Request
      //-------------------------------
      if ( (m_enCommState & TenCommState._enCS_UserBreak) == TenCommState._enCS_UserBreak)
      {
        // A user break stops receive or transmit if the matching direction was active, disconnects
        // and stops any running job.
        bStop = true;
        strMessage = " --- IsTransmissionStop = UserCancelRequest detected";
        LogToMemory(999, strMessage);
        //-----------------------------
        if( m_bOnReceiving && AppSCom.FileReceive)
        {
          AppSCom.FileReceive = false;
        }
        if( m_bOnSending && AppSCom.FileTransmit)
        {
          AppSCom.FileTransmit = false;
        }
        AppSCom.Connect = false;

        if(AppSCom.JobProcessing)
        {
          AppSCom.JobProcessing = false;
        }

        // Returns before the progress callbacks, so no final report with the stop flag is sent on
        // a user break.
        return bStop;
      }


      //---------------------------------------------
      //- Normal end of commnunication with SuperCom
      //---------------------------------------------
      if ((m_enCommState & TenCommState._enCS_receiveFinished) == TenCommState._enCS_receiveFinished)
      {
        // Latched so a QueueFinished arriving later is still matched even after the state has been
        // overwritten.
        m_enCommStateBuffered = TenCommState._enCS_receiveFinished;
      }

      if ((m_enCommState & TenCommState._enCS_UserBreak) == TenCommState._enCS_UserBreak)
      {
        m_enCommStateBuffered = TenCommState._enCS_UserBreak;
      }


      if ((m_enCommStateBuffered == TenCommState._enCS_receiveFinished) || (m_enCommStateBuffered == TenCommState._enCS_UserBreak))
      {
        if ((m_enCommState & TenCommState._enCS_QueueFinished) == TenCommState._enCS_QueueFinished)
        {
          bStop = true;
          m_iActualAction = 98;
          m_strActualAction = "";

          LogToMemory(999, " --- IsTransmissionStop: QueueFinished");
        }

      }

      // Any QueueFinished bit stops the wait, with or without an earlier receiveFinished.
      if (((m_enCommState & TenCommState._enCS_UserBreak) == TenCommState._enCS_UserBreak) ||
          ((m_enCommState & TenCommState._enCS_QueueFinished) == TenCommState._enCS_QueueFinished))
      {
        bStop = true;
        m_iActualAction = 98;
        m_strActualAction = "";

        LogToMemory(999, " --- IsTransmissionStop: UserBreak | QueueFinished");
      }

      //------------------------
      //----- check timing-out
      //------------------------

      try
      {
        // Data seen since the last poll restarts the idle timer, so only a stall longer than the
        // limit counts as a timeout.
        if (m_bOnReceiving || m_bOnSending)
        {
          m_TimeTransmsnStart = DateTime.Now;
          m_bOnReceiving = false;
          m_bOnSending = false;
        }
        elapsed = DateTime.Now - m_TimeTransmsnStart;
        // Over the limit the timeout flag is set, which makes the event overrides return 0; the
        // loop itself stops here only while the job is not in running state.
        if (elapsed.Seconds > m_iMaxWaitOnLineBroken)
        {
          m_bCommTimeout = true;
          if (m_enTrmState != TenTrmStateCtrl._enTRM_running)
          {
            bStop = true;
          }
          strMessage = " --- IsTransmissionStop = communication timeout";
          LogToMemory(999, strMessage);
        }
      }
      catch (Exception ex)
      {
        // Any exception during the timing check is treated as a timeout and stops the wait.
        m_bCommTimeout = true;
        bStop = true;
        strMessage = " --- IsTransmissionStop: <" + ex.Message + ">";
        LogToMemory(999, strMessage);

        strMessage = " --- IsTransmissionStop: transmission is STOPPED";
        LogToMemory(999, strMessage);
      }



      //------------------------------
      //----- SuperCom transmit status
      //------------------------------
      if (AppSCom.JobProcessing)
      {
        // Remembers that the library job has actually started, so its later end can be detected.
        m_enTrmState = TenTrmStateCtrl._enTRM_running;
      }

      // Stops on the falling edge: the job was seen running and JobProcessing is now false.
      if ((AppSCom.JobProcessing == false) && (m_enTrmState == TenTrmStateCtrl._enTRM_running))
      {
        bStop = true;
        LogToMemory(999, " --- IsTransmissionStop: JobProcessing terminated");
      }

      //--------------------------
      //----- callback function
      //--------------------------
      if ((m_FPTRReportProgress != null) || (m_FPTRReportProgressDlgt != null) || (m_dlgtProgressFunc != null) || (m_GFPReportProgressFunc != null))
      {
        // The callbacks receive maximum count, current count, stop flag (1 or 0), action id and
        // file name.
        int iMaxCnt, iActCnt;
        int ibStop = 0;

        if (bStop == true)
          ibStop = 1;

        // Receive counts are used only when the state is exactly receiving; any other state
        // reports send counts.
        if (m_enCommState == TenCommState._enCS_receiving)
        {
          iActCnt = (int)m_lDataRcvd;
          iMaxCnt = (int)m_iRcvFileSize;
        }
        else
        {
          iActCnt = (int)m_lDataSent;
          iMaxCnt = (int)m_lZMDMSend_Size;
        }

        iMaxCnt = (int)AppSCom.FileSize;
        string strFileToBeTransmitted = " ";
        // The file name is reported only once a receive or send size is known; before that it is a
        // single space.
        if ((m_iRcvFileSize != 0) || (m_lZMDMSend_Size != 0))
        {
          strFileToBeTransmitted = AppSCom.AsciiFileName;
        }

        // Progress is suppressed while a command file is being sent.
        if (m_bCommandFileInProgress == false)
        {
          if (m_FPTRReportProgress != null)
          {
            iRet = m_FPTRReportProgress(iMaxCnt, iActCnt, ibStop, m_iActualAction, strFileToBeTransmitted);
          }
          if (m_FPTRReportProgressDlgt != null)
          {
            iRet = m_FPTRReportProgressDlgt(iMaxCnt, iActCnt, ibStop, m_iActualAction, strFileToBeTransmitted);
          }
          if (m_dlgtProgressFunc != null)
          {
            iRet = m_dlgtProgressFunc(iMaxCnt, iActCnt, ibStop, m_iActualAction, strFileToBeTransmitted);
          }
          if (m_GFPReportProgressFunc != null)
          {
            iRet = m_GFPReportProgressFunc(iMaxCnt, iActCnt, ibStop, m_iActualAction, strFileToBeTransmitted);
          }
        }

        // Each callback overwrites iRet, so only the answer of the last callback called counts;
        // native, managed, TdlgtProgressInfo and Func are called in that order.
        if (iRet == 1)
        {
          m_bUserCancelRequest = true;
        }
      }

      // Logs the elapsed idle time and both byte counters whenever the loop is about to stop or
      // has timed out.
      if ((bStop == true) || (m_bCommTimeout == true))
      {
        strMessage = " --- IsTransmissionStop = true; elapsed: " + elapsed.ToString() + "; DataRcvd = " + m_lDataRcvd.ToString() + "; DataSend = " + m_lDataSent.ToString();
        LogToMemory(999, strMessage);
      }
      return bStop;
    } //IsTransmissionStop()

    /// <summary>
    /// Wraps a native function pointer as TdlgtProgressInfo; Marshal.GetDelegateForFunctionPointer
    /// throws for IntPtr.Zero.
    /// </summary>
    public void setDlgtProgressFunc( IntPtr iptrProgressFunc)
    {
      m_dlgtProgressFunc = (TdlgtProgressInfo)Marshal.GetDelegateForFunctionPointer(iptrProgressFunc, typeof(TdlgtProgressInfo));
    }

    /// <summary>
    /// Passing null clears this callback slot.
    /// </summary>
    public void setGenProgressFunc( Func<int, int, int, int, string, int> GenProgressFunc)
    {
        System.Console.WriteLine(" --> setGenProgressFunc");
        m_GFPReportProgressFunc = GenProgressFunc;
        System.Console.WriteLine(" --> setGenProgressFunc : assigned");
    }

    //---------------
    //- callback
    //---------------
    public int setDlgtCallbackProgressFunc(dlgtCallbackProgressFunction FuncPtrProgress)
    {
      // Returns -1 and keeps the previous callback for null, 0 after storing the new one.
      if (FuncPtrProgress == null)
      {
        return -1;
      }

      m_FPTRReportProgressDlgt = FuncPtrProgress;

      return 0;
    }

    /// <summary>
    /// Returns 0 when the pointer could be wrapped, -1 after any exception, in which case the
    /// native slot is cleared.
    /// </summary>
    [HandleProcessCorruptedStateExceptions]
    public int setCallbackProgressFunc( [MarshalAs(UnmanagedType.SysUInt)] IntPtr FuncPtrProgress)
    {
      int iRetCode = -1;

      try
      {
        m_FPTRReportProgress = (CallbackProgress)Marshal.GetDelegateForFunctionPointer(FuncPtrProgress, typeof(CallbackProgress));
        iRetCode = 0;
      }
      catch (Exception ex)
      {
        System.Diagnostics.Debug.WriteLine("------ " + Resource1.IDM_E_EXCEPTION + ": " + ex.Message + "; " + ex.ToString());

        m_FPTRReportProgress = null;
        iRetCode = -1;
      }

      return iRetCode;
    } //setCallbackProgressFunc()

    /// <summary>
    /// Reports only the native callback slot; the other three slots are not checked.
    /// </summary>
    public bool isCallbackFunctionSet()
    {
      if (null == m_FPTRReportProgress)
      {
        return false;
      }

      return true;
    }//isCallbackFunctionSet


    //-----------------------------------
    //-  Upload File via ZMODEM
    //-----------------------------------
    public int UploadFileZMDM(string strRemoteFileName, string strLocalFileDescr)
    {
      // Reads a device file: sends a CMD_Read command, then moves the received file to
      // strLocalFileDescr. Returns the transfer code, or -1016 when the copy fails.
      int iRetValue = 0;

      m_strLocalFileDescr = strLocalFileDescr;

      m_CommandFile = new CCommandFile(CCommandFile.TenQNXCommand.CMD_Read, strRemoteFileName, "", m_GlobalString.strTempWorkingDir);

      m_strActualAction = m_CommandFile.getActualActionText;
      m_iActualAction = m_CommandFile.getActualActionID;
      LogMonitor(999, " --- Commandfile: READ FILE " + strRemoteFileName);

      iRetValue = transmitFileZModem();

      // Math.Abs covers both 98 and -98; a cancelled or stopped reception deletes the partly
      // received file.
      if (Math.Abs(iRetValue) == 98)
      {
        deleteFile(m_strFileReceived);
      }

      if (iRetValue == 0)
      {
        // When the received file already has the target name it stays where it is.
        if (m_strFileReceived != m_strLocalFileDescr)
        {
          try
          {
            // The old target is deleted first; the received file is removed after copying so only
            // the target remains.
            if (System.IO.File.Exists(m_strLocalFileDescr))
            {
              System.IO.File.Delete(m_strLocalFileDescr);
            }

            System.IO.File.Copy(m_strFileReceived, m_strLocalFileDescr, true);
            System.IO.File.Delete(m_strFileReceived);
          }
          catch (System.Exception ex)
          {
            iRetValue = -1016;
            LogMonitor(iRetValue, " --- " + ex.Message.ToString());
          }
        }
      }

      return iRetValue;
    } //UploadFileZMDM

    //-------------------------
    //- Delete File via ZMODEM
    //-------------------------
    public int deleteFileZModem(string strRemoteFileName)
    {
      // Returns the transfer code of the delete command and forces the next readFolderInfo to
      // fetch a new listing.
      int iRetValue = 0;

      m_CommandFile = new CCommandFile(CCommandFile.TenQNXCommand.CMD_delete, strRemoteFileName, "", m_GlobalString.strTempWorkingDir);

      m_strActualAction = m_CommandFile.getActualActionText;
      m_iActualAction = m_CommandFile.getActualActionID;

      iRetValue = transmitFileZModem();

      //------------------------
      //- forced refresh
      //------------------------
      m_CommandFile = null;
      // The device content changed, so the cached listing must not be reused.
      m_bFirstReadFolderInfo = true;

      return iRetValue;
    } //deleteFileZModem()

    //-------------------------
    //- Restart via ZMODEM
    //-------------------------
    public int restartDeviceZModem()
    {
      // Sends a restart command and returns the transfer code.
      int iRetValue = 0;

      m_CommandFile = new CCommandFile(CCommandFile.TenQNXCommand.CMD_Restart, "", "", m_GlobalString.strTempWorkingDir);

      m_strActualAction = m_CommandFile.getActualActionText;
      m_iActualAction = m_CommandFile.getActualActionID;
      LogMonitor(999, "Command: RESTART DEVICE");

      iRetValue = transmitFileZModem();

      m_CommandFile = null;

      return iRetValue;
    } //restartDeviceZModem()

    /// <summary>
    /// Sends the transfer command and forces a new listing on the next readFolderInfo.
    /// </summary>
    public int sendTransferCommandZModem()
    {
      int iRetValue = 0;

      m_CommandFile = new CCommandFile(CCommandFile.TenQNXCommand.CMD_Transfer, "", "", m_GlobalString.strTempWorkingDir);

      m_strActualAction = m_CommandFile.getActualActionText;
      m_iActualAction = m_CommandFile.getActualActionID;
      LogMonitor(999, "Command: TRANSFER");

      iRetValue = transmitFileZModem();

      m_CommandFile = null;

      //---------------------------
      //- force folder data refresh
      //---------------------------
      m_bFirstReadFolderInfo = true;

      return iRetValue;
    } //sendTransferCommandZModem()


    /// <summary>
    /// The address string is passed to CCommandFile as the command's first argument.
    /// </summary>
    public int writeMacAddress(string strMACAddress)
    {
      int iRetValue = 0;

      m_CommandFile = new CCommandFile(CCommandFile.TenQNXCommand.CMD_WriteMacAddress, strMACAddress, "", m_GlobalString.strTempWorkingDir);

      m_strActualAction = m_CommandFile.getActualActionText;
      m_iActualAction = m_CommandFile.getActualActionID;
      LogMonitor(999, "Command: WRITE MAC ADDRESS");

      iRetValue = transmitFileZModem();

      m_CommandFile = null;

      return iRetValue;
    } //writeMacAddress(...)

    /// <summary>
    /// Switches browsing to "/ffsdata"; clearing the active list makes getNrOfListItems refilter
    /// for the new path.
    /// </summary>
    public int setCustomerFolder()
    {
      m_CurrentDir.Path = "/ffsdata";
      m_ActiveFolderList.Clear();
      LogMonitor(999, " ->  path set to: " + m_CurrentDir.Path);

      return 0;
    }

    /// <summary>
    /// Switches browsing to "/ffsapp" and clears the active list like setCustomerFolder.
    /// </summary>
    public int setDefaultFolder()
    {
      m_CurrentDir.Path = "/ffsapp";
      m_ActiveFolderList.Clear();
      LogMonitor(999, " ->  path set to: " + m_CurrentDir.Path);

      return 0;
    }

    /// <summary>
    /// Always returns the path with a trailing slash, e.g. "/ffsapp" gives "/ffsapp/".
    /// </summary>
    public string getCurrentDir()
    {
      string strDirectory;
      strDirectory = m_CurrentDir.Path.ToString();
      if (!strDirectory.EndsWith("/"))
      {
        strDirectory = strDirectory + "/";
      }

      return strDirectory;
    }

    /// <summary>
    /// One trailing slash is removed before storing, e.g. "/ffsapp/firmware/" is stored as
    /// "/ffsapp/firmware"; a null argument throws.
    /// </summary>
    public void setCurrentDir(string strCurrentDir)
    {
      if (strCurrentDir.EndsWith("/"))
      {
        strCurrentDir = strCurrentDir.Remove(strCurrentDir.Length - 1);
      }

      m_CurrentDir.Path = strCurrentDir;
      m_CurrentDir.stripLastDelimiter();
      m_ActiveFolderList.Clear();

      return;
    }//setCurrentDir

    //----------------------------
    //- Open Directory
    //----------------------------
    public int OpenDirectory(string strDirName)
    {
      // Builds the child path and moves into it only if the parsed listing has a header for it: ""
      // with "data" gives "/data", "/ffsapp" with "firmware" gives "/ffsapp/firmware". Returns 0,
      // or -1042 when the path is not in the listing.
      int iRetValue = 0;

      string str = "";

      str = m_CurrentDir.Path;

      if (str.Length ==0 )
      {
        str = "/" + strDirName;
      }
      else if ((str[str.Length - 1] == '\\') || (str[str.Length - 1] == '/'))
      {
        str = str + strDirName;
      }
      else
      {
        str = str + "/" + strDirName;
      }

      // Needs a parsed listing; before readFolderInfo has filled it no path exists.
      if (DevicePathExist(str))
      {
        m_CurrentDir.Path = str;
        m_CurrentDir.stripLastDelimiter();

        iRetValue = 0;
        LogMonitor(1017, Resource1.IDM_I_CHANGINGDIR + " " + str);
        // Refreshes the active list and cursor for the new folder.
        getFirstItem();
      }
      else
      {
        iRetValue = -1042;
        Log(iRetValue, Resource1.IDM_E_PATHDOESNOTEXIST);
      }

      LogMonitor(999, " ->  path set to: " + m_CurrentDir.Path);
      return iRetValue;
    } //OpenDirectory()

    //---------------------------
    //- directory one level up
    //---------------------------
    public int DirectoryUp()
    {
      // Always returns 0; the new folder is filtered by getFirstItem.
      int iRetValue = 0;

      m_CurrentDir.DirUp();
      getFirstItem();

      return iRetValue;
    } //DirectoryUp()


    /// <summary>
    /// Requests the device ID file, moves it to strDevIDFileSpec and compares the device number
    /// with the previous one. Returns the transfer code.
    /// </summary>
    public int extractDeviceIDFileZMDM(string strDevIDFileSpec)
    {
      int iRetValue = 0;

      m_strLocalFileDescr = strDevIDFileSpec;

      m_CommandFile = new CCommandFile(CCommandFile.TenQNXCommand.CMD_getIDFile, "", "", m_GlobalString.strTempWorkingDir);

      m_strActualAction = m_CommandFile.getActualActionText;
      m_iActualAction = m_CommandFile.getActualActionID;
      LogMonitor(999, "Command: GET DEVICE ID-FILE");

      // Exceptions from the transfer are logged, not passed on.
      try
      {
        iRetValue = transmitFileZModem();
      }
      catch( Exception ex )
      {
        string str = ">>> extractDeviceIDFileZMDM >>> " + Resource1.IDM_E_EXCEPTION + ": " + ex.Message + " / " + ex.ToString();

        LogMonitor(1016, str);
        LogMonitor(-1016, ex.Message);
      }

      if ((iRetValue == 0) && !string.IsNullOrEmpty(m_strFileReceived))
      {
        if (m_strFileReceived != m_strLocalFileDescr)
        {
          try
          {
            if (System.IO.File.Exists(m_strLocalFileDescr))
            {
              System.IO.File.Delete(m_strLocalFileDescr);
            }

            System.IO.File.Copy(m_strFileReceived, m_strLocalFileDescr, true);
            System.IO.File.Delete(m_strFileReceived);
          }
          catch (System.Exception ex)
          {
            string szMsg = ex.Message;
          }
        }
        else
        {
          // Target and received file are the same, so the path is kept as it is.
          m_strLocalFileDescr = m_strFileReceived;
        }

        //----------------------------------
        //- check if Device Folder Info file
        //- must be requested again
        //----------------------------------
        CDeviceIDFile ddf = new CDeviceIDFile(m_strLocalFileDescr);
        // The device number is read from the local ID file after the move.
        string strFNr = ddf.getDeviceFNumber();


        // A different number means another device or changed content, so the next readFolderInfo
        // fetches a fresh listing.
        if (strFNr != m_strFNumber)
        {
          m_bFirstReadFolderInfo = true;
          m_strFNumber = strFNr;
        }
      }
      //------------------------------------
      try
      {
        m_CommandFile = null;
      }
      catch (System.Exception ex)
      {
        LogMonitor(1016, " --- extractDeviceIDFileZMDM: " + ex.Message);
        LogMonitor(-1016, ex.Message);
      }

      return iRetValue;
    } //extractDeviceIDFileZMDM(


    //------------------------------
    //- folder folder content
    //- specified by Path
    //------------------------------
    private bool DevicePathExist(string strFolderToBeChecked)
    {
      // Only folder header entries are searched, by exact path match; with an empty listing every
      // path is missing.
      int iNrOfFolders = m_genCurrentFileList.Where(qCurrentFileList => qCurrentFileList.enCtrl == TenFileDataCtrlInfo._enFDCFolderStarted)
                                            .Where(qCurrentFileList => qCurrentFileList.strFolder == strFolderToBeChecked)
                                            .Count();

      if (iNrOfFolders > 0)
      {
        return true;
      }

      return false;
    } //DevicePathExist(

    /// <summary>
    /// Must be called before browsing with getFirstItem or getNextItem.
    /// </summary>
    public void setAccessManager(  CAccessAuthorisation AuthorisationHandler)
    {
      m_AccessAuthorisation = AuthorisationHandler;
    }

    //-----------------------------
    //- reset ListBox with new
    //- content from the device
    //-----------------------------
    public int readFolderInfo()
    {
      // Rebuilds the parsed listing: requests a new listing file from the device when one is
      // needed, otherwise reuses the stored file, then parses it into m_genCurrentFileList.
      // Returns 0, a transfer code, or a parse code such as -1051 or -1022.
      int iRetValue = 0;
      TResultMessage res = new TResultMessage(true);

      m_ActiveFolderList.Clear();
      m_iItem = 0;

      // The static list is emptied on every call, even when the stored file is reused.
      m_genCurrentFileList.Clear();
      if ((isFirstReadFolderInfo()) || (String.IsNullOrEmpty(m_strDevDirSpec)))
      {
        try
        {
          // A stale listing file is deleted before requesting a new one; a failed delete is only
          // logged.
          if (!String.IsNullOrEmpty(m_strDevDirSpec) && File.Exists(m_strDevDirSpec))
          {
            File.Delete(m_strDevDirSpec);
          }
        }
        catch (Exception ex)
        {
          LogMonitor(-1030, " --- Delete DeviceDiretory file failed: " + ex.Message);
          LogMonitor(-1030, " --- Trying to receive the file from device and create new work file.");
        }

        // Emptied so a failed request cannot leave the old path in use.
        m_strDevDirSpec = "";

        m_CommandFile = new CCommandFile(CCommandFile.TenQNXCommand.CMD_getDevFolderInfo, "", "", m_GlobalString.strTempWorkingDir);

        m_strActualAction = m_CommandFile.getActualActionText;
        m_iActualAction = m_CommandFile.getActualActionID;

        LogMonitor(999, "Command: READ DEVICE FOLDER INFO");

        LogMonitor(999, " --- read Current File List, path:" + m_CurrentDir.Path);
        // The command sends a request and receives the listing file into the temp folder.
        iRetValue = transmitFileZModem();
        if (iRetValue == 0)
        {
          // The received file becomes the stored listing only on full success.
          m_strDevDirSpec = m_strFileReceived;
        }
        LogMonitor(999, " --- Result: " + iRetValue.ToString());


        m_CommandFile = null;
      }

      // On a stop code (±98) the partly received listing is deleted.
      if (Math.Abs(iRetValue) == 98)
      {
        deleteFile(m_strFileReceived);
      }

      if (iRetValue == 0)
      {
        if (!String.IsNullOrEmpty(m_strDevDirSpec))
        {
          // Cleared before parsing, so a listing that parses is reused on the next call.
          m_bFirstReadFolderInfo = false;
          LogMonitor(999, " --- read Current File List");

          LogMonitor(999, " --- read Current File List, path:" + m_CurrentDir.Path);

          res = readCurrentFileList(m_strDevDirSpec);
          iRetValue = res.iValue;
          if (!res.bSuccess)
          {
            // A listing that fails to parse is deleted, so the next call finds the file missing
            // and requests a new one.
            deleteFile(m_strDevDirSpec);
            Log(res.iValue, res.strMessage);
          }
        }
      } //if(iRetValue == 0)

      return iRetValue;
    } //readFolderInfo()

    //-----------------
    //- delete file
    //-----------------
    private int deleteFile(string strFileSpec)
    {
      // Returns 0 also when the path is empty or the file is absent; -1030 only when the delete
      // throws.
      int iRetValue = 0;

      try
      {
        if (!String.IsNullOrEmpty(strFileSpec) && File.Exists(strFileSpec))
        {
          File.Delete(strFileSpec);
        }
      }
      catch (Exception ex)
      {
        iRetValue = -1030;
        LogMonitor(iRetValue, " --- Delete file failed: " + ex.Message);
      }

      return iRetValue;
    } //deleteFile

    //----------------------
    //- Delete Last File
    //----------------------
    public void deleteDeviceDirectoryFile()
    {
      // Removes the stored listing file; the path stays set, so the next readFolderInfo sees a
      // missing file and requests a new listing.
      if (String.IsNullOrEmpty(m_strDevDirSpec))
      {
        return;
      }

      try
      {
        if (!String.IsNullOrEmpty(m_strDevDirSpec) && File.Exists(m_strDevDirSpec))
        {
          File.Delete(m_strDevDirSpec);
        }
      }
      catch (Exception ex)
      {
        LogMonitor(-1030, " --- Delete DeviceDiretory file failed: " + ex.Message);
        LogMonitor(-1030, " --- Trying to receive the file from device and create new work file.");
      }
    } //deleteDeviceDirectoryFile()

    //-------------------------
    //- check if first access
    //-------------------------
    private bool isFirstReadFolderInfo()
    {
      // True when the flag is set or the stored file is missing or cannot be checked. An empty
      // path sets the flag but returns false; readFolderInfo still fetches in that case because it
      // checks the empty path itself.
      if (m_bFirstReadFolderInfo)
      {
        return true;
      }

      if (String.IsNullOrEmpty(m_strDevDirSpec))
      {
        m_bFirstReadFolderInfo = true;
        return false;
      }

      try
      {
        if (File.Exists(m_strDevDirSpec) == false)
        {
          return true;
        }
      }
      catch (Exception)
      {
        return true;
      }

      return m_bFirstReadFolderInfo;
    } //isFirstReadFolderInfo

    //-------------------------
    //- number of items
    //- to be accessed
    //-------------------------
    public int getNrOfListItems()
    {
      // Returns the number of entries in the current folder without its header entry, e.g. 5
      // entries give 4, or -1062 without a folder path or -1061 with an empty listing.
      int iRetValue = -1;

      if (m_genCurrentFileList == null)
      {
        iRetValue = -1060;
        LogMonitor(iRetValue, Resource1.IDM_E_NOLISTOFDEVICECONTENT);
        return iRetValue;
      }

      if (string.IsNullOrEmpty(m_CurrentDir.Path))
      {
        iRetValue = -1062;
        LogMonitor(iRetValue, Resource1.IDM_W_NOWORKINGFOLDERSET);
        return iRetValue;
      }

      if (m_genCurrentFileList.Count == 0)
      {
        iRetValue = -1061;
        LogMonitor(iRetValue, Resource1.IDM_W_LISTOFDEVCONTENTEMPTY);
        return iRetValue;
      }

      if (m_ActiveFolderList == null)
      {
        iRetValue = -1061;
        LogMonitor(iRetValue, Resource1.IDM_W_LISTOFDEVCONTENTEMPTY);
        LogMonitor(1061, "ActiveFolderList is 'null'");
        return iRetValue;
      }


      // An active list with at most one entry is rebuilt first, as path changes clear it.
      int iItems = m_ActiveFolderList.Count() - 1;
      if (!String.IsNullOrEmpty(m_CurrentDir.Path) && (iItems <= 0))
      {
        getFirstItem();
      }

      iRetValue = m_ActiveFolderList.Count() - 1;
      LogMonitor(999, " ->  Number of items in the folder : " + iRetValue.ToString());
      return iRetValue;
    } //getNrOfListItems()

    //----------------------------------
    //- Returne Name of the first File
    //- withing the actual folder
    //----------------------------------
    public string getFirstItem()
    {
      // Rebuilds the active list for m_CurrentDir and returns the first name IsFreeFolder allows.
      // Returns "" when the folder has no entries or only its header entry.
      string strItem = "";

      if (m_ActiveFolderList == null)
      {
        return strItem;
      }

      m_ActiveFolderList.Clear();
      m_iItem = 0;

      IEnumerable<TFileData> PreviousDirectory = m_genCurrentFileList;
      // Exact string match against the stored path, so "/ffsapp" does not match entries stored
      // under "/ffsapp/".
      PreviousDirectory = PreviousDirectory.Where(qCurrentFileList => qCurrentFileList.strFolder == m_CurrentDir.Path);
      m_ActiveFolderList = PreviousDirectory.ToList();
      LogMonitor(999, "getFirstItem from: " + m_CurrentDir.Path + "; Count: " + m_ActiveFolderList.Count().ToString());


      if (m_ActiveFolderList.Count() <= 0)
      {
        return strItem;
      }

      if (m_ActiveFolderList.Count() == 1)
      {
        strItem = "";
        return strItem;
      }

      // Entry 0 is the folder header, so the first real item is at index 1.
      m_iItem = 1;            //(0 is A current Directory)

      strItem = m_ActiveFolderList[m_iItem].strName;

      // A name the access check rejects is passed over through getNextItem.
      if (!m_AccessAuthorisation.IsFreeFolder(strItem))
      {
        strItem = getNextItem();
      }

      return strItem;
    } //getFirstItem

    //-------------------------------------
    //- Returne Name of the next File
    //- within the actual folder
    //-------------------------------------
    public string getNextItem()
    {
      // Advances the cursor until IsFreeFolder allows the name. At the end it returns "" and
      // leaves the cursor at Count, so the per-item getters also return "".
      string strItem = "";

      if (m_ActiveFolderList == null)
      {
        return strItem;
      }

      //------------------
      //- skip folders
      //------------------
      do
      {
        // At the end a break leaves the loop without calling the access check for "".
        if (m_iItem >= m_ActiveFolderList.Count())
        {
          break;
        }

        m_iItem++;

        if (m_iItem >= m_ActiveFolderList.Count())
        {
          strItem = "";
          break;
        }

        strItem = m_ActiveFolderList[m_iItem].strName;
      }
      while (!m_AccessAuthorisation.IsFreeFolder(strItem));

      return strItem;
    } //getNextItem

    //-------------------------
    //- Check if a File-Item
    //-------------------------
    public bool isFile()
    {
      // True for any entry that is not a directory, including links and special files; false when
      // the cursor is past the end.
      bool bRetValue = false;

      if (m_ActiveFolderList == null)
      {
        return bRetValue;
      }

      if (m_iItem >= m_ActiveFolderList.Count())
      {
        return bRetValue;
      }

      bRetValue = !(m_ActiveFolderList[m_iItem].enFileType == TenQNXFileType._enDirectory);
      return bRetValue;
    } //isFile()

    //------------------------
    //- File Date and Time
    //------------------------
    public string getFileTime()
    {
      // Returns only the formatted date part of the entry.
      string strItem = "";

      if (m_ActiveFolderList == null)
      {
        return strItem;
      }

      if (m_iItem >= m_ActiveFolderList.Count())
      {
        return strItem;
      }

      strItem = m_ActiveFolderList[m_iItem].strFileDate;
      return strItem;
    } //getFileTime()

    //--------------
    //- File-Name
    //--------------
    public string getFileName()
    {
      // Returns "" for the folder header entry at index 0, whose name is empty.
      string strItem = "";

      if (m_ActiveFolderList == null)
      {
        return strItem;
      }

      if (m_iItem >= m_ActiveFolderList.Count())
      {
        return strItem;
      }

      strItem = m_ActiveFolderList[m_iItem].strName;
      return strItem;
    } //getFileName()

    //------------------
    //- File-Type
    //------------------
    public string getFileType()
    {
      // Returns "ftFile", "ftDirectory" or "ftUndefined" as set by the parser.
      string strItem = "";

      if (m_ActiveFolderList == null)
      {
        return strItem;
      }

      if (m_iItem >= m_ActiveFolderList.Count())
      {
        return strItem;
      }

      strItem = m_ActiveFolderList[m_iItem].strFileType;

      return strItem;
    } //getFileType()

    //---------------
    //- File-Size
    //---------------
    public string getFileSize()
    {
      // Returns the size text as it stood in the listing, without conversion.
      string strItem = "";

      if (m_ActiveFolderList == null)
      {
        return strItem;
      }

      if (m_iItem >= m_ActiveFolderList.Count())
      {
        return strItem;
      }

      strItem = m_ActiveFolderList[m_iItem].strFileSize;
      return strItem;
    } //getFileSize()

    //-------------------
    //- clear file data
    //-------------------
    private void clearFileData(ref TFileData _FileData)
    {
      // Needed because the parser reuses one struct for every line; each Add stores a copy, so
      // stale fields would otherwise carry over.
      _FileData.strFolder = "";
      _FileData.enCtrl = TenFileDataCtrlInfo._enFDCcleared;
      _FileData.strName = "";
      _FileData.strFileDate = "";
      _FileData.strFileTime = "";
      _FileData.strFileSize = "";
      _FileData.strFileType = "";
      _FileData.strAttributes = "";
      _FileData.enFileType = TenQNXFileType._enCleared;
    } //clearFileData

    //--------------------
    //- read folder data
    //--------------------
    private TResultMessage readCurrentFileList(string strDevDirFile)
    {
      // Parses a listing file into m_genCurrentFileList. A line starting with "/" opens a folder
      // block, following lines are entries of it, a blank line ends the block, and "total" and
      // marker lines are skipped. Returns -1022 for a missing file, 1016 when it cannot be opened,
      // -1051 for a corrupt listing.
      TResultMessage res = new TResultMessage();

      res.clear();
      if (String.IsNullOrEmpty(strDevDirFile))
      {
        return res;
      }

      // A missing file is a failure; an empty path returns the cleared result unchanged.
      if (File.Exists(strDevDirFile) == false)
      {
        res.bSuccess = false;
        res.iValue = -1022;
        res.strMessage = Resource1.IDM_E_DIRLISTINGFAILED;
        return res;
      }

      StreamReader fsInFile;

      try
      {
        fsInFile = new StreamReader(strDevDirFile);
      }
      catch (Exception ex)
      {
        res.bSuccess = false;
        res.iValue = 1016;
        res.strMessage = ex.Message;

        return res;
      }

      string strLine;
      string strPrevious = null;

      string[] strSplit = null;
      string strData = ":";
      char[] charSeparator = new char[] { ':' };

      // With a maximum count of 1 Split returns the whole line as its only element, so a folder
      // name containing ':' is kept whole.
      int count = 1;

      TFileData FileData = new TFileData();

      CDeviceFolder DevFolder = new CDeviceFolder();


      //------------------------
      //- read all known files
      //------------------------
      res.clear();
      bool bStart = false;
      bool bEnd = false;
      // Parsing stops at the first line extractFileData rejects.
      while (((strLine = fsInFile.ReadLine()) != null) && res.bSuccess)
      {
        if (strLine.StartsWith("StartDeviceDirectoryListing"))
        {
          bStart = true;
          continue;
        }
        else if (strLine.StartsWith("EndDeviceDirectoryListing"))
        {
          bEnd = true;
          continue;
        }
        else if (strLine.StartsWith("total") )
        {
          continue;
        }
        else if (strLine.Length == 0)
        {
          // After a blank line, entry lines are not assigned to a folder until the next header
          // line.
          strPrevious = null;
          continue;
        }

        clearFileData(ref FileData);

        if (strLine.StartsWith("/"))
        {
          strSplit = strLine.Split(charSeparator, count);

          int idx = strSplit[0].Length;
          if (strSplit[0].EndsWith(strData))
          {
            // Removes the trailing colon of a header, e.g. "/ffsapp/firmware:" gives the folder
            // "/ffsapp/firmware".
            strSplit[0] = strSplit[0].Remove(idx - 1, 1);
          }

          FileData.strFolder = strSplit[0];
          FileData.strName = "";
          FileData.strFileType = "ftDirectory";
          FileData.enFileType = TenQNXFileType._enDirectory;
          FileData.enCtrl = TenFileDataCtrlInfo._enFDCFolderStarted;

          strPrevious = strSplit[0];
          // Ticks the folder off the expected list, if it is one of them.
          DevFolder.check(strPrevious);
        }
        else if (!String.IsNullOrEmpty(strPrevious))
        {
          FileData.enCtrl = TenFileDataCtrlInfo._enFDCFolderContent;
          FileData.strFolder = strPrevious;
          // Entry lines inherit the folder of the most recent header line.
          res = extractFileData(strLine, ref FileData);
        }

        // A rejected line is not added, and its result ends the loop.
        if (res.bSuccess)
        {
          m_genCurrentFileList.Add(FileData);
        }


      } //while
      fsInFile.Close();

      if (res.bSuccess)
      {
        // A missing expected folder marks the listing corrupt with -1051.
        if (!DevFolder.isAllFound)
        {
          res.iValue = -1051;
          res.strMessage = Resource1.IDM_I_DEVFOLDERFILECORRUPTED;
        }
        else if ((bStart && bEnd == false) || (bStart == false && bEnd))
        {
          res.iValue = -1051;
          res.strMessage = Resource1.IDM_I_DEVFOLDERFILECORRUPTED;
        }
      }
      return res;
    } //readCurrentFileList

    /// <summary>
    /// Writes the parsed listing as a ';'-separated file, by default CurrentFileList.csv in the
    /// temp working folder, with a "-;-;-;-;-;-" row before each folder header. Returns 1016 with
    /// the message when the file cannot be created.
    /// </summary>
    public TResultMessage typeCurrentFileList(string strFileFolder, string strFileName)
    {
      TResultMessage res = new TResultMessage(true);

      res.clear();

      if (String.IsNullOrEmpty(strFileFolder))
      {
        strFileFolder = m_GlobalString.strTempWorkingDir;
      }
      if (String.IsNullOrEmpty(strFileName))
      {
        strFileName = "CurrentFileList.csv";
      }

      // A backslash is added when the folder ends in neither separator, e.g. "C:\temp" gives
      // "C:\temp\CurrentFileList.csv".
      if (!strFileFolder.EndsWith("\\") && !strFileFolder.EndsWith("/"))
      {
        strFileFolder = strFileFolder + "\\";
      }

      string strLogFileSpec = strFileFolder + strFileName;

      System.IO.StreamWriter m_myFile;

      try
      {
        m_myFile = System.IO.File.CreateText(strLogFileSpec);
      }
      catch (Exception ex)
      {
        res.iValue = 1016;
        res.strMessage = ex.Message;
        return res;
      }

      //----------------------------
      if (m_myFile == null)
      {
        res.iValue = -3;
        return res;
      }

      //-----------------
      string str = "";
      str = "FileType";
      str = str + ";" + "Folder";
      str = str + ";" + "Name";
      str = str + ";" + "Size";
      str = str + ";" + "Date";
      str = str + ";" + "Time";
      m_myFile.WriteLine(str);

      //----------------
      //- List of Files
      //----------------
      foreach (TFileData str_item in m_genCurrentFileList)
      {
        if (str_item.enCtrl == TenFileDataCtrlInfo._enFDCFolderStarted)
        {
          m_myFile.WriteLine("-;-;-;-;-;-");
        }

        str = str_item.strFileType;
        str = str + ";" + str_item.strFolder;
        str = str + ";" + str_item.strName;
        str = str + ";" + str_item.strFileSize;
        str = str + ";" + str_item.strFileDate;
        str = str + ";" + str_item.strFileTime;

        m_myFile.WriteLine(str);
      }

      m_myFile.Close();

      return res;
    }

    /// <summary>
    /// Splits one entry line on spaces. Fewer than 8 fields is corrupt (-1051); more than 8 is
    /// logged but accepted, as a name with spaces yields extra fields.
    /// </summary>
    private TResultMessage extractFileData(string strLine, ref TFileData FileData)
    {
      TResultMessage res = new TResultMessage(true);

      if (strLine.StartsWith("StartDeviceDirectoryListing") || strLine.StartsWith("EndDeviceDirectoryListing") )
      {
        return res;
      }

      //----------------
      char[] charSeparator = new char[] { ' ' };
      string[] StrSpl = null;
      StrSpl = strLine.Split(charSeparator
                            , StringSplitOptions.RemoveEmptyEntries);
      //-----------------
      int iCount = StrSpl.Count();


      if (iCount < 8)
      {
        res.iValue = -1051;
        res.strMessage = Resource1.IDM_I_DEVFOLDERFILECORRUPTED;

        LogMonitor(res.iValue, Resource1.IDM_I_DEVFOLDERFILECORRUPTED);

        return res;
      }

      // The name is taken from the line text after field 6 below, so a name with spaces is still
      // kept whole.
      if (iCount > 8)
      {
        LogMonitor(999, ">>> invalid filename: " + strLine);
      }

      //-------
      //- type
      //-------
      FileData.strAttributes = StrSpl[0];
      // The size is taken from a fixed position, so extra fields from a name with spaces do not
      // shift it. Index 3 is the size.
      FileData.strFileSize = StrSpl[3];
      FileData.strFileType = "ftUndefined";
      // The attribute field is never empty because empty split entries are removed; its first
      // character selects the type.
      switch (FileData.strAttributes.Substring(0, 1))
      {
        case "-": FileData.enFileType = TenQNXFileType._enRegular; FileData.strFileType = "ftFile"; break;
        case "b": FileData.enFileType = TenQNXFileType._enBlockSpecial; break;
        case "c": FileData.enFileType = TenQNXFileType._enCharacterSpecial; break;
        case "d": FileData.enFileType = TenQNXFileType._enDirectory; FileData.strFileType = "ftDirectory"; break;
        case "p": FileData.enFileType = TenQNXFileType._enFIFO; break;
        case "l": FileData.enFileType = TenQNXFileType._enSymbolicLink; break;
        case "n": FileData.enFileType = TenQNXFileType._enNamedSpecial; break;
        case "s": FileData.enFileType = TenQNXFileType._enSocketSpecial; break;
        default: FileData.enFileType = TenQNXFileType._enUndefined; break;
      }
      //--------------------
      TDateTime dt = buildFileTime(StrSpl[5], StrSpl[4], StrSpl[6]);
      FileData.strFileDate = dt.strDate;
      FileData.strFileTime = dt.strTime;

      //----------------------
      int idx = strLine.IndexOf(StrSpl[6]) + StrSpl[6].Length + 1;
      // The name starts one character past the first occurrence of field 6 in the line, e.g. after
      // "10:30 " the rest "app.bin" or "my file.txt".
      FileData.strName = strLine.Substring(idx, strLine.Length - idx);
      return res;
    }//extractFileData()



    /// <summary>
    /// Listings show the time for recent files and the year for older ones. When a time is shown,
    /// the year is guessed as the current year, or the previous year if that date would lie in the
    /// future. Unparseable dates give "00.00.0000" and "00:00".
    /// </summary>
    private TDateTime buildFileTime(string strDay, string strMonth, string strYearTime)
    {
      TDateTime dt;

      string strDateTime = "";
      string strTime = "";
      string strYear = "";
      if (strYearTime.IndexOf(":") > 0)
      {
        DateTime d = DateTime.Now.AddMonths(-6);
        strYear = DateTime.Now.Year.ToString();
        DateTime dCheck;
        // The check parses day, month and year run together, e.g. "15Jan2024", with the current
        // culture; a date after now is moved to the previous year.
        if (DateTime.TryParse(strDay + strMonth + strYear, out dCheck) && (dCheck > DateTime.Now))
        {
          strYear = DateTime.Now.AddYears(-1).Year.ToString();
        }

        strTime = strYearTime;
      }
      else
      {
        strTime = "00:00";
        strYear = strYearTime;
      }

      DateTime fileDate = new DateTime();

      // Day, month and year are joined without separators and followed by the time, e.g.
      // "15Jan2024 10:30", then parsed with the current culture.
      strDateTime = strDay + strMonth + strYear + " " + strTime;

      bool bError = false;
      try
      {
        fileDate = DateTime.Parse(strDateTime);
      }
      catch (ArgumentNullException)
      {
        bError = true;
      }
      catch (FormatException)
      {
        bError = true;
      }


      if (bError == false)
      {
        // Output uses the current culture's short date and time formats.
        dt.strDate = string.Format(@"{0}", fileDate.ToShortDateString());
        dt.strTime = string.Format(@"{0}", fileDate.ToShortTimeString());
      }
      else
      {
        dt.strDate = "00.00.0000";
        dt.strTime = "00:00";
      }

      return dt;
    }//buildFileTime


    //-- Message Logging
    public void setLogFile(CLogFile pLogFile)
    {
      // A null argument keeps the previous log file.
      if (pLogFile != null)
      {
        m_pLogToFile = pLogFile;
      }
    }

    /// <summary>
    /// Writes straight to the log file; nothing happens when none is set.
    /// </summary>
    public void LogToFile(string strMsg)
    {
      if (m_pLogToFile != null)
      {
        m_pLogToFile.Log(strMsg);
      }
    }

    /// <summary>
    /// Called after each transfer so the messages gathered by LogToMemory reach the log file.
    /// </summary>
    public void printMemoryToFile()
    {
      if (m_pLogToFile != null)
      {
        m_pLogToFile.printMemoryToFile();
      }
    }

    /// <summary>
    /// The assignment is logged before the handler is replaced; null is accepted and turns the
    /// handler off.
    /// </summary>
    public void setMsgHandler(CMsgHandler newMsgHandler)
    {
      if (newMsgHandler != null)
      {
        LogToFile("... assignment: m_MsgHandler = newMsgHandler;");
      }
      else
      {
        LogToFile("... !!! newMsgHandler is NOT DEFINED");
      }

      m_MsgHandler = newMsgHandler;
    }

    /// <summary>
    /// Log prints to the console only in modes 5 and 6; mode 4 sends messages only to the message
    /// handler.
    /// </summary>
    public long lOpMode { set { m_lOpMode = value; } }
    public void setOperationConsole() { m_lOpMode = 5; }
    public void setOperationInteractive() { m_lOpMode = 4; }
    public void setOperationConsoleAndInteractive() { m_lOpMode = 6; }

    /// <summary>
    /// Static, so the mode and handler of the last configuring instance apply to all instances.
    /// </summary>
    private static void Log(int iID, string strMsg)
    {
      if ((m_lOpMode == 5) || (m_lOpMode == 6))
      {
        Console.WriteLine(strMsg);
      }

      if (m_MsgHandler != null)
      {
        m_MsgHandler.Log(iID, strMsg);
      }
    } //Log()

    /// <summary>
    /// Messages are buffered in the log file object until printMemoryToFile runs; id 0 with an
    /// empty text is dropped.
    /// </summary>
    private static void LogToMemory(int iID, string strMsg)
    {
      if ((iID == 0) && String.IsNullOrEmpty(strMsg))
      {
        return;
      }

      if (m_pLogToFile != null)
      {
        m_pLogToFile.memorize(iID.ToString() + ", " + strMsg);
      }

      if (LogAll == TenLogging.enON)
      {
        Log(iID, strMsg);
      }
    }
    /// <summary>
    /// Same as LogToMemory but written to the log file at once instead of being buffered.
    /// </summary>
    private static void LogMonitor(int iID, string strMsg)
    {
      if ((iID == 0) && String.IsNullOrEmpty(strMsg))
      {
        return;
      }

      if (m_pLogToFile != null)
      {
        m_pLogToFile.Log(iID.ToString() + ", " + strMsg);
      }

      if (LogAll == TenLogging.enON)
      {
        Log(iID, strMsg);
      }
    }//LogMonitor

    //------------------
    //- stop requests
    //------------------
    public static bool bUserCancelRequest
    {
      // A cancel set before a transfer is lost, since resetTransmissionControls clears it when
      // each phase starts.
      get
      {
        return m_bUserCancelRequest;
      }
      set
      {
        m_bUserCancelRequest = value;
      }
    }

    private void resetTransmissionControls()
    {
      // Must run before each transfer phase; restarting the idle timer here keeps an earlier idle
      // period from counting as a timeout.
      m_enCommStateBuffered = TenCommState._enCS_none;
      m_TimeTransmsnStart = System.DateTime.Now;
      m_bUserCancelRequest = false;
      m_bCommTimeout = false;
      m_enCommState = TenCommState._enCS_none;
      m_enTrmState = TenTrmStateCtrl._enTRM_none; ;
      m_iRcvFileSize = 0;
      m_lDataRcvd = 0;
      m_lDataSent = 0;
      m_lZMDMSend_Size = 0;
      m_bOnReceiving = false;
      m_bOnSending = false;
      m_bCommandFileInProgress = false;
    }

    private void button1_Click(object sender, EventArgs e)
    {
      System.Media.SystemSounds.Hand.Play();
    }

    //==========
    //- SuperCom event handling
    //==========
    public class CMYSCOM : TSCom
    {
      /// <summary>
      /// Passes the port id and IntPtr.Zero to the library base class; the event overrides below
      /// feed the static state of the outer class.
      /// </summary>
      public CMYSCOM(int CommId) : base(CommId, IntPtr.Zero)
      {
      }

      /// <summary>
      /// On a protocol trigger with no job running, starts the matching transfer: ZMODEM and Kermit
      /// start a receive, the extended XMODEM trigger starts a 64K XMODEM transmit with an empty
      /// file name. A user trigger logs the trigger bytes.
      /// </summary>
      public void Project_OnComm(OnCommEventArgs e)
      {
        if ((e.EventCode & OnCommEventCode.SCOMM_EV_TRIGGER) == OnCommEventCode.SCOMM_EV_TRIGGER)
        {
          TriggerSignaled iTrigger = TriggerSignaled;
          if (iTrigger != 0)
          {
            // Holds JobProcessing; a running job blocks every automatic start below.
            bool bStop = CRJVCommSerial.AppSCom.JobProcessing;

            if ((bStop == false) && (iTrigger == SYRAVIO.Comm.TriggerSignaled.SCOMM_TRIGGER_IS_ZMODEM))
            {
              CRJVCommSerial.AppSCom.AsciiFileName = "";
              CRJVCommSerial.AppSCom.Protocol = SYRAVIO.Comm.Protocol.PROTOCOL_ZMODEM;
              CRJVCommSerial.AppSCom.FileReceive = true;//Receive file
              return;
            }

            if ((bStop == false) && (iTrigger == SYRAVIO.Comm.TriggerSignaled.SCOMM_TRIGGER_IS_KERMIT))
            {
              CRJVCommSerial.AppSCom.AsciiFileName = "";
              CRJVCommSerial.AppSCom.Protocol = SYRAVIO.Comm.Protocol.PROTOCOL_KERMIT;
              CRJVCommSerial.AppSCom.FileReceive = true;//Receive file
              return;
            }

            if ((bStop == false) && (iTrigger == SYRAVIO.Comm.TriggerSignaled.SCOMM_TRIGGER_IS_EXMODEM))
            {
              CRJVCommSerial.AppSCom.AsciiFileName = "";
              CRJVCommSerial.AppSCom.Protocol = SYRAVIO.Comm.Protocol.PROTOCOL_XMODEM_64K;
              CRJVCommSerial.AppSCom.FileTransmit = true;//Send file

              return;
            }


            if (iTrigger == SYRAVIO.Comm.TriggerSignaled.SCOMM_TRIGGER_IS_USER)
            {
              byte[] byTriggerVar = CRJVCommSerial.AppSCom.Trigger;
              CRJVCommSerial.LogToMemory(999, "    Data=[" + SYRAVIO.Comm.SuperCom.ByteArrayToString(byTriggerVar) + "]");
            }
          }
        }
      }

      /// <summary>
      /// The base handler runs first, then the trigger handling.
      /// </summary>
      protected override void OnComm(OnCommEventArgs e)
      {
        base.OnComm(e);

        Project_OnComm(e);
      }

      /// <summary>
      /// Translates library file events into the outer class's state: 5 announces an incoming file
      /// with name and size, 8 starts a send, 1 and 0 carry byte counts, 6 ends a receive, 2 is a
      /// user break, 10 marks the queue as finished.
      /// </summary>
      protected override void OnFile(OnFileEventArgs e)
      {
        base.OnFile(e);

        int iAction = e.Action;

        switch (iAction)
        {
          case 5: //_resumeFile
            CRJVCommSerial.m_enCommState = CRJVCommSerial.TenCommState._enCS_receiving;

            //---------------------
            //- Matching filename
            //---------------------
            CRJVCommSerial.m_strFileReceived = e.FileName;
            CRJVCommSerial.m_iRcvFileSize = e.FileData.FileSize;
            CRJVCommSerial.m_FileDate = e.FileDateTime;
            break;

          case 8: //_transmitFile
            CRJVCommSerial.m_enCommState = CRJVCommSerial.TenCommState._enCS_transmitting;
            CRJVCommSerial.m_lZMDMSend_Size = CRJVCommSerial.AppSCom.FileSize;
            break;

          case 1: //_received    ---> e.fileName is empty
            CRJVCommSerial.m_lDataRcvd = e.Data;
            CRJVCommSerial.m_bOnReceiving = true;
            break;

          case 0: //_transmitted  ---> e.fileName is filled
            CRJVCommSerial.m_lDataSent = e.Data;
            CRJVCommSerial.m_bOnSending = true;
            break;

          case 6: //receiveFinished
            CRJVCommSerial.m_enCommState = CRJVCommSerial.TenCommState._enCS_receiveFinished;
            break;

          case 2: //userBreak (fileName Empty)
            CRJVCommSerial.m_enCommState = CRJVCommSerial.TenCommState._enCS_UserBreak;
            break;

          case 10: //queueFinishied
            // OR keeps the earlier state, e.g. receiveFinished|QueueFinished, which the stop test
            // needs.
            CRJVCommSerial.m_enCommState |= CRJVCommSerial.TenCommState._enCS_QueueFinished;
            break;

          default: break;
        }

        // While a cancel or timeout is pending and neither UserBreak nor QueueFinished has been
        // seen, RetCode 0 is returned to the library; otherwise RetCode is 1.
        if ((CRJVCommSerial.m_bUserCancelRequest == true) || (CRJVCommSerial.m_bCommTimeout == true))
        {
          if (((CRJVCommSerial.m_enCommState & CRJVCommSerial.TenCommState._enCS_UserBreak) != CRJVCommSerial.TenCommState._enCS_UserBreak) &&
              ((CRJVCommSerial.m_enCommState & CRJVCommSerial.TenCommState._enCS_QueueFinished) != CRJVCommSerial.TenCommState._enCS_QueueFinished))
          {
            e.RetCode = 0;
            return;
          }
        }//if

        e.RetCode = 1;
      }//OnFile

      protected override void OnConnect(OnConnectEventArgs e)
      {
        base.OnConnect(e);

        short iCode = e.Action;

        // RetCode 0 while a cancel or timeout is pending, otherwise 1.
        if ((CRJVCommSerial.m_bUserCancelRequest == true) || (CRJVCommSerial.m_bCommTimeout == true))
        {
          e.RetCode = 0;
          return;
        }

        e.RetCode = 1;
      }//OnConnect

      /// <summary>
      /// Only the base handler acts on data packets.
      /// </summary>
      protected override void OnDataPacket(OnDataPacketEventArgs e)
      {
        base.OnDataPacket(e);

        OnDataPacketEventCode iCode = e.Action;
      }
    }//class CMYSCOM
  }//class
  //==========
}//namespace
