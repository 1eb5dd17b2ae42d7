/*
 * Gathers the constants and process-wide settings the program shares: result codes, remote folder
 * and file names, command words, command action IDs and log file defaults. The public static
 * fields are mutable settings, filled from the configuration file by CSomeTools and read by
 * CLogFile and CMsgHandler. The static properties give read-only access to three of them. Because
 * the fields are public, any code can change them, and every reader sees the change at once.
 */
using System.Net;

namespace SyvaLin.GeneralUtilities
{
    public class CRJVResources
    {
        /// <summary>
        /// Starts as enIPAMnone. The configuration values DEVADDR and FIXED select the other two
        /// modes, and any other value leaves the current mode.
        /// </summary>
        public enum TenIPAddressMode
        {
            enIPAMnone,
            enIPAMfixed,
            enIPAMdevaddr
        }

        /// <summary>
        /// NOERROR and SUCCESS share the value 0, and the logging code compares results against
        /// SUCCESS; the error codes here are negative.
        /// </summary>
        public const int NOERROR = 0;
        public const int SUCCESS = 0;
        public const int GENERALERROR = -1;

        public const int FILENOTSPECIFIED = -2;
        public const int FILENOTAVAILABLE = -3;
        public const int FILENOTACCESSIBLE = -4;

        public const int PARAMSIZEEXCEEDED = -5;

        public const int WRITINGTOFILEFAILED = -6;

        public const int FILESPECMISING = -21;
        public const int FSPECDEVIDMISSING = -22;

        public const int APPLICATIONFILENOTACCESSIBLE = -23;
        public const int DEVIDFILENOTACCESSIBLE = -24;

        public const string DEFAULT_SFTPUSER = "filetransfer";
        public const string DEFAULT_SFTPPASSWORD = "";

        public const string BASICIPADDR = "192.168.1.2";

        public const string CUSTOM_FOLDER = "ffsdata";
        public const string DEFAULT_FOLDER = "ffsapp";
        public const string SEND_FOLDER = "filetransfer";
        /// <summary>
        /// The remote transfer folder. TRANSFERTAGSPEC and RESULTFILE below are this path followed
        /// by TRANSFERTAG and RESULTFILENAME.
        /// </summary>
        public const string DEFAULTSENDPATH = "/rfsdata/sftp/filetransfer/";

        public const string TRANSFERTAG = "transfer.lock";
        public const string TRANSFERTAGSPEC = "/rfsdata/sftp/filetransfer/transfer.lock";

        /// <summary>
        /// Written by parseCfgLine and read through IPAddressMode.
        /// </summary>
        public static TenIPAddressMode m_IPAddressMode = TenIPAddressMode.enIPAMnone;
        /// <summary>
        /// parseCfgLine stores a string here only after IPAddress.Parse accepted it; it stays empty
        /// when the configuration gives none.
        /// </summary>
        public static string local_IPAddress = "";

        public static TenIPAddressMode IPAddressMode
        {
            get
            {
                return m_IPAddressMode;
            }
        }
        public static string IPAddress
        {
            get
            {
                return local_IPAddress;
            }
        }
        public static bool bWriteLogFile
        {
            get
            {
                return local_bWriteLogFile;
            }
        }
        public const string USER_CUSTOMFOLDER = "Custom-Folder";
        public const string USER_DEFAULTFOLDER = "Default-Folder";

        public const string DMODFILENAME = "datamodel";
        public const string FIRMWAREFILENAME = "application";
        public const string COMMANDFILENAME = "command";
        public const string COMMANDTERMINATIONFILENAME = "comm_terminated";
        public const string RESULTFILENAME = "result";
        public const string FIRMWAREFOLDER = "firmware";
        public const string APPLICATIONFOLDER = "application";

        public const string RESULTFILE = "/rfsdata/sftp/filetransfer/result";
        public const string CMD_DELETE = "delete";
        public const string CMD_GETDEVFOLDERINFO = "DeviceDirectory";
        public const string CMD_GETDEVIDDATA = "DeviceIdData";
        public const string CMD_READ = "read";
        public const string CMD_WRITE = "write";
        public const string CMD_WRITEMACADDR = "write MACAddress";
        public const string CMD_GETFILE = "getfile";
        public const string CMD_RESTART = "restart";
        public const string CMD_TRANSFER = "transfer";
        public const string CMD_GETSETINGSFILE = "getfile settingsfile";
        public const string RESULT_OPERATIONSUCCESS = "OperationSuccess";

        public const string DEVICEIDFILENAME = "DeviceID";
        public const string DEVICEIDFILEEXT = ".csv";
        /// <summary>
        /// Together with EXTENSIONTEXT, this forms the default log file name that CLogFile uses
        /// when no name is set.
        /// </summary>
        public const string LOGFILENAME = "CALVITECCommLog";
        public const string EXTENSIONTEXT = ".txt";
        public const string EXTENSIONCSV = ".csv";

        public const string TYPE_FILE = "ftFile";
        public const string TYPE_DIRECTORY = "ftDirectory";
        public const string TYPE_UNDEFINED = "ftUndefined";
        /// <summary>
        /// CDirectory uses this separator both as its root path and as the delimiter it trims and
        /// splits on.
        /// </summary>
        public const string DLMFOLDER = "/";
        public const string CURRENTFILELIST = "CurrentFileList";

        public const string COMPORTPREFIX = "COM";
        /// <summary>
        /// Set by the configuration key WriteLogFile. CLogFile uses it to decide whether create
        /// writes a file, and CMsgHandler uses it to show messages with IDs of 100 or more.
        /// </summary>
        public static bool local_bWriteLogFile = false;
        public static string local_strLogFileName = "";
        public static bool local_bZMODEMWriteLogFile = false;
        public static string local_strZMODEMLogFileName = "";
        /// <summary>
        /// Holds 0 to 3 for the HEX, DEC, ASCII and MIXED configuration values; unknown values also
        /// map to 3.
        /// </summary>
        public static int local_iZMODEMLogMode = 3;

        public const string DEVDIRLIST_START = "StartDeviceDirectoryListing";
        public const string DEVDIRLIST_END = "EndDeviceDirectoryListing";

        /// <summary>
        /// Base name and extension of the configuration file that ReadConfigFile looks for beside
        /// the executable.
        /// </summary>
        public const string LOG_CFGFILENAME = "SyvaLin";
        public const string LOG_CFGFILEEXT = ".cfg";
        /// <summary>
        /// Default base name and extension for the ZMODEM log, used when the configured name lacks
        /// them.
        /// </summary>
        public const string LOG_ZMODEMLOGFILE = "P30Zmodem";
        public const string LOG_FILEEXT = ".log";

        public const string APPLHDR_FILENAME = "application";
        public const string APPLHDR_FILEEXTENSION = ".hdr";
        public const string CMD_SPACE = " ";

        public const int MAXWAITONLINEBROKEN = 20;
        public const int INFINITETIME = 9999;


        public const int OP_MODEINTERACTIVE = 4;
        public const int OP_MODECONSOLE = 5;
        public const int OP_MODELOGALL = 6;

        public const int ID_CMDACTION_DELETE = 1;
        public const int ID_CMDACTION_DELCONFIRM = 2;
        public const int ID_CMDACTION_DEVFOLDERINFO = 3;
        public const int ID_CMDACTION_GETIDFILE = 4;
        public const int ID_CMDACTION_RESTART = 5;
        public const int ID_CMDACTION_TRANSFER = 6;
        public const int ID_CMDACTION_READ = 7;
        public const int ID_CMDACTION_WRITE = 8;
        public const int ID_CMDACTION_WRITEMACADDR = 9;
        public const int ID_CMDACTION_NONE = 0;
        /// <summary>
        /// Uses 98, apart from the 0 to 9 range of the other command action IDs.
        /// </summary>
        public const int ID_CMDACTION_TRMQUEUEFINISHED = 98;
    }
}
