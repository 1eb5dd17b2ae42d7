/*
 * Wraps an SFTP client library to talk to a networked device: it holds the device address and
 * credentials, opens and closes one client connection, lists remote directories and walks the
 * listing with a cursor, and moves files both ways under a fixed remote transfer folder. The
 * client, connection state, current remote directory, file listing, log mode and message handler
 * are static, so every instance shares one connection and one listing. The listing cursor, command
 * file and transmission helper belong to each instance. A typical sequence is to set the address
 * and credentials, call SFTPConnect, then list with SFTPgetDirList and step through the listing
 * with SFTPgetFirstItem and SFTPgetNextItem, or build a command file with a provide method and
 * send it with processCommandSftp, and finally call SFTPClose. Failures come back as negative
 * integer codes and are reported through Log, which routes messages by the current operation mode.
 */
using SyvaLin.GeneralUtilities;
using SBSftpCommon;
using SBSimpleSftp;
using SBSocket;
using SBSSHCommon;
using SBSSHKeyStorage;
using SBUtils;
using System;
using System.Collections;
using System.IO;
using System.Net;
using System.Net.NetworkInformation;
using System.Runtime.InteropServices;
using System.Security.Cryptography;
using System.Windows.Forms;

namespace SyvaLin.SFTPCommunication
{
    public class CRJVCommSFTP
    {
        /// <summary>
        /// Default device address, parsed into m_P30IPAddress by InitializeComponent until a setter
        /// replaces it.
        /// </summary>
        private const string m_P30ConnDfltIPAddr = "192.0.0.2";
        private const string m_P30ConnDfltSubNetMask = "255.255.252.0";
        /// <summary>
        /// Target of checkCommPort's ping; setEthernetComParam and setEthernetDeviceAddress also
        /// copy it into parAddress, which SFTPConnect uses.
        /// </summary>
        private System.Net.IPAddress m_P30IPAddress;
        private System.Net.IPAddress m_P30SubNetMask;
        private System.String m_strUserName;
        /// <summary>
        /// Static, so a password set through one instance is seen by every instance until
        /// InitializeComponent or resetSFTPUserAuthorisation clears it.
        /// </summary>
        private static System.String m_strPassword;
        /// <summary>
        /// Path of a private key file; SFTPConnect loads it only when it is non-empty, and
        /// setSFTPPrivateKey stores it only after checking that the file can be opened for reading.
        /// </summary>
        private static System.String m_strPrvtKeyFile;
        private const System.String m_strInstanceName = "CALVITECCommSFTP";
        /// <summary>
        /// Holds one of the OP_MODE constants; Log reads it to decide between console output, the
        /// message handler, or both.
        /// </summary>
        private static long m_lOpMode;
        private CAccessAuthorisation m_AccessAuthorisation;

        #region SFTP     
        /// <summary>
        /// The single shared client; SFTPConnect creates it lazily and SFTPClose sets it back to
        /// null, so the next connect builds a fresh one.
        /// </summary>
        private static SBSimpleSftp.TElSimpleSFTPClient AppClient = null;
        /// <summary>
        /// Takes SFTPCONN_OPEN or SFTPCONN_CLOSED; SFTPgetConnectionState returns it unchanged.
        /// </summary>
        private static int m_iConnState = 1;//SFTPCONN_CLOSED;
        /// <summary>
        /// Selects what SFTPConnectAndOperate runs (list, download or upload); ParseCommandLine may
        /// change it.
        /// </summary>
        private static long m_parOperation = 0;
        /// <summary>
        /// Filled by List and read by the item accessors; it is static, so a new listing replaces
        /// what any instance was iterating.
        /// </summary>
        private static ArrayList m_currentFileList = null;
        /// <summary>
        /// Cursor into m_currentFileList; a value equal to Count means the iteration has gone past
        /// the end, and the accessors then return empty results.
        /// </summary>
        private int m_iItem;
        private const int OP_LIST = 1;
        private const int OP_DOWNLOAD = 2;
        private const int OP_UPLOAD = 3;
        private const int OP_MODEINTERACTIVE = 4; // Logging to MsgHandler
        private const int OP_MODECONSOLE = 5; // Output to Console  
        private const int OP_MODELOGALL = 6; // Output to Console and MsgHandler    
        private const int SFTPCONN_OPEN = 2;
        private const int SFTPCONN_CLOSED = 1;
        /// <summary>
        /// Passed as IncludedAttributes wherever time attributes are set on a remote file.
        /// </summary>
        private const int sbfcTime = 8640;
        /// <summary>
        /// These par fields are the connection and transfer parameters; they are copied into the
        /// client each time a connection is opened.
        /// </summary>
        private static String parLocalName;
        private static String parUsername;
        private static String parPassword;
        private static String parAddress;
        private static int parPort;
        private CGlobalString m_GlobalString;
        #region DLL-Import-Function Declaration

        #endregion

        #region delegate Function Declaration
        [UnmanagedFunctionPointerAttribute(CallingConvention.StdCall)]
        private delegate void dlgtZmdmCallbackProgress([MarshalAs(UnmanagedType.I4)] int iProgress);
        #endregion

        #region Callback Function Member Declaration        
        /// <summary>
        /// Holds the delegate that setCallbackProgressFunc builds from a native function pointer.
        /// </summary>
        private dlgtZmdmCallbackProgress m_FPTRCallbackProgress;
        #endregion


        private static CMsgHandler m_MsgHandler = null;
        private static CDirectory m_CurrentDir = null;
        public CLogFile m_pLogToFile;
        private CFileTransmission m_FileTransmission = null;
        private CCommandFile m_CommandFile = null;
        #endregion

        #region initilisation
        public CRJVCommSFTP()
        {
            //Just set license key once per application domain instance and you are done. 			
            SBUtils.__Global.SetLicenseKey(@"YOUR-SECUREBLACKBOX-LICENSE-KEY");
            // Resets the shared static state (credentials, mode, connection state, current
            // directory, listing), so creating a second instance also resets these for any first
            // instance, although the existing AppClient is left untouched.
            InitializeComponent();
        }
        public void SetGlobalStrings(CGlobalString GlobalString)
        {
            m_GlobalString = GlobalString;

        }
        /// <summary>
        /// Sets the default address, user name, port 22, list operation and interactive logging. It
        /// then creates the current-directory object and the listing. If that creation throws, the
        /// method returns without error, and m_CurrentDir or m_currentFileList may be left null.
        /// </summary>
        private void InitializeComponent()
        {
            m_P30IPAddress = System.Net.IPAddress.Parse(m_P30ConnDfltIPAddr);
            m_P30SubNetMask = System.Net.IPAddress.Parse(m_P30ConnDfltSubNetMask);

            //SFTPServer user
            m_strUserName = "filetransfer";
            m_strPassword = "";
            m_strPrvtKeyFile = "";

            parLocalName = "";
            parUsername = m_strUserName;
            parPassword = m_strPassword;
            parAddress = "";
            parPort = 22;

            m_parOperation = OP_LIST;
            m_lOpMode = OP_MODEINTERACTIVE;

            m_iConnState = SFTPCONN_CLOSED;

            m_MsgHandler = null;
            m_FileTransmission = null;

            try
            {
                m_CurrentDir = new CDirectory();
                m_CurrentDir.Init();
                m_currentFileList = new ArrayList();
            }
            catch (Exception)
            {
                return;
            }
        }

        #endregion

        #region SFTPError    
        /// <summary>
        /// Registered on the client by SFTPConnect; the library error code is used directly as the
        /// message id.
        /// </summary>
        private void SftpClient_OnError(object Sender, System.Int32 ErrorCode)
        {
            Log(ErrorCode, "SFTP-Error " + ErrorCode.ToString());
        }
        #endregion

        #region MessageHandling
        /// <summary>
        /// Turns a native stdcall function pointer into a managed delegate of the declared
        /// signature; it always returns 0.
        /// </summary>
        public int setCallbackProgressFunc([MarshalAs(UnmanagedType.FunctionPtr)] IntPtr FuncPtrProgress)
        {
            m_FPTRCallbackProgress = (dlgtZmdmCallbackProgress)System.Runtime.InteropServices.Marshal.GetDelegateForFunctionPointer(
                               FuncPtrProgress, typeof(dlgtZmdmCallbackProgress));

            return 0;
        }


        /// <summary>
        /// The assignment happens after the file log entry, so passing null is allowed and removes
        /// the handler that Log writes to.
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
        /// Static, so it can serve the static operations. Console output happens in console and
        /// log-all modes; the handler is used in interactive and log-all modes, and only when one
        /// is set. In interactive mode with no handler, messages are dropped.
        /// </summary>
        private static void Log(int iID, String strMsg)
        {
            if (m_lOpMode == OP_MODECONSOLE || m_lOpMode == OP_MODELOGALL)
            {
                System.Console.WriteLine(strMsg);
            }
            if (m_lOpMode == OP_MODEINTERACTIVE || m_lOpMode == OP_MODELOGALL)
            {
                if (m_MsgHandler != null)
                    m_MsgHandler.Log(iID, strMsg);
            }
        }
        public void setOperationConsole()
        {
            m_lOpMode = OP_MODECONSOLE;
        }
        public void setOperationInteractive()
        {
            m_lOpMode = OP_MODEINTERACTIVE;
        }
        public void setOperationConsoleAndInteractive()
        {
            m_lOpMode = OP_MODELOGALL;
        }
        /// <summary>
        /// A null argument is ignored, so an already assigned log file cannot be cleared this way.
        /// </summary>
        public void setLogFile(CLogFile pLogFile)
        {
            if (pLogFile != null)
            {
                m_pLogToFile = pLogFile;
            }
        }
        public void LogToFile(String strMsg)
        {
            if (m_pLogToFile != null)
            {
                m_pLogToFile.Log(strMsg);
            }
        }
        /// <summary>
        /// Copies every message held by the handler into the log file with its id appended. For
        /// example, a message "X" with id 1018 is written as "X (1018)". The loop stops at the
        /// first null or empty item, and the log file's own printMemoryToFile runs even when the
        /// handler is null or empty.
        /// </summary>
        public void printMemoryToFile()
        {
            if (m_pLogToFile != null)
            {
                if (m_MsgHandler != null)
                {
                    if (m_MsgHandler.getCount() != 0)
                    {
                        String strMsg = " ";
                        int iValue = 0;
                        strMsg = m_MsgHandler.getFirstItem();
                        while (!String.IsNullOrEmpty(strMsg))
                        {
                            iValue = m_MsgHandler.getItemID();
                            strMsg = strMsg + " (" + iValue.ToString() + ")";
                            m_pLogToFile.Log(strMsg);
                            strMsg = m_MsgHandler.getNextItem();
                        }
                    }
                }
                m_pLogToFile.printMemoryToFile();
            }
        }
        public void clearMsgHandler()
        {
            if (m_MsgHandler != null)
            {
                m_MsgHandler.clearMsghandler();
            }
        }
        #endregion

        #region COM-Port
        /// <summary>
        /// Pings the device address with a 3000 ms timeout. It returns 0 on a successful reply,
        /// -1018 when a reply arrives with a non-success status, and -1020 when Send throws. Each
        /// failure logs the user message under the positive id and its details under the matching
        /// negative id.
        /// </summary>
        public int checkCommPort()
        {
            String strMsg, strInfo;
            int iResult = 0;
            Ping pingSender = new Ping();
            try
            {
                PingReply rplSender = pingSender.Send(m_P30IPAddress, 3000);
                if (rplSender.Status != IPStatus.Success)
                {
                    // A failed reply may carry no address, so the configured device address is
                    // reported instead.
                    if (rplSender.Address == null)
                    {
                        strMsg = Resource1.IDM_E_DEVICENOTREACHABLE + ": " + m_P30IPAddress.ToString();
                        strInfo = m_P30IPAddress.ToString();
                    }
                    else
                    {
                        strMsg = Resource1.IDM_E_DEVICENOTREACHABLE + ": " + rplSender.Address.ToString();
                        strInfo = rplSender.Address.ToString();
                    }
                    Log(1018, strMsg);
                    Log(-1018, strInfo);
                    strMsg = rplSender.Status.ToString(); // PingException is thrown in case of invalid destination-address
                    Log(-1018, strMsg);
                    iResult = -1018;
                }
                else
                {
                    // On success only the replying address is logged, under id 0.
                    strMsg = rplSender.Address.ToString();
                    Log(0, strMsg);
                    iResult = 0;
                }
            }
            catch (PingException ex)
            {
                strMsg = String.Format(Resource1.IDM_E_PINGFAILED) + "; address: " + m_P30IPAddress.ToString() + "; " + ex.Message;
                Log(1020, strMsg);
                Log(-1020, m_P30IPAddress.ToString());
                Log(-1020, ex.Message);
                iResult = -1020;
            }
            catch (Exception ex)
            {
                strMsg = String.Format(Resource1.IDM_E_PINGFAILED) + "; address: " + m_P30IPAddress.ToString() + "; " + ex.Message;
                Log(1020, strMsg);
                Log(-1020, m_P30IPAddress.ToString());
                Log(-1020, ex.Message);
                iResult = -1020;
            }

            return iResult;
        }

        /// <summary>
        /// Parses flags case-insensitively into the static par fields and the current directory.
        /// Every flag except the operation flags takes the next argument as its value, so the loop
        /// index is advanced past that value.
        /// </summary>
        static bool ParseCommandLine(String[] args)
        {
            int i;

            // With no arguments it prints usage to the console and returns false without touching
            // any field.
            if (args.Length == 0)
            {
                System.Console.WriteLine("usage:");
                System.Console.WriteLine("SFTPClient {-list|-download|-upload} -addr[ess] <address> [-port <port>] -user[name] <user> -pass[word] <password> -remote <remote file name> -local <local file name>");

                return false;
            }

            for (i = 0; i < args.Length; i++)
            {
                String param = args[i];

                if (String.Compare(param, "-down", true) == 0 || String.Compare(param, "-download", true) == 0)
                    m_parOperation = OP_DOWNLOAD;
                else if (String.Compare(param, "-up", true) == 0 || String.Compare(param, "-upload", true) == 0)
                    m_parOperation = OP_UPLOAD;
                else if (String.Compare(param, "-list", true) == 0 || String.Compare(param, "-ls", true) == 0)
                    m_parOperation = OP_LIST;
                else if (String.Compare(param, "-addr", true) == 0 || String.Compare(param, "-address", true) == 0)
                {
                    i++;
                    parAddress = args[i];
                }
                else if (String.Compare(param, "-port", true) == 0)
                {
                    i++;
                    try
                    {
                        parPort = Int32.Parse(args[i]);
                    }
                    catch (Exception)
                    {
                        // A port value that Int32.Parse rejects falls back to the SSH default of
                        // 22 instead of failing the parse.
                        parPort = 22;
                    }
                }
                else if (String.Compare(param, "-user", true) == 0 || String.Compare(param, "-username", true) == 0)
                {
                    i++;
                    parUsername = args[i];
                }
                else if (String.Compare(param, "-pass", true) == 0 || String.Compare(param, "-password", true) == 0)
                {
                    i++;
                    parPassword = args[i];
                }
                else if (String.Compare(param, "-local", true) == 0)
                {
                    i++;
                    parLocalName = args[i];
                }
                else if (String.Compare(param, "-remote", true) == 0)
                {
                    i++;
                    // The remote name is kept in the shared current-directory path, which Download
                    // and Upload later read as the remote path.
                    m_CurrentDir.Path = args[i];
                }
            }

            // m_parOperation starts as OP_LIST in InitializeComponent, so the result is true
            // unless something set it to 0.
            return (m_parOperation != 0);
        }
        #endregion

        /// <summary>
        /// Copies the remote file named by the current-directory path to parLocalName, overwriting
        /// an existing local file. Each exception is logged and rethrown, so
        /// SFTPConnectAndOperate's outer handler turns it into -1016.
        /// </summary>
        static void Download()
        {
            String remoteFileName = m_CurrentDir.Path;

            try
            {
                AppClient.DownloadFile(remoteFileName, parLocalName, TSBFileTransferMode.ftmOverwrite);
            }
            catch (EElSFTPError ex)
            {
                Log(ex.ErrorCode, ex.Message);
                throw;
            }
            catch (EElSocketError ex)
            {
                Log(ex.ErrorCode, "SocketError: " + ex.Message);
                throw;
            }
            catch (Exception ex)
            {
                Log(1016, "Download: Sending file failed: " + ex.Message);
                Log(-1016, ex.Message);
                throw;
            }
        }

        /// <summary>
        /// Sends parLocalName to the remote path held in the current directory, overwriting. Only
        /// when the transfer succeeds does it set the remote creation, modification and access
        /// times to the current local time. An exception from SetAttributes is not caught here.
        /// </summary>
        static void Upload()
        {
            String remoteDir = m_CurrentDir.Path;
            SBSftpCommon.TElSftpFileAttributes ElSftpFileAttributes = null;

            try
            {
                AppClient.UploadFile(parLocalName, remoteDir, TSBFileTransferMode.ftmOverwrite);
            }
            catch (EElSFTPError ex)
            {
                Log(ex.ErrorCode, ex.Message);
                throw;
            }
            catch (EElSocketError ex)
            {
                Log(ex.ErrorCode, "SocketError: " + ex.Message);
                throw;
            }
            catch (Exception ex)
            {
                Log(1016, "Upload: UploadFile file failed: " + ex.Message);
                Log(-1016, ex.Message);
                throw;
            }

            ElSftpFileAttributes = new TElSftpFileAttributes();
            ElSftpFileAttributes.CTime = System.DateTime.Now;
            ElSftpFileAttributes.MTime = ElSftpFileAttributes.CTime;
            ElSftpFileAttributes.ATime = ElSftpFileAttributes.CTime;
            ElSftpFileAttributes.CATime = ElSftpFileAttributes.CTime;
            ElSftpFileAttributes.IncludedAttributes = sbfcTime;

            AppClient.SetAttributes(m_CurrentDir.Path, ElSftpFileAttributes);
        }

        #region setters_getters
        /// <summary>
        /// Parses and stores the device address first, then the subnet mask, returning -1001..-1003
        /// for address errors and -1004..-1006 for mask errors. Because the address is stored
        /// before the mask is parsed, a bad mask returns an error but keeps the new address and
        /// parAddress.
        /// </summary>
        public int setEthernetComParam(String strIPAddr, String strSubNetMask = "0.0.0.0")
        {
            String strMsg;
            try
            {
                m_P30IPAddress = System.Net.IPAddress.Parse(strIPAddr);
                // The parsed address is written back in canonical text form as the connect
                // address, and the port is reset to 22.
                parAddress = m_P30IPAddress.ToString();
                parPort = 22;
            }
            catch (System.ArgumentNullException ex)
            {
                strMsg = Resource1.IDM_E_IPADDRNULL;
                Log(-1001, strMsg);
                LogToFile("-1001 -" + Resource1.IDM_E_IPADDRNULL + " / " + ex.Message);
                return -1001;
            }
            catch (System.FormatException ex)
            {
                strMsg = Resource1.IDM_E_IPADDRFORMATERROR;
                Log(-1002, strMsg);
                LogToFile("-1002 -" + Resource1.IDM_E_IPADDRFORMATERROR + " / " + ex.Message);
                return -1002;
            }
            catch (System.Exception ex)
            {
                strMsg = Resource1.IDM_E_IPADDRERROR;
                Log(-1003, strMsg);
                LogToFile("-1003 -" + Resource1.IDM_E_IPADDRERROR + " / " + ex.Message);
                return -1003;
            }
            try
            {
                m_P30SubNetMask = System.Net.IPAddress.Parse(strSubNetMask);
            }
            catch (System.ArgumentNullException ex)
            {
                strMsg = Resource1.IDM_E_SUBNETMASKNULL;
                Log(-1004, strMsg);
                LogToFile("-1004 -" + Resource1.IDM_E_SUBNETMASKNULL + " / " + ex.Message);
                return -1004;
            }
            catch (System.FormatException ex)
            {
                strMsg = Resource1.IDM_E_SUBNETMASKFORMATERROR;
                Log(-1005, strMsg);
                LogToFile("-1005 -" + Resource1.IDM_E_SUBNETMASKFORMATERROR + " / " + ex.Message);
                return -1005;
            }
            catch (System.Exception ex)
            {
                strMsg = Resource1.IDM_E_SUBNETMASKERROR;
                Log(-1006, strMsg);
                LogToFile("-1006 -" + Resource1.IDM_E_SUBNETMASKERROR + " / " + ex.Message);
                return -1006;
            }
            return 0;
        }

        /// <summary>
        /// Builds the device address from a base address and a decimal device number. The number is
        /// the last octet and must fit a byte (0..255). For example "300" overflows and returns
        /// -1026, "ab" is a format error returning -1002, and an empty string returns -1024.
        /// </summary>
        public int setEthernetDeviceAddress(String strDeviceAddr)
        {
            String strMsg = "";
            String strIPAddr = "";

            if (strDeviceAddr == "")
            {
                int iResult = -1024;
                strMsg = Resource1.IDM_E_NULLARGUMENTS;
                Log(iResult, strMsg);
                return iResult;
            }

            byte byRTValue = 0;
            try
            {
                byRTValue = Convert.ToByte(strDeviceAddr);
            }
            catch (System.OverflowException)
            {
                int iResult = -1026;
                strMsg = Resource1.IDM_E_PARAMOUTOFRANGE;
                Log(iResult, strMsg);
                return iResult;
            }
            catch (System.FormatException)
            {
                int iResult = -1002;
                strMsg = Resource1.IDM_E_IPADDRFORMATERROR;
                Log(iResult, strMsg);
                return iResult;
            }

            // Uses the configured base address when one is set and falls back to a built-in one
            // otherwise.
            if (!String.IsNullOrEmpty(CRJVResources.IPAddress))
            {
                strIPAddr = CRJVResources.IPAddress;
            }
            else
            {
                strIPAddr = "192.168.1.2";
            }
            try
            {
                m_P30IPAddress = System.Net.IPAddress.Parse(strIPAddr);
                byte[] byArray = m_P30IPAddress.GetAddressBytes();
                // In fixed address mode the base address is used as is and the device number only
                // has to be valid. Otherwise its fourth byte is replaced, so a base ending in .2
                // with "17" becomes the same network ending in .17.
                if (CRJVResources.IPAddressMode != CRJVResources.TenIPAddressMode.enIPAMfixed)
                {
                    byArray[3] = byRTValue;
                }
                System.Net.IPAddress ipAddr = new IPAddress(byArray);
                m_P30IPAddress = ipAddr;
                parAddress = m_P30IPAddress.ToString();
                parPort = 22;
            }
            catch
            {
                int iResult = -1003;
                strMsg = Resource1.IDM_E_IPADDRERROR;
                Log(iResult, strMsg);
                return iResult;
            }
            return 0;
        }

        /// <summary>
        /// Restores the built-in user with an empty password and copies both into the par fields
        /// used at the next connect. A private key file set earlier remains set.
        /// </summary>
        public void resetSFTPUserAuthorisation()
        {
            m_strUserName = "filetransfer";
            m_strPassword = "";
            parUsername = m_strUserName;
            parPassword = m_strPassword;
        }

        public String getIPAddress()
        {
            return m_P30IPAddress.ToString();
        }
        public String getSubNetMask()
        {
            return m_P30SubNetMask.ToString();
        }

        /// <summary>
        /// Copies the credentials into the par fields immediately; an open connection keeps its old
        /// credentials until the next SFTPConnect or SFTPConnectAndOperate.
        /// </summary>
        public void setSFTPUserAuthorisation(String strUserName, String strPassword)
        {
            m_strUserName = strUserName;
            m_strPassword = strPassword;
            parUsername = m_strUserName;
            parPassword = m_strPassword;
        }

        /// <summary>
        /// Only checks that the file can be opened for reading; on failure it returns -1010 and
        /// keeps the previous key file.
        /// </summary>
        public int setSFTPPrivateKey(String strPrvtKeyFile)
        {
            try
            {
                StreamReader sr = new StreamReader(strPrvtKeyFile);
                sr.Close();
            }
            catch (Exception ex)
            {
                String strMsg = Resource1.IDM_E_READFILENOTACCESSIBLE;
                Log(-1010, strMsg);
                LogToFile("-1010 -" + strMsg + " / " + ex.Message);
                return -1010;
            }
            m_strPrvtKeyFile = strPrvtKeyFile;
            return 0;
        }
        #endregion setters_getters



        #region SFTP-Connection

        /// <summary>
        /// Returns 0 at once when the shared client is already active. Otherwise it configures the
        /// client from the par fields, opens it and resets the current directory to the root "/".
        /// Open failures return -1024, or -1014 if closing the failed connection also throws.
        /// Exceptions outside the inner block return -1016.
        /// </summary>
        public int SFTPConnect()
        {
            if ((AppClient != null) && (AppClient.Active))
                return 0;

            String strMsg = "";
            int iReturnCode = 0;

            if (AppClient == null)
            {
                try
                {
                    AppClient = new SBSimpleSftp.TElSimpleSFTPClient();
                }
                catch(Exception)
                {
                    return -1;
                }
            }

            // Fixed transfer settings: no automatic block sizing, 20000-byte upload blocks and one
            // request in flight at a time.
            AppClient.AutoAdjustTransferBlock = false;
            AppClient.UploadBlockSize = 20000;
            AppClient.PipelineLength = 1;
            AppClient.OnError += new TSSHErrorEvent(SftpClient_OnError);

            AppClient.Address = parAddress;
            AppClient.Port = parPort;
            AppClient.Username = parUsername;
            AppClient.Password = parPassword;
            // The key is loaded with an empty passphrase into an in-memory key storage, alongside
            // the password authentication set above.
            if (!String.IsNullOrEmpty(m_strPrvtKeyFile))
            {
                TElSSHKey key = new TElSSHKey();
                key.LoadPrivateKey(m_strPrvtKeyFile, "");
                AppClient.KeyStorage = new TElSSHMemoryKeyStorage();
                AppClient.KeyStorage.Add(key);
            }
            // Logs the user name as part of the connection messages; the password is not logged.
            Log(999, "User: <" + parUsername + ">");

            try
            {
                AppClient.OnKeyValidate += new TSSHKeyValidateEvent(Client_OnKeyValidate);
            }
            catch
            {
            }

            try
            {
                try
                {
                    Log(3012, Resource1.IDM_I_CONNECTSTARTED);
                    String connType = "login";
                    String credentialsType = "";
                    // The connection description only distinguishes the built-in user from others,
                    // and whether a password is present.
                    if (AppClient.Username == "filetransfer")
                    {
                        connType = "standard login";
                    }
                    if (!String.IsNullOrEmpty(AppClient.Password))
                        credentialsType = "authorized login";
                    strMsg = AppClient.Address + " / " + AppClient.Port + " / " + connType + " - " + credentialsType;
                    Log(3014, strMsg);
                    AppClient.Open();
                }
                catch (Exception ex)
                {
                    Log(1014, String.Format(Resource1.IDM_E_CONNFAILED) + "; " + ex.Message);
                    Log(-1014, ex.Message);
                    iReturnCode = -1024;
                    // After a failed Open, the server software name is logged when the handshake
                    // got far enough to receive it.
                    if (AppClient.ServerSoftwareName.Length > 0)
                        Log(1015, String.Format(Resource1.IDM_I_SERVERSWNAME, AppClient.ServerSoftwareName));
                    try
                    {
                        AppClient.Close(true);
                    }
                    catch
                    {
                        iReturnCode = -1014; //ignore closure error 
                    }
                    return iReturnCode;
                }
            }
            catch (Exception ex)
            {
                Log(1016, "SFTPConnect: " + String.Format(Resource1.IDM_E_EXCEPTION, ex.Message));
                Log(-1016, ex.Message);
                return -1016;
            }

            // Only reached after a successful Open: the listing root is reset and the shared state
            // is marked open.
            m_CurrentDir.Path = @"/";
            m_iConnState = SFTPCONN_OPEN;

            if (AppClient == null)
            {
                LogToFile(" !!! SFTPConnect():  AppClient is null!");
            }
            else
            {
                LogToFile(" !!! SFTPConnect():  AppClient initialized");
            }
            return 0;
        }

        /// <summary>
        /// Closes the shared client and nulls it, resets the current directory and marks the state
        /// closed. Calling it again, or before any connect, only logs and returns 0.
        /// </summary>
        public int SFTPClose()
        {
            LogToFile("... SFTPClose() called ********************");
            if (AppClient == null)
            {
                LogToFile("...     already closed");
                return 0;
            }

            AppClient.Close(false);
            m_CurrentDir.Init();
            m_iConnState = SFTPCONN_CLOSED;

            AppClient = null;

            return 0;
        }

        /// <summary>
        /// Returns SFTPCONN_OPEN (2) or SFTPCONN_CLOSED (1).
        /// </summary>
        public int SFTPgetConnectionState()
        {
            return m_iConnState;
        }

        /// <summary>
        /// This function establishes the SFTP connection with the given configuration-settings and operates the intended function.
        /// </summary>
        /// <returns>If connection is established and operations could be performed successfully the return-value is "0". If not, a negative error-code will returned.</returns>
        public int SFTPConnectAndOperate()
        {
            // Unlike SFTPConnect, this does not check for an active client, and it adds no key
            // storage or transfer settings. It opens, runs the single operation chosen by
            // m_parOperation and always closes in the finally block.
            String strMsg = "";

            if (AppClient == null)
            {
                AppClient = new SBSimpleSftp.TElSimpleSFTPClient();
            }

            AppClient.Address = parAddress;
            AppClient.Port = parPort;
            AppClient.Username = parUsername;
            AppClient.Password = parPassword;

            AppClient.OnKeyValidate += new TSSHKeyValidateEvent(Client_OnKeyValidate);

            try
            {
                try
                {
                    Log(3012, Resource1.IDM_I_CONNECTSTARTED);
                    String connType = "login";
                    String credentialsType = "";
                    if (AppClient.Username == "filetransfer")
                    {
                        connType = "standard login";
                    }
                    if (!String.IsNullOrEmpty(AppClient.Password))
                        credentialsType = "authorized";
                    strMsg = AppClient.Address + " / " + AppClient.Port + " / " + connType + " - " + credentialsType;
                    Log(3014, strMsg);
                    AppClient.Open();
                }
                catch (Exception ex)
                {
                    // An Open failure returns -1014 after a best-effort close; the operation is
                    // not attempted.
                    Log(1021, String.Format(Resource1.IDM_E_CONNFAILED) + "; " + ex.Message);
                    Log(-1022, ex.Message);
                    if (AppClient.ServerSoftwareName.Length > 0)
                        Log(1015, String.Format(Resource1.IDM_I_SERVERSWNAME, AppClient.ServerSoftwareName));
                    try
                    {
                        AppClient.Close(true);
                    }
                    catch { }
                    return -1014;
                }

                try
                {
                    // An operation value other than list, download or upload does nothing and
                    // still counts as success.
                    switch (m_parOperation)
                    {
                        case OP_LIST:
                            {
                                List();
                                break;
                            }

                        case OP_DOWNLOAD:
                            {
                                Download();
                                break;
                            }

                        case OP_UPLOAD:
                            {
                                Upload();
                                break;
                            }

                        default:
                            {
                                break;
                            }
                    }
                }
                finally
                {
                    AppClient.Close(false);
                }
            }
            catch (Exception ex)
            {
                // Exceptions rethrown by List, Download or Upload land here after the finally
                // block has closed the client, and they return -1016.
                Log(1016, "SFTPConnectAndOperate" + String.Format(Resource1.IDM_E_EXCEPTION, ex.Message));
                Log(-1016, ex.Message);
                return -1016;
            }
            // The path is reset to a backslash, which AbsolutePath treats as a trailing separator.
            m_CurrentDir.Path = @"\";
            m_iConnState = SFTPCONN_OPEN;
            return 0;
        }

        private static void Client_OnKeyValidate(System.Object Sender, TElSSHKey ServerKey, ref System.Boolean Validate)
        {
            // It is strongly recommended that the SSH client implementation
            // must provide the ability to store and retain identification key
            // presented by the server, and check this key at each subsequent connection. 
            // User intervention may be needed in case of mismatch between the received key
            // pair and the key from the cache.
            Log(1013, Resource1.IDM_I_SERVERKEYRECEIVED);
            Validate = true;
        }
        #endregion

        #region CRJVComm
        /// <summary>
        /// The authorisation handler must be set before SFTPgetFirstItem or SFTPgetNextItem is
        /// called, because both call IsFreeFolder on it.
        /// </summary>
        public void setAccessManager(CAccessAuthorisation AuthorisationHandler)
        {
            m_AccessAuthorisation = AuthorisationHandler;
        }
        #endregion

        #region SFTP-CommandList

        /// <summary>
        /// Lists the directory in the current path into the shared m_currentFileList, replacing its
        /// contents, and sorts the entries by name without regard to case. Console mode also prints
        /// each entry. The directory handle is closed only when everything before it succeeded, and
        /// exceptions propagate to the caller.
        /// </summary>
        static void List()
        {
            Byte[] handle1;
            String strInfo = m_CurrentDir.Path;

            handle1 = AppClient.OpenDirectory(strInfo);
            m_currentFileList.Clear();
            AppClient.ReadDirectory(handle1, m_currentFileList);

            if (m_currentFileList.Count > 0)
            {
                // Sorting with CSortFileInfo makes the order case-insensitive; for example "b.txt"
                // sorts before "C.txt".
                System.Collections.IComparer myComparer = new CSortFileInfo();
                m_currentFileList.Sort(myComparer);
            }

            // Only pure console mode prints the listing; log-all mode does not.
            if (m_lOpMode == OP_MODECONSOLE)
            {
                if (m_currentFileList.Count > 0)
                {
                    System.Console.WriteLine("Contents of " + m_CurrentDir.Path + ":");
                    for (int i = 0; i < m_currentFileList.Count; i++)
                    {
                        System.Console.WriteLine(((TElSftpFileInfo)m_currentFileList[i]).ToString());
                        System.Console.WriteLine(((TElSftpFileInfo)m_currentFileList[i]).Name);
                        System.Console.WriteLine(((TElSftpFileInfo)m_currentFileList[i]).LongName);
                        System.Console.WriteLine("------------");
                    }
                }
                else
                {
                    System.Console.WriteLine("The specified directory is empty");
                }
            }

            AppClient.CloseHandle(handle1);
        }

        #region"directory listing"

        /// <summary>
        /// Wraps List, turning any exception into -1022 with a logged message; on success it
        /// returns 0.
        /// </summary>
        public int SFTPgetDirList()
        {
            int iRetCode = 0;
            try
            {
                List();
            }
            catch (Exception ex)
            {
                Log(1022, String.Format(Resource1.IDM_E_DIRLISTINGFAILED) + "; " + ex.Message);
                Log(-1022, ex.Message);
                return -1022;
            }
            return iRetCode;
        }

        /// <summary>
        /// Counts every entry in the listing, including ones that the first/next iteration skips as
        /// not free.
        /// </summary>
        public int SFTPNrOfListItems()
        {
            return m_currentFileList.Count;
        }
        /// <summary>
        /// Starts the cursor at 0 and returns the first entry that the access manager treats as
        /// free, or "" when none is free or the list is empty.
        /// </summary>
        public String SFTPgetFirstItem()
        {
            String sFileName = "";

            if (m_currentFileList.Count <= 0)
            {
                return sFileName;
            }

            m_iItem = 0;
            sFileName = ((TElSftpFileInfo)m_currentFileList[m_iItem]).Name;
            if (!m_AccessAuthorisation.IsFreeFolder(sFileName))
            {
                sFileName = SFTPgetNextItem();
            }
            return sFileName;
        }
        /// <summary>
        /// Advances the cursor until it finds a free entry, skipping the others. For example, with
        /// [a, b, c] where b is not free, after "a" it returns "c" with the cursor at 2; the next
        /// call sets the cursor to 3 (Count) and returns "".
        /// </summary>
        public String SFTPgetNextItem()
        {
            String sFileName = "";
            do
            {
                // At the last entry the cursor is still moved one past the end, so the per-item
                // accessors see an exhausted cursor and return defaults.
                if (m_iItem + 1 >= m_currentFileList.Count)
                {
                    m_iItem++;
                    break;
                }
                m_iItem++;
                sFileName = ((TElSftpFileInfo)m_currentFileList[m_iItem]).Name;
                if (!m_AccessAuthorisation.IsFreeFolder(sFileName))
                {
                    sFileName = "";
                }
            }
            while (String.IsNullOrEmpty(sFileName));
            return sFileName;
        }

        /// <summary>
        /// Reports whether the entry at the cursor is not a directory; past the end it returns
        /// true.
        /// </summary>
        public Boolean SFTPisFile()
        {

            // m_iItem + 1 > Count is the same as m_iItem >= Count, the past-the-end position left
            // by SFTPgetNextItem.
            if (m_iItem+1 > m_currentFileList.Count )
            {
                return true;
            }

            return !((TElSftpFileInfo)m_currentFileList[m_iItem]).Attributes.Directory;
        }

        /// <summary>
        /// Formats the access time (ATime) of the entry at the cursor as a two-digit day and month,
        /// a four-digit year, two spaces, then two-digit hour and minute; past the end it returns
        /// "".
        /// </summary>
        public String SFTPgetFileTime()
        {
            String sFileTime ="" ;

            if (m_iItem+1 > m_currentFileList.Count )
            {
                return sFileTime;
            }
            
            sFileTime = ((TElSftpFileInfo)m_currentFileList[m_iItem]).Attributes.ATime.Day.ToString("D2") + "."+
                                    ((TElSftpFileInfo)m_currentFileList[m_iItem]).Attributes.ATime.Month.ToString("D2") + "." +
                                    ((TElSftpFileInfo)m_currentFileList[m_iItem]).Attributes.ATime.Year.ToString("D4") + "  " +
                                    ((TElSftpFileInfo)m_currentFileList[m_iItem]).Attributes.ATime.Hour.ToString("D2") +":"+
                                    ((TElSftpFileInfo)m_currentFileList[m_iItem]).Attributes.ATime.Minute.ToString("D2"); 


            return sFileTime;
        }

        /// <summary>
        /// Returns the raw name at the cursor without the free-folder check that first/next apply.
        /// </summary>
        public String SFTPgetFileName()
        {
            String sFileName = "";

            if (m_iItem + 1 > m_currentFileList.Count)
            {
                return sFileName;
            }
           
            sFileName = ((TElSftpFileInfo)m_currentFileList[m_iItem]).Name;
            return sFileName;
        }
        
        /// <summary>
        /// Returns "ftDirectory" or "ftFile" from the directory attribute, or "" past the end.
        /// </summary>
        public String SFTPgetFileType()
        {
            String sFileType = "";
            if (m_iItem + 1 > m_currentFileList.Count)
            {
                return sFileType;
            }

            if (((TElSftpFileInfo)m_currentFileList[m_iItem]).Attributes.Directory)
            {
                sFileType = "ftDirectory";
            }
            else
            {
                sFileType = "ftFile";
            }
            return sFileType;
        }

        /// <summary>
        /// Returns the size as decimal text, or "" past the end.
        /// </summary>
        public String SFTPgetFileSize()
        {
            String sFileSize = "";

            if (m_iItem + 1 > m_currentFileList.Count)
            {
                return sFileSize;
            }
            
            sFileSize = ((TElSftpFileInfo)m_currentFileList[m_iItem]).Attributes.Size.ToString(); 
           
            return sFileSize;
        }

        /// <summary>
        /// Always returns the path with a trailing "/", for example "/data" becomes "/data/". A
        /// null directory object gives "".
        /// </summary>
        public String getCurrentDir()
        {
            String sPath = "";
            if (m_CurrentDir == null)
            {
                return sPath;
            }
           
            sPath = m_CurrentDir.Path.ToString();
            if (!sPath.EndsWith(@"/"))
            {
                sPath += @"/";
            }
            return sPath;
        }
        
        /// <summary>
        /// Adds a trailing "/" before storing, so "/data" is stored as "/data/". A null argument
        /// throws at EndsWith.
        /// </summary>
        public void setCurrentDir(String strCurrentDir)
        {
            if (m_CurrentDir == null)
            {
                return;
            }
            if (!strCurrentDir.EndsWith(@"/"))
            {
                strCurrentDir += @"/";
            }
            m_CurrentDir.Path = strCurrentDir;
        }

        /// <summary>
        /// Only changes the stored path; no listing is fetched.
        /// </summary>
        public void CurrentDirUp()
        {
            if (m_CurrentDir == null)
            {
                return;
            }
            m_CurrentDir.DirUp();
        }
        
        public void initCurrentDir()
        {
            if (m_CurrentDir == null)
            {
                return;
            }
            m_CurrentDir.Init();
        }
   
       /// <summary>
       /// Logs a change-directory message and then lists the target. The two special folder names
       /// are logged with a fixed label instead of their name. The path is changed before the
       /// listing, so it stays changed even when the listing fails and -1022 is returned.
       /// </summary>
       public int OpenDirectory(String strDirName)
       {
           
            String strLogmsg = Resource1.IDM_I_CHANGINGDIR;
            if (strDirName == "ffsdata")
            {
                strLogmsg += " Custom-Folder";
            }
            else if(strDirName == "ffsapp")
            {
                strLogmsg += " Default-Folder";
            }
            else
            {
                strLogmsg += " " + strDirName;
            }
            Log(1017, strLogmsg);

            String sCurrPath = AbsolutePath(strDirName);
            m_CurrentDir.Path = sCurrPath;

            int iRetCode=SFTPgetDirList();
            if (iRetCode != 0)
            {
                Log(-1042, Resource1.IDM_E_PATHDOESNOTEXIST);
            }
            return iRetCode;
        }

       /// <summary>
       /// Moves the stored path up one level and always returns 0, with no listing fetched.
       /// </summary>
       public int DirectoryUp()
        {
            int iRetCode = 0;
            CurrentDirUp();
            return iRetCode;
        }


        /// <summary>
        /// Joins a name onto the current path with exactly one separator between them. "/data" and
        /// "x" give "/data/x", "/" and "x" give "/x", and an empty current path gives "/x". A path
        /// ending in a backslash is joined directly.
        /// </summary>
        public String AbsolutePath(String strFileName)
        {
            String sPath = "";

            String sCurrentDir = m_CurrentDir.Path;
            if (sCurrentDir.Length == 0)
            {
                sPath = sCurrentDir + "/" + strFileName;
                return sPath;
            }
            if (sCurrentDir[sCurrentDir.Length - 1] != '\\' && sCurrentDir[sCurrentDir.Length - 1] != '/')
            {
                sPath = sCurrentDir + "/" + strFileName;
            }
            else
            {
                sPath = sCurrentDir + strFileName;
            }

            return sPath;
        }

        #endregion
        #endregion



        /// <summary>
        /// Requires a client (returns -1 without one). It creates the transmission helper once over
        /// the shared client and the temp working directory, and returns its start result.
        /// </summary>
        public int startFileTransmission()
        {
            if (AppClient == null)
                return -1;

            if (m_FileTransmission == null)
            {
                try
                {
                    m_FileTransmission = new CFileTransmission((Object)AppClient, m_GlobalString.strTempWorkingDir);
                }
                catch
                {
                    return -1;
                }
            }

            return m_FileTransmission.start();
        }
        /// <summary>
        /// Dropping the helper after finish makes the next start or DownloadFileSftp call build a
        /// new one.
        /// </summary>
        public void finishFileTransmission()
        {
            if (m_FileTransmission == null)
                return;

            m_FileTransmission.finish();
            m_FileTransmission = null;
        }

        public CCommandFile CALVITECCommandFile
        {
            set
            {
                m_CommandFile = value;
            }
        }

        /// <summary>
        /// Builds a restart command file in the temp working directory and keeps it for
        /// processCommandSftp; on failure it clears the stored file so processing reports it as
        /// missing. The return value is the creation result code.
        /// </summary>
        public int provideRestartCommand()
        {
            m_CommandFile = new CCommandFile(CCommandFile.TenQNXCommand.CMD_Restart,
                                                    "", "", m_GlobalString.strTempWorkingDir);
            TResultMessage stMessage = new TResultMessage(true);

            stMessage = m_CommandFile.createCommandFile();
            if (!stMessage.bSuccess)
            {
                m_CommandFile = null;
            }
            return stMessage.iValue;
        }

        /// <summary>
        /// Same pattern as provideRestartCommand, with the transfer command.
        /// </summary>
        public int provideTransferCommand()
        {
            m_CommandFile = new CCommandFile(CCommandFile.TenQNXCommand.CMD_Transfer,
                                                    "", "", m_GlobalString.strTempWorkingDir);
            TResultMessage stMessage = new TResultMessage(true);

            stMessage = m_CommandFile.createCommandFile();
            if (!stMessage.bSuccess)
            {
                m_CommandFile = null;
            }
            return stMessage.iValue;
        }

        /// <summary>
        /// Same pattern, with the remote file name as the command argument; it also logs whether
        /// creation succeeded.
        /// </summary>
        public int provideDeleteCommand(String strRemoteFileName)
        {
            m_CommandFile = new CCommandFile(CCommandFile.TenQNXCommand.CMD_delete,
                                                    strRemoteFileName, "", m_GlobalString.strTempWorkingDir);
            TResultMessage stMessage = new TResultMessage(true);

            stMessage = m_CommandFile.createCommandFile();
            if (!stMessage.bSuccess)
            {
                m_CommandFile = null;
                Log(999, "SFTP: Command file for delete command could not be created.");
            }
            else
            {
                Log(999, "SFTP: Command file for delete command was created.");
            }
            return stMessage.iValue;
        }

        /// <summary>
        /// Same pattern, with the MAC address text as the command argument.
        /// </summary>
        public int provideCmdMacAddress(String strMACAddress)
        {
            m_CommandFile = new CCommandFile(CCommandFile.TenQNXCommand.CMD_WriteMacAddress,
                                                    strMACAddress, "", m_GlobalString.strTempWorkingDir);
            TResultMessage stMessage = new TResultMessage(true);

            stMessage = m_CommandFile.createCommandFile();
            if (!stMessage.bSuccess)
            {
                m_CommandFile = null;
            }
            return stMessage.iValue;
        }


        /// <summary>
        /// Returns -1 when no command file has been prepared; otherwise it sends that file's own
        /// spec.
        /// </summary>
        public int processCommandSftp()
        {
            if (m_CommandFile == null)
                return (-1);

            String strCmdFileSpec = m_CommandFile.getCmdFileSpec();
            return processCommandSftp(strCmdFileSpec);
        }
        /// <summary>
        /// Sends a command file, stamps its remote times, sends a termination file, then maps the
        /// combined transfer result to a reported code and logs it to the message handler. Returns
        /// 0 on confirmed execution with successful cleanup, positive 1033 when execution is not
        /// confirmed, and negative codes otherwise.
        /// </summary>
        public int processCommandSftp(String strCmdFileSpec)
        {
            LogToFile("...in processCommandSftp");
            int iResult = 0;
            TResultMessage stResultMessage;
            String sLogMsg = "";

            if (m_CommandFile == null)
            {
                LogToFile("...m_CommandFile is null");
                sLogMsg = Resource1.IDM_E_CMDFILENOTCREATED;
                iResult = -1027;
            }
            else
            {
                LogToFile("...send command and check if it is executed");
                // A new transmission helper is created and started here, replacing any existing
                // one, so the DownloadFileSftp calls below find it already set up and do not
                // finish it themselves.
                m_FileTransmission = new CFileTransmission((Object)AppClient, m_GlobalString.strTempWorkingDir);
                m_FileTransmission.start();

                // The command file is stored remotely under the fixed name "command" in the
                // transfer folder.
                iResult = DownloadFileSftp(strCmdFileSpec, "command");

                // remote system time is most probably incorrect 
                // --> to avoid that command files are not processed due to wrong time-stamps,
                //     set time-stamps to actual system time
                LogToFile("...set creation time of the transmitted file to the actual time");
                SBSftpCommon.TElSftpFileAttributes ElSftpFileAttributes = new SBSftpCommon.TElSftpFileAttributes();
                ElSftpFileAttributes.CTime = System.DateTime.Now.ToUniversalTime();
                ElSftpFileAttributes.MTime = ElSftpFileAttributes.CTime;
                ElSftpFileAttributes.ATime = ElSftpFileAttributes.CTime;
                ElSftpFileAttributes.CATime = ElSftpFileAttributes.CTime;
                ElSftpFileAttributes.IncludedAttributes = sbfcTime;
                String strRemoteCmdName = Path.Combine("/rfsdata/sftp/filetransfer/", "command");
                try
                {
                    LogToFile("...SetAttributes for: <" + strRemoteCmdName + ">");
                    // A failure here overrides the send result with -1016, which the switch below
                    // keeps unchanged.
                    AppClient.SetAttributes(strRemoteCmdName, ElSftpFileAttributes);
                    LogToFile("...SetAttributes terminated");
                }
                catch (Exception ex)
                {
                    LogToFile("Setting of Attributes failed; result of transmission of the file: " + iResult.ToString());
                    iResult = -1016;
                    sLogMsg = ex.Message;
                }


                // The termination file is sent only when it could be created and has a spec. Its
                // result replaces iResult only when everything before succeeded, so an earlier
                // failure code is kept.
                stResultMessage = m_CommandFile.createTerminationFile();
                String strTerminationFileSpec = "";
                if (stResultMessage.bSuccess)
                {
                    strTerminationFileSpec = m_CommandFile.getTerminationFileSpec();
                    if (!String.IsNullOrEmpty(strTerminationFileSpec))
                    {
                        int iTermResult = DownloadFileSftp(strTerminationFileSpec, "comm_terminated");
                        if (iResult == 0)
                            iResult = iTermResult;
                    }
                    else
                        return (iResult = -1028);
                }
                else
                {
                    iResult = stResultMessage.iValue;
                }
                m_FileTransmission.finish();
                m_FileTransmission = null;
                LogToFile("...m_FileTransmission finished, Transmission terminated");
                // Maps the result to a reported code. For example, an SFTP library error 2 during
                // sending comes back from DownloadFileSftp as -2002, falls to the default branch
                // and is reported as -1029.
                switch (iResult)
                {
                    case 0: // no error occured in file transmission
                            // a 'error_free' termination file was received

                        LogToFile("...ResMsg = readResultFile()");
                        // The result-file check comes first; if it fails, its code and message are
                        // reported.
                        stResultMessage = readResultFile();
                        if (!stResultMessage.bSuccess)
                        {
                            iResult = stResultMessage.iValue;
                            sLogMsg = stResultMessage.strMessage;
                            LogToFile("...break; // abort switch statement, no result-file");
                            break;
                        }

                        LogToFile("...m_CommandFile.isCommandExecuted();");
                        // debugging start
                        if (m_MsgHandler == null)
                        {
                            LogToFile("... m_MsgHandler == null !!!");
                        }
                        // debugging terminate
                        stResultMessage = m_CommandFile.isCommandExecuted();
                        if (stResultMessage.bSuccess)
                        {
                            // A non-zero cleanup result turns success into -1030 with the
                            // not-deleted message.
                            iResult = m_CommandFile.CleanUp();
                            if (iResult != 0)
                            {
                                sLogMsg = Resource1.IDM_E_CMDFILENOTDELETED;
                                iResult = -1030;
                                break;
                            }
                            sLogMsg = Resource1.IDM_E_CMDFILESUCCESSFULTRANSMITTED;
                            break;
                        }
                        sLogMsg = Resource1.IDM_I_EXECUTIONNOTCONFIRMED;
                        iResult = 1033;
                        break;

                    // These small negative results are mapped to the not-created code -1027.
                    case -3: // prepared command_file not found
                    case -2: // error_free file not received
                    case -1: // invalid command format
                        sLogMsg = Resource1.IDM_E_CMDFILENOTCREATED;
                        iResult = -1027;
                        break;

                    case -4: // file transmission failed
                        sLogMsg = Resource1.IDM_E_CMDFILETRANSMISSIONFAILED;
                        iResult = -1028;
                        break;

                    // The attribute or send failure code -1016 is passed through with the
                    // exception message stored earlier.
                    case -1016:
                        break;

                    default:  // Transmission of Command File failed:
                        sLogMsg = Resource1.IDM_E_CMDFILESENDFAILED;
                        iResult = -1029;
                        break;
                }
            }   // if (m_CommandFile == null)

            LogToFile("... at LBL_exitProcessCommand:");
            if (m_MsgHandler != null)
            {
                LogToFile("... if (m_MsgHandler != null)...");
                // The message handler is written to only when one is set; the summary uses the
                // final code as its id.
                m_MsgHandler.Log(999, "--- new entry for MsgHandler:");
                m_MsgHandler.Log(iResult, sLogMsg);
                LogToFile("--- new entry for MsgHandler: " + sLogMsg);
            }
            // When no handler is set, this call throws NullReferenceException, which is caught and
            // written to the log file instead.
            try
            {
                m_MsgHandler.Log(999, "...terminate processCommandSftp(...)");
            }
            catch (System.NullReferenceException ex)         
            {
                LogToFile("... m_MsgHandler: 'NullReferenceException' -> ");
                LogToFile("    ex.ToString = < / " + ex.ToString()+ ">");
            }
            catch (System.Exception ex)
            {
                LogToFile("... m_MsgHandler: 'Exception' -> ");
                LogToFile("    ex.ToString() = <" + ex.ToString() + ">");
            }

            LogToFile("... terminate processCommandSftp()");
            return iResult;
        }

        /// <summary>
        /// Returns a success result without reading anything, so case 0 above always goes on to
        /// isCommandExecuted.
        /// </summary>
        private TResultMessage readResultFile()
        {
            TResultMessage stResMsg = new TResultMessage(true);

            return stResMsg;
        }

        /// <summary>
        /// Copies the remote device ID file to the given local path through UploadFileSftp,
        /// returning that method's code.
        /// </summary>
        public int extractDeviceIDFile(String strDevIDFileSpec)
        {
            String strRemoteFileName;
            int iResult;

            strRemoteFileName = @"/rfsdata/sftp/filetransfer/DeviceID.csv";

            iResult = UploadFileSftp(strRemoteFileName, strDevIDFileSpec);
            return iResult;
        }

        #region file transfer
        /// <summary>
        /// Sends the given local file and stores it into filetransfer in the remote storage
        /// </summary>
        /// <param name="strLocalFileDescr">Specification of the local file to be sent: path + filename</param>
        /// <param name="strRemoteFileName"> only filename as name will be given to the remote device. path defined in filetransfer automatically</param>
        /// <returns>0 on success, otherwise an error code</returns>
        public int DownloadFileSftp(String strLocalFileDescr, String strRemoteFileName)
        {
            String strMsg = "";
            int iResult = 0;
            bool bStopTransmission = false;
            if ( String.IsNullOrEmpty(strLocalFileDescr) || String.IsNullOrEmpty(strRemoteFileName) )
            {
                iResult = -1024;
                strMsg = Resource1.IDM_E_NULLARGUMENTS;
                Log(iResult, strMsg);
                return iResult;
            }
            // Check if file to be send exist
            FileInfo aFileInfo = new FileInfo(strLocalFileDescr);
            if (!aFileInfo.Exists)
            {
                strMsg = Resource1.IDM_E_FILEDOESNOTEXIST;
                Log(1023, strMsg);
                iResult = -1023;
                Log(iResult, strLocalFileDescr);
                return iResult;
            }
            // file to be send does not depend on local restrictions.
            FileInfo aRemoteFileInfo = new FileInfo(strRemoteFileName);
            String strRemoteFileSpec = @"/rfsdata/sftp/filetransfer/" + aRemoteFileInfo.Name;

            // required to ensure connection works
            if (m_FileTransmission == null)
            {
                try
                {
                    m_FileTransmission = new CFileTransmission((Object)AppClient, m_GlobalString.strTempWorkingDir);
                }
                catch 
                {
                    iResult = -1032;
                    strMsg = Resource1.IDM_E_INITCOMPONENTFAILED;
                    Log(iResult, strMsg);
                }
            }
            if (iResult != 0)
            {
                return iResult;
            }
            // Starts a transmission only when none is running and finishes it at the end only in
            // that case, so a caller that started one, as processCommandSftp does, keeps it
            // running.
            if (!m_FileTransmission.isStarted)
            {
                iResult = startFileTransmission();
                bStopTransmission = true;
            }

            if (iResult != 0)
            {
                return iResult;
            }

            try
            {
                LogToFile("sending: <" + strLocalFileDescr +"> -> <" + strRemoteFileSpec + ">");
                AppClient.UploadFile(strLocalFileDescr, strRemoteFileSpec, TSBFileTransferMode.ftmOverwrite);


                // set creation time on server-side to creation time of the local file
                SBSftpCommon.TElSftpFileAttributes ElSftpFileAttributes = new SBSftpCommon.TElSftpFileAttributes();
                System.DateTime aCreateTime = new System.DateTime(0L, System.DateTimeKind.Local);
                // checkCommunication needs local time to check connection
                if (aFileInfo.LastWriteTime.IsDaylightSavingTime())
                {
                    aCreateTime = aFileInfo.LastWriteTime.AddHours(-1);
                }
                else
                {
                    aCreateTime = aFileInfo.LastWriteTime;
                }
                ElSftpFileAttributes.CTime = aCreateTime;
                ElSftpFileAttributes.MTime = ElSftpFileAttributes.CTime;
                ElSftpFileAttributes.ATime = ElSftpFileAttributes.CTime;
                ElSftpFileAttributes.CATime = ElSftpFileAttributes.CTime;
                ElSftpFileAttributes.IncludedAttributes = sbfcTime;
                AppClient.SetAttributes(strRemoteFileSpec, ElSftpFileAttributes);
            }
            catch (EElSFTPError ex)
            {
                Log(ex.ErrorCode, ex.Message);
                LogToFile("SendError: " + ex.ErrorCode + "; " + ex.Message);
                // SFTP library errors are offset into the -2000 range, so library error 5 returns
                // -2005. Socket errors below return only the negated socket code.
                return -1 * (2000 + ex.ErrorCode);
            }
            catch (EElSocketError ex)
            {
                Log(ex.ErrorCode, "SocketError: " + ex.Message);
                LogToFile(ex.ErrorCode + " SocketError: " + ex.Message);
                return -1 * ex.ErrorCode;
            }
            catch (Exception ex)
            {
                Log(1016, "Sending file failed: " + ex.Message);
                Log(-1016, ex.Message);
                LogToFile("ErrorCode -1016 : " + ex.Message);
                return -1016;
            }
            if (bStopTransmission)
            {
                finishFileTransmission();
            }
            return 0;
        }

        /// <summary>
        /// Copies a remote file to a local path, overwriting, then checks that the local file
        /// exists and stamps its creation, access and write times with the current time. Returns
        /// -1024 for empty arguments, -1023 if the file is missing afterwards, and -3025 if the
        /// times cannot be set.
        /// </summary>
        public int UploadFileSftp(String strRemoteFileName, String strLocalFileDescr)
        {
            String strMsg = "";
            int iResult = 0;
            if (strLocalFileDescr == "" || strRemoteFileName == "")
            {
                iResult = -1024;
                strMsg = Resource1.IDM_E_NULLARGUMENTS;
                Log(iResult, strMsg);
                return iResult;
            }
            DateTime aTime;
            // download from local storage
            // do NOT allow server side upload    
            try
            {
                if (AppClient != null)
                {
                    LogToFile("... start Download");
                }
                else
                {
                    LogToFile("... start Download: !!! AppClient is not defined !!!");
                }

                // Runs even when no client is set, after only logging that fact; the resulting
                // exception is caught below as -1016.
                AppClient.DownloadFile(strRemoteFileName, strLocalFileDescr, TSBFileTransferMode.ftmOverwrite);
            }
            catch (EElSFTPError ex)
            {
                Log(ex.ErrorCode, ex.Message);
                return -1 * (2000 + ex.ErrorCode);
            }
            catch (EElSocketError ex)
            {
                Log(ex.ErrorCode, "SocketError: " + ex.Message);
                // Both SFTP and socket errors are offset into the -2000 range here, so socket
                // error 10 returns -2010.
                return -1 * (2000 + ex.ErrorCode);
            }
            catch (Exception ex)
            {
                Log(1016, "UploadFileSftp failed: " + ex.Message);
                Log(-1016, ex.Message);
                return -1016;
            }
            // Check if file has been written to folder      
            if (!File.Exists(strLocalFileDescr))
            {
                strMsg = Resource1.IDM_E_FILEDOESNOTEXIST;
                Log(1023, strMsg);
                iResult = -1023;
                Log(iResult, strLocalFileDescr);
                return iResult;
            }
            // set creation time of just transferred file
            aTime = new System.DateTime(0L, System.DateTimeKind.Local);
            aTime = System.DateTime.Now;
            try
            {
                File.SetCreationTime(strLocalFileDescr, aTime);
                File.SetLastAccessTime(strLocalFileDescr, aTime);
                File.SetLastWriteTime(strLocalFileDescr, aTime);
            }
            catch (System.SystemException ex)
            {
                iResult = -3025;
                strMsg = ex.Message;
                Log(iResult, strMsg);
                return iResult;
            }
            return 0;
        }
        #endregion


        /// <summary>
        /// Orders listing entries by name using a case-insensitive comparison; both arguments must
        /// be TElSftpFileInfo, or the casts throw.
        /// </summary>
        public class CSortFileInfo : IComparer
        {
            int IComparer.Compare(object x, object y)
            {
                String orgName = ((TElSftpFileInfo)x).Name;
                String desName = ((TElSftpFileInfo)y).Name;
                return (new CaseInsensitiveComparer()).Compare(orgName, desName);
            }
        }
    }

}
