using System;
using System.IO;
using System.Runtime.InteropServices;
using System.Windows.Forms;

namespace SyvaLin
{
    /// <summary>
    /// This GUID is the interface identity that COM clients bind to, so it must stay fixed. Clients
    /// also call members by slot position in declaration order, so adding, removing or reordering
    /// members breaks clients built against this layout. New members belong at the end.
    /// </summary>
    [Guid("059EBB82-CA5E-4F47-8713-7A6A5D61085E")]
    [ComVisible(true)]
    public interface IRJVCommInterface
    {
        /// <summary>
        /// Initialisiert die Klasse
        /// - Es wird ein Temp-Dir angelegt. In diesem Temp-Dir wird auch bei jedem Durchlauf die
        /// GetDeviceType.xml abgelegt. Im Falle eines Applikations-Fehlers wird dieses XML angehängt.
        /// Daher wird beim ERSTEN Einlesen Temp-Ordner gelöscht und neu angelegt.
        /// </summary>
        void CP30CALVITEC_initialise(string strTempWorkingDir);
        
        /// <summary>
        /// Stellt bereit:
        /// Initialisiert alle Objekte und legt Temp-Ordner an.
        /// Die Filelogs werden in extra Subfolder "FileLogs" abgelegt.
        /// Dieser Subfolder wird erst erzeugt, wenn ein FILE-LOG verwendet wird.
        /// </summary>
        void CP30CALVITEC_initialise(string strTempWorkingDir, string strLogFileDir);
        
        /// <summary>
        /// Destroy oder Freigabe der Ressourcen bewirkt folgendes:
        /// - Alle RAM- und Dateispeicher werden gelöscht / zurückgegeben
        /// - Ansteuern der Funktionen ist nach diesem Aufruf nicht mehr möglich.
        /// Wichtig: Klassenbeherbergende Applikation muss neu gestarten, um die Klasse wieder nutzen zu können.
        /// </summary>
        void Destroy();

        /// <summary>
        /// Parametriert die Protokoll-Klasse.
        /// Die Parametrierung wird im entsprechenden Modus aktiv.
        /// Bei Wechsel muss aktuell Klasse neu instanziiert werden.
        ///  Parameter:
        /// - SERIELL: COM-PORT als String in der Form COMx
        /// - ETHERNET: String mit IP-Addresse, z.b. "192.168.10.6"
        /// - FILELOG:  String mit Pfad und Filename zur XML-Datei; optional ein "$DIR$" für das Notebook-Desktop
        /// Return:
        ///  -1 = Fehler
        ///  0 = OK
        /// </summary>
        int setProtocol(string strProtocolName);
        
        /// <summary>
        /// Parametriert die Protokoll-Klasse.
        /// Zusätzlich wird der Modus des Protokolls EINMAL festgelegt.
        /// Mit der eingestellten Protokoll-Parametrierung kann dann im Backup-Modus nur der Datei-Transfer ausgeführt werden.
        /// Return:
        /// - -1 = Fehler
        ///  0 = OK
        /// </summary>
        int setProtocol(string strProtocolName, int iMode);
        
        /// <summary>
        /// Funktion ist aktuell 'not supported'
        /// </summary>
        bool setAuthorisationData(string strUserName, string strUserPW);
        
        /// <summary>
        /// Funktion ist aktuell 'not supported'
        /// </summary>
        bool isUserAuthorisationValid();

        /// <summary>
        /// Funktion wird für ZModem benötigt !
        /// Für korrektes Transferieren der Filenamen (mit richtigem Mapping) muss der
        /// Filename und Filepath als HEX codiert werden. Dafür wird die richtige CodingPage benötigt.
        /// Die CP wird ausgewählt, um entsprechendes Mapping zu realisieren.
        /// Entsprechende Encoding-IDs sind z.b. hier zu finden:
        /// https://msdn.microsoft.com/en-us/library/system.text.encoding(v=vs.110).aspx
        /// </summary>
        void setCodePageForZModemFileName(int iCodePage);

        /// <summary>
        /// Setzt die Datei die an das Gerät übertragen werden soll fest.
        /// Die Datei wird bei der nächste Übertragung an das Gerät übertragen.
        /// /Notwendig für setFile2Transmit zum ... in die Klasse
        /// SoftComm folgenden neuen Wert einführen:
        /// - TransferType
        ///    0 = RX-Datei vom CP30
        ///    1 - TX-Datei an den CP30
        /// </summary>
        /// <returns>
        /// liefert den Rückgabewert der aufgerufenen Funktion:
        ///  0 =  ok
        /// -1:  file does not exist
        /// -2:  transfer type not defined
        /// -3:  CComm not initialised
        /// </returns>
        int SetFile2Send(string strFileSpec);
        
        /// <summary>
        /// Führt den Dateitransfer an den CP30 durch.
        /// Vorher muss Datei mit setFile2Transmit(ClassSoftComm::TransferType, strFileSpec) festgelegt werden.
        /// Rückgabewerte
        /// 0: ok
        /// -1: transfer aborted with status
        /// -2: invalid user
        /// -3: invalid function call
        /// </summary>
        /// <returns>Status</returns>
        int sendFile();
        
        /// <summary>
        /// Lädt die Datei vom Gerät in einen temporären Ordner auf dem Zielrechner.
        /// /For the desktop application.
        /// </summary>
        /// <param name="strRemoteFileName">Datei im Format 'x:\xxx.zip'</param>
        /// <param name="strLocalFileDescr">Als Vorgriff auf die Unterstützung von PC200 in CALVITEC</param>
        int receiveFile(string strRemoteFileName, string strLocalFileDescr);
        
        /// <summary>
        /// Liefert die Datei-Spec auf der Datei des neu empfangenen DataModel.
        /// </summary>
        /// <returns>Im Format D:\Temp\DataModelTemp\DataModel50101234.ZIP</returns>
        string getReceivedFileSpec();
        
        /// <summary>
        /// The out parameter reaches COM clients as a by-reference argument; scripting clients that
        /// only pass by value cannot read it back. It returns the local file spec of the received
        /// data model alongside the int status.
        /// </summary>
        int receiveDatamodelFile(string strRemoteFileName, string strLocalFolder, out string strDModFileSpec);
        
        /// <summary>
        /// Terminiert die Datei-Transmission an den CP30.
        /// Wenn Transmission ohne Fehler läuft, dann überflüssig.
        /// Wichtig: Am Ende jeder Datei-Übertragung an den CP30 muss unbedingt diese Funktion
        /// ausgeführt werden.
        /// </summary>
        void closeFileTransmission();

        /// <summary>
        /// löscht die im Parameter übergebene Datei auf dem Gerät.
        /// </summary>
        int deleteFile(string strRemoteFileName);

        /// <summary>
        /// Stellt bereit:
        /// Bewirkt einen Software-Restart des Devices.
        /// Primärer Zweck: nach Customer-Firmware-Update.
        /// </summary>
        int restartDevice();

        /// <summary>
        /// Takes no arguments, so which files are transferred must already be set by earlier calls
        /// on the same instance.
        /// </summary>
        int transferCustomerFiles();

        /// <summary>
        /// Lädt die aktuelle Device-Kommando-Liste herunter.
        /// Das Laden der DeviceList enthält die Device-Kommando-Liste.
        /// Es wird dann festgelegt welcher Datensatz als nächstes genutzt wird.
        /// Liegen mehrere Datensätze aufgrunders setFileType oder
        /// setFile2Receive im Speicher vor, so wird der letzte genutzt.
        /// Rückgabewerte: Anzahl der Zeilen
        /// </summary>
        int getDirList();

        /// <summary>
        /// Liefert die Anzahl der gelesenen Items.
        /// </summary>
        int NrOfListItems();

        /// <summary>
        /// Liefert den ersten Item der Dir-Liste.
        /// </summary>
        string getFirstItem();

        /// <summary>
        /// Stellt bereit: Entscheidung ob im letzten getFileType eine
        /// Files oder Directory angesprochen wurde.
        /// Return: true wenn File, false wenn Directory.
        /// </summary>
        bool isFile();

        /// <summary>
        /// Gibt nächsten Datensatz als Ergebnis des DevCMD_Commands: getFileType.
        /// Return: Alle Felder eines Datensatzes getrennt mit einem Doppelpunkt.
        /// </summary>
        string getNextItem();

        /// <summary>
        /// Liefert das Datum und Uhrzeit der Datei zusammen.
        /// </summary>
        string getFileTime();

        /// <summary>
        /// The getFileName, getFileType, getFileSize and getFileTime accessors read fields of the
        /// current directory item, so they follow getFirstItem or getNextItem.
        /// </summary>
        string getFileName();

        /// <summary>
        /// Liefert die FileEndung.
        /// </summary>
        string getFileType();

        /// <summary>
        /// The size is returned as a string, not a number, so callers have to parse it themselves.
        /// </summary>
        string getFileSize();

        /// <summary>
        /// prüft ob letzto Item des getDirList Datensatzes einem DataModel entspricht;
        /// wenn ja: wird Datamodelname zurückgeliegert (kann dann als nächstes mit getNextItem() abgefragt werden.
        /// wenn nein: es wird "noDatamodelname" als Ret zurückgeliefert.
        /// </summary>
        string getDataModelName(string strDModFile);

        /// <summary>
        /// Returns an int status, unlike getDataModelName, which returns the name text.
        /// </summary>
        int assignDataModelName(string strDModFile);

        /// <summary>
        /// setCustomFolder and setDefaultFolder take no path, so they switch between folder
        /// locations known to the implementation.
        /// </summary>
        int setCustomFolder();
        int setDefaultFolder();

        /// <summary>
        /// CmdOpenDirectory and CmdDirectoryUp change the remote directory that getDirList lists
        /// next.
        /// </summary>
        int CmdOpenDirectory(string strDirName);
        int CmdDirectoryUp();

        /// <summary>
        /// The getter and setter pair lets a client save the current directory as a string and
        /// restore it later.
        /// </summary>
        string getCurrentDirectory();
        void setCurrentDirectory(string strCurrentDir);

        /// <summary>
        /// Liefert den aktuellen Wert
        /// </summary>
        string getVersion();

        /// <summary>
        /// MinVales wegen Kompatibilität;
        /// statisch eingestellter Wert (CALVITEC)
        /// </summary>
        string getAssemblyName();

        /// <summary>
        /// Overloaded members such as CP30CALVITEC_initialise, setProtocol and getDeviceFeature are
        /// exported to COM under decorated names, so COM and script clients cannot call them by the
        /// plain C# name.
        /// </summary>
        string getCopyright();

        string getManufacturer();

        /// <summary>
        /// Liefert Text der letzten Nachricht zurück.
        /// </summary>
        string getFirstMsgItem();

        /// <summary>
        /// Liefert ID der letzten Nachricht zurück.
        /// </summary>
        int getMsgItemID();

        /// <summary>
        /// Liefert Text der nächsten Nachricht zurück.
        /// </summary>
        string getNextMsgItem();

        /// <summary>
        /// Erzeugt eine neue Liste in der die Nachrichten abgelegt werden.
        /// </summary>
        void clearMsgList();

        /// <summary>
        /// Liefert Anzahl der geloggten Nachrichten zurück.
        /// </summary>
        int getMsgCount();

        /// <summary>
        /// Setzt den COM-Port
        /// Setzt als Parameter für die serielle Verbindung,
        /// die gewünschte COM-Schnittstelle fest.
        /// </summary>
        /// <returns>
        /// liefert den Rückgabewert der aufgerufenen Funktion:
        ///  0 =  ok
        /// </returns>
        int setComPort(string strComPort);

        /// <summary>
        /// Three ways of registering a progress callback exist. This one takes a raw pointer with
        /// default marshaling.
        /// </summary>
        void setCallbackFuncIntPtr(IntPtr iptrProgressFunc);
        /// <summary>
        /// SysUInt passes the callback address as a pointer-sized unsigned integer, so it is 4
        /// bytes in a 32-bit process and 8 bytes in a 64-bit one.
        /// </summary>
        int setCallbackProgressFunc([MarshalAs(UnmanagedType.SysUInt)] IntPtr FuncPtrProgress);
        /// <summary>
        /// Lets a client check for a registered callback before starting a transfer that reports
        /// progress.
        /// </summary>
        bool isCallbackFunctionSet();

        /// <summary>
        /// The IP address and subnet mask are passed as strings. getIPAddress and getSubNetMask
        /// return the stored values in the same form.
        /// </summary>
        int setEthernetComParam(string strIPaddr, string strSubNetMask);
        /// <summary>
        /// Sets the device's own address, which is separate from the local parameters set by
        /// setEthernetComParam.
        /// </summary>
        int setEthernetDeviceAddress(string strDeviceAddr);
        string getIPAddress();
        string getSubNetMask();

        /// <summary>
        /// Username and password are one SFTP authentication route. resetSFTPUserAuthorisation
        /// clears them, and setSFTPPrivateKey supplies a key file instead.
        /// </summary>
        void setSFTPUserAuthorisation(string strUserName, string strPassword);
        void resetSFTPUserAuthorisation();
        /// <summary>
        /// Takes a file path, not key content, so the file must be readable by the hosting process.
        /// The int result reports the status.
        /// </summary>
        int setSFTPPrivateKey(string strPrvtKeyFile);
        /// <summary>
        /// SFTPConnect, SFTPDisconnect and SFTPgetConnectionState all report through an int, and
        /// these calls use the SecureBlackbox SFTP client.
        /// </summary>
        int SFTPConnect();
        /// <summary>
        /// Returns an int status for the configured communication port without taking a port
        /// argument.
        /// </summary>
        int checkCommPort();
        int SFTPDisconnect();
        int SFTPgetConnectionState();
        /// <summary>
        /// Like setCallbackProgressFunc, this passes the unmanaged function pointer for SFTP
        /// progress as a pointer-sized integer.
        /// </summary>
        int setSFTPCallbackProgressFunc([MarshalAs(UnmanagedType.SysInt)] IntPtr FuncPtrProgress);

        /// <summary>
        /// deleteDeviceIDFile and extractDeviceIDFile manage the local device ID file whose path
        /// getDevIDFileSpec returns.
        /// </summary>
        int deleteDeviceIDFile();
        int extractDeviceIDFile();

        /// <summary>
        /// The device type, version, minor version, 2ndLng and FNumber getters below return strings
        /// read from the device ID data.
        /// </summary>
        string getDevIDFileSpec();
        string getDeviceType();
        /// <summary>
        /// Each Raw variant returns the value as read, while the plain getter may return it in a
        /// different form.
        /// </summary>
        string getRawDeviceType();
        string getDeviceVersion();
        string getRawDeviceVersion();
        string getDeviceMinorVersion();
        string getRawDeviceMinorVersion();
        string getDevice2ndLng();
        string getDeviceFNumber();

        /// <summary>
        /// functionality for C# applications.
        /// For COM we need byte-array parameter,
        /// that's not realizable in VBS.
        /// </summary>
        /// <param name="ix">
        /// The "x" index of the requested element.
        /// (starts beginning with index 0!)
        /// Unused if string search is used.
        /// </param>
        /// <param name="iy">
        /// The "y" index of the requested element.
        /// (starts beginning with index 0!)
        /// Unused if string search is used.
        /// </param>
        /// <returns>
        /// the sub-string of the leaf
        /// for the parameters ix,iy legal XY-values</returns>
        string getDeviceFeature(int ix, int iy);

        /// <summary>
        /// functionality for C# applications.
        /// For COM we need byte-array parameter,
        /// that's not realizable in VBS.
        /// </summary>
        /// <param name="strSearchDescription">
        /// The search string for the requested element.
        /// In VBS we have to use "feature_string1FS4FScaptelement" to identify
        /// the feature which is described by contained FS4FS (file separator)
        /// It doesn't realised searching in all descriptions.
        /// </param>
        /// <returns>
        /// The sub-string of the leaf
        /// for the searched description.
        /// The first match from top is used.
        /// Format:
        /// 
        /// "component order,MASTER"
        /// i.e.
        /// "CPL1,MASTER"
        /// </returns>
        string getDeviceFeature(string strSearchDescription);
    }
}
