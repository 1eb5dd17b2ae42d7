using SyvaLin.GeneralUtilities;
using SyvaLin.SerialCom;
using SyvaLin.SFTPCommunication;
using System;
using System.IO;
using System.Reflection;
using System.Runtime.InteropServices;

namespace SyvaLin
{
    /// <summary>
    /// The library's entry point: one object per application, handing every call of
    /// IRJVCommInterface on to the serial link (ZMODEM) or to the Ethernet link (SFTP), whichever
    /// setProtocol chose.
    /// </summary>
    [ComVisible(true)]
    [ClassInterface(ClassInterfaceType.None)]
    public class CP30CALVITEC_CommDispatcher : IRJVCommInterface
    {
        private const int PROTOCOL_NONE = 0;
        private const int PROTOCOL_ZMODEM = 1;
        private const int PROTOCOL_SFTP = 2;

        private readonly CGlobalString m_GlobalString = new CGlobalString();
        private readonly CMsgHandler m_MsgHandler = new CMsgHandler();
        private readonly CAccessAuthorisation m_AccessAuthorisation = new CAccessAuthorisation();
        private CLogFile m_LogFile;
        private CRJVCommSerial m_Serial;
        private CRJVCommSFTP m_Sftp;
        private int m_iProtocol = PROTOCOL_NONE;
        private string m_strFile2Send = "";
        private string m_strReceivedFileSpec = "";
        private string m_strDevIDFileSpec = "";
        private CDeviceIDFile m_DeviceIDFile;
        private Func<int, int, int, int, string, int> m_GenProgressFunc;

        public CP30CALVITEC_CommDispatcher(string strTempWorkingDir, string strLogFileSpec)
        {
            CP30CALVITEC_initialise(strTempWorkingDir);
            m_LogFile = new CLogFile(true, strLogFileSpec);
        }

        #region initialisation
        public void CP30CALVITEC_initialise(string strTempWorkingDir)
        {
            if (Directory.Exists(strTempWorkingDir))
            {
                Directory.Delete(strTempWorkingDir, true);
            }
            Directory.CreateDirectory(strTempWorkingDir);
            m_GlobalString.strTempWorkingDir = strTempWorkingDir;
            m_strDevIDFileSpec = Path.Combine(strTempWorkingDir, "DeviceID.csv");
            new CSomeTools().ReadConfigFile();
        }

        public void CP30CALVITEC_initialise(string strTempWorkingDir, string strLogFileDir)
        {
            CP30CALVITEC_initialise(strTempWorkingDir);
            m_LogFile = new CLogFile(true, Path.Combine(Path.Combine(strLogFileDir, "FileLogs"), "CALVITECCommLog.txt"));
        }

        public void Destroy()
        {
            if (m_Sftp != null)
            {
                m_Sftp.SFTPClose();
            }
            if (m_Serial != null)
            {
                m_Serial.closeSerialPort();
            }
            m_MsgHandler.clearMsghandler();
            m_Serial = null;
            m_Sftp = null;
            m_iProtocol = PROTOCOL_NONE;
        }

        public int setProtocol(string strProtocolName)
        {
            try
            {
                switch ((strProtocolName ?? "").ToUpperInvariant())
                {
                    case "ZMODEM":
                    case "SERIELL":
                        if (m_Serial == null)
                        {
                            m_Serial = new CRJVCommSerial(m_GlobalString);
                            m_Serial.setMsgHandler(m_MsgHandler);
                            m_Serial.setLogFile(m_LogFile);
                            m_Serial.setAccessManager(m_AccessAuthorisation);
                            if (m_GenProgressFunc != null)
                            {
                                m_Serial.setGenProgressFunc(m_GenProgressFunc);
                            }
                        }
                        m_iProtocol = PROTOCOL_ZMODEM;
                        return 0;
                    case "SFTP":
                    case "ETHERNET":
                        if (m_Sftp == null)
                        {
                            m_Sftp = new CRJVCommSFTP();
                            m_Sftp.SetGlobalStrings(m_GlobalString);
                            m_Sftp.setMsgHandler(m_MsgHandler);
                            m_Sftp.setLogFile(m_LogFile);
                            m_Sftp.setAccessManager(m_AccessAuthorisation);
                        }
                        m_iProtocol = PROTOCOL_SFTP;
                        return 0;
                    default:
                        return -1;
                }
            }
            catch (Exception ex)
            {
                // The serial library's native DLLs may be missing; the Ethernet link still works.
                m_MsgHandler.Log(-1, ex.Message);
                return -1;
            }
        }

        public int setProtocol(string strProtocolName, int iMode)
        {
            return setProtocol(strProtocolName);
        }
        #endregion

        #region authorisation
        public bool setAuthorisationData(string strUserName, string strUserPW)
        {
            return m_AccessAuthorisation.setAuthorisationData(strUserName, strUserPW);
        }

        public bool isUserAuthorisationValid()
        {
            return m_AccessAuthorisation.isUserAuthorisationValid();
        }
        #endregion

        #region file transfer
        public void setCodePageForZModemFileName(int iCodePage)
        {
            if (m_Serial != null)
            {
                m_Serial.setCodePageForZModemFileName(iCodePage);
            }
        }

        public int SetFile2Send(string strFileSpec)
        {
            if (!File.Exists(strFileSpec))
            {
                return -1;
            }
            if (m_iProtocol == PROTOCOL_NONE)
            {
                return -3;
            }
            m_strFile2Send = strFileSpec;
            return 0;
        }

        public int sendFile()
        {
            if (string.IsNullOrEmpty(m_strFile2Send))
            {
                return -3;
            }
            switch (m_iProtocol)
            {
                case PROTOCOL_SFTP:
                    return m_Sftp.DownloadFileSftp(m_strFile2Send, Path.GetFileName(m_strFile2Send));
                case PROTOCOL_ZMODEM:
                    return m_Serial.sendFileZModem(m_strFile2Send);
                default:
                    return -3;
            }
        }

        public int receiveFile(string strRemoteFileName, string strLocalFileDescr)
        {
            string strLocalFileSpec = Path.IsPathRooted(strLocalFileDescr) ? strLocalFileDescr : Path.Combine(m_GlobalString.strTempWorkingDir, strLocalFileDescr);
            int iResult;
            switch (m_iProtocol)
            {
                case PROTOCOL_SFTP:
                    iResult = m_Sftp.UploadFileSftp(strRemoteFileName, strLocalFileSpec);
                    break;
                case PROTOCOL_ZMODEM:
                    iResult = m_Serial.UploadFileZMDM(strRemoteFileName, strLocalFileSpec);
                    break;
                default:
                    return -3;
            }
            m_strReceivedFileSpec = iResult == 0 ? strLocalFileSpec : "";
            return iResult;
        }

        public string getReceivedFileSpec()
        {
            return m_strReceivedFileSpec;
        }

        public int receiveDatamodelFile(string strRemoteFileName, string strLocalFolder, out string strDModFileSpec)
        {
            strDModFileSpec = "";
            string remoteName = strRemoteFileName.Substring(strRemoteFileName.LastIndexOfAny(new[] { '/', '\\' }) + 1);
            int iResult = receiveFile(strRemoteFileName, Path.Combine(strLocalFolder, remoteName));
            if (iResult == 0)
            {
                strDModFileSpec = m_strReceivedFileSpec;
            }
            return iResult;
        }

        public void closeFileTransmission()
        {
            if (m_Sftp != null)
            {
                m_Sftp.finishFileTransmission();
            }
        }

        public int deleteFile(string strRemoteFileName)
        {
            switch (m_iProtocol)
            {
                case PROTOCOL_SFTP:
                    int iResult = m_Sftp.provideDeleteCommand(strRemoteFileName);
                    return iResult != 0 ? iResult : m_Sftp.processCommandSftp();
                case PROTOCOL_ZMODEM:
                    return m_Serial.deleteFileZModem(strRemoteFileName);
                default:
                    return -3;
            }
        }

        public int restartDevice()
        {
            switch (m_iProtocol)
            {
                case PROTOCOL_SFTP:
                    int iResult = m_Sftp.provideRestartCommand();
                    return iResult != 0 ? iResult : m_Sftp.processCommandSftp();
                case PROTOCOL_ZMODEM:
                    return m_Serial.restartDeviceZModem();
                default:
                    return -3;
            }
        }

        public int transferCustomerFiles()
        {
            switch (m_iProtocol)
            {
                case PROTOCOL_SFTP:
                    int iResult = m_Sftp.provideTransferCommand();
                    return iResult != 0 ? iResult : m_Sftp.processCommandSftp();
                case PROTOCOL_ZMODEM:
                    return m_Serial.sendTransferCommandZModem();
                default:
                    return -3;
            }
        }
        #endregion

        #region directory listing
        public int getDirList()
        {
            switch (m_iProtocol)
            {
                case PROTOCOL_SFTP:
                    return m_Sftp.SFTPgetDirList();
                case PROTOCOL_ZMODEM:
                    return m_Serial.readFolderInfo();
                default:
                    return -3;
            }
        }

        public int NrOfListItems()
        {
            return m_iProtocol == PROTOCOL_SFTP ? m_Sftp.SFTPNrOfListItems() : m_iProtocol == PROTOCOL_ZMODEM ? m_Serial.getNrOfListItems() : 0;
        }

        public string getFirstItem()
        {
            return m_iProtocol == PROTOCOL_SFTP ? m_Sftp.SFTPgetFirstItem() : m_iProtocol == PROTOCOL_ZMODEM ? m_Serial.getFirstItem() : "";
        }

        public bool isFile()
        {
            return m_iProtocol == PROTOCOL_SFTP ? m_Sftp.SFTPisFile() : m_iProtocol == PROTOCOL_ZMODEM && m_Serial.isFile();
        }

        public string getNextItem()
        {
            return m_iProtocol == PROTOCOL_SFTP ? m_Sftp.SFTPgetNextItem() : m_iProtocol == PROTOCOL_ZMODEM ? m_Serial.getNextItem() : "";
        }

        public string getFileTime()
        {
            return m_iProtocol == PROTOCOL_SFTP ? m_Sftp.SFTPgetFileTime() : m_iProtocol == PROTOCOL_ZMODEM ? m_Serial.getFileTime() : "";
        }

        public string getFileName()
        {
            return m_iProtocol == PROTOCOL_SFTP ? m_Sftp.SFTPgetFileName() : m_iProtocol == PROTOCOL_ZMODEM ? m_Serial.getFileName() : "";
        }

        public string getFileType()
        {
            return m_iProtocol == PROTOCOL_SFTP ? m_Sftp.SFTPgetFileType() : m_iProtocol == PROTOCOL_ZMODEM ? m_Serial.getFileType() : "";
        }

        public string getFileSize()
        {
            return m_iProtocol == PROTOCOL_SFTP ? m_Sftp.SFTPgetFileSize() : m_iProtocol == PROTOCOL_ZMODEM ? m_Serial.getFileSize() : "";
        }

        public int setCustomFolder()
        {
            switch (m_iProtocol)
            {
                case PROTOCOL_SFTP:
                    m_Sftp.initCurrentDir();
                    return m_Sftp.OpenDirectory(CRJVResources.CUSTOM_FOLDER);
                case PROTOCOL_ZMODEM:
                    return m_Serial.setCustomerFolder();
                default:
                    return -3;
            }
        }

        public int setDefaultFolder()
        {
            switch (m_iProtocol)
            {
                case PROTOCOL_SFTP:
                    m_Sftp.initCurrentDir();
                    return m_Sftp.OpenDirectory(CRJVResources.DEFAULT_FOLDER);
                case PROTOCOL_ZMODEM:
                    return m_Serial.setDefaultFolder();
                default:
                    return -3;
            }
        }

        public int CmdOpenDirectory(string strDirName)
        {
            return m_iProtocol == PROTOCOL_SFTP ? m_Sftp.OpenDirectory(strDirName) : m_iProtocol == PROTOCOL_ZMODEM ? m_Serial.OpenDirectory(strDirName) : -3;
        }

        public int CmdDirectoryUp()
        {
            return m_iProtocol == PROTOCOL_SFTP ? m_Sftp.DirectoryUp() : m_iProtocol == PROTOCOL_ZMODEM ? m_Serial.DirectoryUp() : -3;
        }

        public string getCurrentDirectory()
        {
            return m_iProtocol == PROTOCOL_SFTP ? m_Sftp.getCurrentDir() : m_iProtocol == PROTOCOL_ZMODEM ? m_Serial.getCurrentDir() : "";
        }

        public void setCurrentDirectory(string strCurrentDir)
        {
            if (m_iProtocol == PROTOCOL_SFTP)
            {
                m_Sftp.setCurrentDir(strCurrentDir);
            }
            else if (m_iProtocol == PROTOCOL_ZMODEM)
            {
                m_Serial.setCurrentDir(strCurrentDir);
            }
        }
        #endregion

        #region data model
        public string getDataModelName(string strDModFile)
        {
            return new CP30BinaryFiles().getDataModelName(strDModFile);
        }

        public int assignDataModelName(string strDModFile)
        {
            return string.IsNullOrEmpty(getDataModelName(strDModFile)) ? -1 : 0;
        }
        #endregion

        #region assembly information
        public string getVersion()
        {
            return typeof(CP30CALVITEC_CommDispatcher).Assembly.GetName().Version.ToString();
        }

        public string getAssemblyName()
        {
            return typeof(CP30CALVITEC_CommDispatcher).Assembly.GetName().Name;
        }

        public string getCopyright()
        {
            AssemblyCopyrightAttribute attribute = (AssemblyCopyrightAttribute)Attribute.GetCustomAttribute(typeof(CP30CALVITEC_CommDispatcher).Assembly, typeof(AssemblyCopyrightAttribute));
            return attribute == null ? "" : attribute.Copyright;
        }

        public string getManufacturer()
        {
            AssemblyCompanyAttribute attribute = (AssemblyCompanyAttribute)Attribute.GetCustomAttribute(typeof(CP30CALVITEC_CommDispatcher).Assembly, typeof(AssemblyCompanyAttribute));
            return attribute == null ? "" : attribute.Company;
        }
        #endregion

        #region message list
        public string getFirstMsgItem()
        {
            return m_MsgHandler.getFirstItem();
        }

        public int getMsgItemID()
        {
            return m_MsgHandler.getItemID();
        }

        public string getNextMsgItem()
        {
            return m_MsgHandler.getNextItem();
        }

        public void clearMsgList()
        {
            m_MsgHandler.clearMsghandler();
        }

        public int getMsgCount()
        {
            return m_MsgHandler.getCount();
        }
        #endregion

        #region serial link
        public int setComPort(string strComPort)
        {
            if (m_Serial == null)
            {
                return -3;
            }
            int iPort;
            if (strComPort == null || !strComPort.StartsWith(CRJVResources.COMPORTPREFIX) || !int.TryParse(strComPort.Substring(CRJVResources.COMPORTPREFIX.Length), out iPort))
            {
                return -1040;
            }
            return m_Serial.initComPort(iPort);
        }

        public void setCallbackFuncIntPtr(IntPtr iptrProgressFunc)
        {
            if (m_Serial != null)
            {
                m_Serial.setDlgtProgressFunc(iptrProgressFunc);
            }
        }

        public int setCallbackProgressFunc([MarshalAs(UnmanagedType.SysUInt)] IntPtr FuncPtrProgress)
        {
            return m_Serial == null ? -3 : m_Serial.setCallbackProgressFunc(FuncPtrProgress);
        }

        public bool isCallbackFunctionSet()
        {
            return m_Serial != null && m_Serial.isCallbackFunctionSet();
        }

        /// <summary>
        /// The managed progress callback of the serial link; null removes it.
        /// </summary>
        public void setCallbackProgressDotNet35(Func<int, int, int, int, string, int> GenProgressFunc)
        {
            m_GenProgressFunc = GenProgressFunc;
            if (m_Serial != null)
            {
                m_Serial.setGenProgressFunc(GenProgressFunc);
            }
        }
        #endregion

        #region Ethernet link
        private CRJVCommSFTP Sftp
        {
            get
            {
                if (m_Sftp == null)
                {
                    setProtocol("SFTP");
                }
                return m_Sftp;
            }
        }

        public int setEthernetComParam(string strIPaddr, string strSubNetMask)
        {
            return Sftp.setEthernetComParam(strIPaddr, strSubNetMask);
        }

        public int setEthernetDeviceAddress(string strDeviceAddr)
        {
            return Sftp.setEthernetDeviceAddress(strDeviceAddr);
        }

        public string getIPAddress()
        {
            return Sftp.getIPAddress();
        }

        public string getSubNetMask()
        {
            return Sftp.getSubNetMask();
        }

        public void setSFTPUserAuthorisation(string strUserName, string strPassword)
        {
            Sftp.setSFTPUserAuthorisation(strUserName, strPassword);
        }

        public void resetSFTPUserAuthorisation()
        {
            Sftp.resetSFTPUserAuthorisation();
        }

        public int setSFTPPrivateKey(string strPrvtKeyFile)
        {
            return Sftp.setSFTPPrivateKey(strPrvtKeyFile);
        }

        public int SFTPConnect()
        {
            return Sftp.SFTPConnect();
        }

        public int checkCommPort()
        {
            if (m_iProtocol == PROTOCOL_ZMODEM)
            {
                return m_Serial.openSerialPort();
            }
            return Sftp.checkCommPort();
        }

        public int SFTPDisconnect()
        {
            return Sftp.SFTPClose();
        }

        public int SFTPgetConnectionState()
        {
            return Sftp.SFTPgetConnectionState();
        }

        public int setSFTPCallbackProgressFunc([MarshalAs(UnmanagedType.FunctionPtr)] IntPtr FuncPtrProgress)
        {
            return Sftp.setCallbackProgressFunc(FuncPtrProgress);
        }
        #endregion

        #region device identification
        public int deleteDeviceIDFile()
        {
            m_DeviceIDFile = null;
            if (!File.Exists(m_strDevIDFileSpec))
            {
                return 0;
            }
            try
            {
                File.Delete(m_strDevIDFileSpec);
            }
            catch (IOException)
            {
                return CRJVResources.FILENOTACCESSIBLE;
            }
            return 0;
        }

        public int extractDeviceIDFile()
        {
            deleteDeviceIDFile();
            int iResult;
            switch (m_iProtocol)
            {
                case PROTOCOL_SFTP:
                    iResult = m_Sftp.extractDeviceIDFile(m_strDevIDFileSpec);
                    break;
                case PROTOCOL_ZMODEM:
                    iResult = m_Serial.extractDeviceIDFileZMDM(m_strDevIDFileSpec);
                    break;
                default:
                    return -3;
            }
            if (iResult == 0)
            {
                m_DeviceIDFile = new CDeviceIDFile(m_strDevIDFileSpec);
            }
            return iResult;
        }

        public string getDevIDFileSpec()
        {
            return m_strDevIDFileSpec;
        }

        public string getDeviceType()
        {
            return m_DeviceIDFile == null ? "" : m_DeviceIDFile.changDevTypeToHdrFormat(m_DeviceIDFile.getDeviceType());
        }

        public string getRawDeviceType()
        {
            return m_DeviceIDFile == null ? "" : m_DeviceIDFile.getDeviceType();
        }

        public string getDeviceVersion()
        {
            return m_DeviceIDFile == null ? "" : m_DeviceIDFile.getDeviceVersionMajor().Trim();
        }

        public string getRawDeviceVersion()
        {
            return m_DeviceIDFile == null ? "" : m_DeviceIDFile.getDeviceVersionMajor();
        }

        public string getDeviceMinorVersion()
        {
            return m_DeviceIDFile == null ? "" : m_DeviceIDFile.getDeviceVersionMinor().Trim();
        }

        public string getRawDeviceMinorVersion()
        {
            return m_DeviceIDFile == null ? "" : m_DeviceIDFile.getDeviceVersionMinor();
        }

        public string getDevice2ndLng()
        {
            return m_DeviceIDFile == null ? "" : m_DeviceIDFile.getDevice2ndLng();
        }

        public string getDeviceFNumber()
        {
            return m_DeviceIDFile == null ? "" : m_DeviceIDFile.getDeviceFNumber();
        }

        public string getDeviceFeature(int ix, int iy)
        {
            return m_DeviceIDFile == null ? "" : m_DeviceIDFile.getDeviceFeature(ix, iy);
        }

        public string getDeviceFeature(string strSearchDescription)
        {
            return m_DeviceIDFile == null ? "" : m_DeviceIDFile.getDeviceFeature(strSearchDescription);
        }
        #endregion
    }
}
