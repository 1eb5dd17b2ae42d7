using System;
using System.Collections.Generic;

/// <summary>
/// The rest of KommProzedurType: the connection it opens (serial port or Ethernet tunnel), the
/// device login, and the memory reads.
/// </summary>
public partial class KommProzedurType
{
    public enum AuthenticationResult
    {
        Success,
        Cancelled,
        Failed
    }

    /// <summary>
    /// Status handed to the login handler (the application's authentication modes 0 to 9).
    /// </summary>
    public enum ErrorCode
    {
        INIT = 0,
        INSUFFICIENT_RIGHTS = 2,
        AUTHENTICATION_FAILURE = 4,
        LOGIN_SECONDS_REBLOCK_USER = 5,
        LOGIN_USER_BLOCKED = 9
    }

    /// <summary>
    /// Code of a valid reply to a read or write.
    /// </summary>
    public enum NegativeMeldungEnum
    {
        GueltigeAntwort = CodeGueltig
    }

    /// <summary>
    /// Codes of a request that needs a login (800) or more rights than the user has (801).
    /// </summary>
    public const int UserLoginRequested = 800;

    public const int UserLoginNotGranted = 801;

    /// <summary>
    /// Bytes of one memory block telegram.
    /// </summary>
    public const int SPEICHER_BLOCK_BYTES = 50;

    /// <summary>
    /// Login handler's answer when it supplied a user name and password.
    /// </summary>
    const int LOGIN_SUPPLIED = 0;

    public int m_iTimeout;

    private TeldiagKlassen.ConnectionTypeEnum ConnectionType;

    private SerialPortSettings SerialSettings;

    private EthernetSettings EthernetVerbindung;

    unsafe private void* TunnelHandle;

    private void KommProzedurInit()
    {
        unsafe
        {
            EEPromInhaltPtr = (EEPromInhaltStruct*)Module1.AllocateBlock(1144UL);
        }
        m_iTimeout = ResponseDelay;
        deviceName = string.Empty;
        dmodVersion = string.Empty;
    }

    public TeldiagKlassen.ConnectionTypeEnum GetConnectionType()
    {
        return ConnectionType;
    }

    public void SetSerialSettings(SerialPortSettings settings)
    {
        ConnectionType = TeldiagKlassen.ConnectionTypeEnum.ConnTypeSerial;
        SerialSettings = settings;
        GeraeteAdresse = settings.deviceAddress;
        m_iTimeout = ResponseDelay = settings.timeout;
    }

    public void SetEthernetSettings(EthernetSettings settings)
    {
        ConnectionType = TeldiagKlassen.ConnectionTypeEnum.ConnTypeEthernet;
        EthernetVerbindung = settings;
        GeraeteAdresse = settings.DeviceAddress;
        m_iTimeout = ResponseDelay = settings.Timeout;
    }

    /// <summary>
    /// A tunnel opened by the caller; it stays open when the connection closes.
    /// </summary>
    public unsafe void SetTunnel(void* handle, int deviceAddress, int timeout)
    {
        ConnectionType = TeldiagKlassen.ConnectionTypeEnum.ConnTypeEthernet;
        EthernetVerbindung = null;
        TunnelHandle = handle;
        GeraeteAdresse = deviceAddress;
        m_iTimeout = ResponseDelay = timeout;
    }

    /// <summary>
    /// Opens the configured link and normalises the device's frame count bit; the device's
    /// identification gives deviceName and dmodVersion. Returns 0 when the device answered, else
    /// the code of the normalisation.
    /// </summary>
    public unsafe int SchnittstelleOefnen()
    {
        if (ConnectionType == TeldiagKlassen.ConnectionTypeEnum.ConnTypeSerial)
        {
            IKommPtr = new SerialKomm(SerialSettings);
        }
        else if (EthernetVerbindung != null)
        {
            IKommPtr = new EthernetKomm(EthernetVerbindung);
        }
        else
        {
            IKommPtr = new EthernetKomm(TunnelHandle, ResponseDelay);
        }
        int result = NormFcb();
        if (result != 115)
        {
            return result;
        }
        deviceName = GeraeteInfo.Name;
        dmodVersion = new string(GeraeteType.DatModVersion);
        return 0;
    }

    /// <summary>
    /// Asks the registered handler for a user name and password and logs in with them until the
    /// device accepts, the user cancels, or the device blocks the user. Reads made during the login
    /// do not start another one.
    /// </summary>
    private unsafe AuthenticationResult Authenticate(bool insufficientRight)
    {
        if (AuthenticationRunning || LoginUserHandler == null)
        {
            return AuthenticationResult.Failed;
        }
        AuthenticationRunning = true;
        try
        {
            string deviceType = string.Empty, softwareVersion = string.Empty, fNumber = string.Empty;
            string lastSuccessfulTime = string.Empty, lastSuccessfulDate = string.Empty;
            string lastFailedTime = string.Empty, lastFailedDate = string.Empty;
            bool configDisabled = false, remoteAuthentication = false;
            int userCount, failedLoginCnt = 0, signatureKeys = 0;
            List<string> usernames = new List<string>();

            GetDeviceType(ref deviceType);
            GetSoftwareVersion(ref softwareVersion);
            GetFNumber(ref fNumber);
            GetUserCount(out userCount);
            GetUserNames(userCount, ref usernames);
            IsCSConfigDisabled(ref configDisabled);
            GetRemoteAuthentication(ref remoteAuthentication);
            GetSignatureKeysSupport(ref signatureKeys);
            GetLastSuccessfulLoginDetails(ref lastSuccessfulTime, ref lastSuccessfulDate);
            GetLastFailedLoginDetails(ref failedLoginCnt, ref lastFailedTime, ref lastFailedDate);

            int errorCode = (int)(insufficientRight ? ErrorCode.INSUFFICIENT_RIGHTS : ErrorCode.INIT);
            int errorArg = 0;
            while (true)
            {
                string username = string.Empty;
                string password = string.Empty;
                int answer = LoginUserHandler(deviceType, softwareVersion, fNumber, usernames.ToArray(),
                    ref username, MAX_IEC103_CSED3_USERNAME_LENGTH, ref password, MAX_IEC103_CSED3_PASSWORD_LENGTH,
                    errorCode, errorArg, remoteAuthentication ? 1 : 0, failedLoginCnt,
                    (lastSuccessfulDate + " " + lastSuccessfulTime).Trim(), (lastFailedDate + " " + lastFailedTime).Trim(),
                    configDisabled, !configDisabled, signatureKeys);
                if (answer != LOGIN_SUPPLIED)
                {
                    if (LoginCancelledHandler != null)
                    {
                        LoginCancelledHandler();
                    }
                    return AuthenticationResult.Cancelled;
                }

                int result = Login(username, password);
                if (result < 0)
                {
                    return AuthenticationResult.Failed;
                }
                if (result == CodeGueltig)
                {
                    if (LoginAcceptedHandler != null)
                    {
                        LoginAcceptedHandler(deviceType, softwareVersion);
                    }
                    return AuthenticationResult.Success;
                }
                int code = errorCode, arg = errorArg;
                if (SetupLoginFailedErrorCodeAndArg(EmpfangsTelegramm, &code, &arg) < 0)
                {
                    return AuthenticationResult.Failed;
                }
                errorCode = code;
                errorArg = arg;
                if (errorCode == (int)ErrorCode.LOGIN_USER_BLOCKED)
                {
                    return AuthenticationResult.Failed;
                }
            }
        }
        finally
        {
            AuthenticationRunning = false;
        }
    }

    /// <summary>
    /// Sends the user name, the salt and the salted password hash (in four parts of 16 characters)
    /// and asks the device to check them; returns CodeGueltig when it accepted the login.
    /// </summary>
    private int Login(string username, string password)
    {
        string salt;
        string reply = string.Empty;
        string hash = GenerateEncryptedPassword(username, password, out salt);
        int result = WriteString(CS_ADDR_HIGH, USRNAME_ADDR_LOW, username, ref reply);
        if (result != 0)
        {
            return result;
        }
        result = WriteString(CS_ADDR_HIGH, SALT_ADDR_LOW, salt, ref reply);
        if (result != 0)
        {
            return result;
        }
        int[] parts = { EP1_ADDR_LOW, EP2_ADDR_LOW, EP3_ADDR_LOW, EP4_ADDR_LOW };
        for (int i = 0; i < parts.Length; i++)
        {
            result = WriteString(CS_ADDR_HIGH, parts[i], hash.Substring(16 * i, 16), ref reply);
            if (result != 0)
            {
                return result;
            }
        }
        return AdresseSchreiben(CS_ADDR_HIGH, CHKLOGIN_ADDR_LOW, P30_CSBRICK_VERSION, 41);
    }

    /// <summary>
    /// Reads ByteAnzahl bytes of the device memory from Offset on, one telegram of up to 50 bytes
    /// per element of Bereich (each element gets its offset, selector and count). Returns the
    /// number of bytes read or a negative code. Reserve is not used.
    /// </summary>
    public int SpeicherBereichLesen(uint Offset, uint Selector, int ByteAnzahl, DumpElementType[] Bereich, int ElementAnzahl, long Reserve)
    {
        if (IKommPtr == null)
        {
            return -121;
        }
        int gelesen = 0;
        int element = 0;
        while (gelesen < ByteAnzahl)
        {
            if (element >= ElementAnzahl)
            {
                EmpfTeleAuswertung.AbbruchCode = -119;
                return EmpfTeleAuswertung.AbbruchCode;
            }
            int anzahl = Math.Min(SPEICHER_BLOCK_BYTES, ByteAnzahl - gelesen);
            int result = SpeicherBlockLesen((uint)(Offset + gelesen), Selector, anzahl);
            if (result != CodeGueltig)
            {
                return result;
            }
            DumpElementType ziel = new DumpElementType();
            Buffer.BlockCopy(TelegrammPruefType.Daten, 0, ziel.Daten, 0, anzahl);
            ziel.Anzahl = anzahl;
            ziel.Offset = (uint)(Offset + gelesen);
            ziel.Selector = Selector;
            ziel.Valid = TRUE;
            Bereich[element] = ziel;
            element++;
            gelesen += anzahl;
        }
        return gelesen;
    }

    /// <summary>
    /// One memory block request, polled until its reply arrives; a login request is answered and
    /// the block asked for again.
    /// </summary>
    private int SpeicherBlockLesen(uint HelpOffset, uint HelpSelector, int HelpByteAnzahl)
    {
        Offset = HelpOffset;
        Selector = HelpSelector;
        TeleByteAnzahl = (byte)HelpByteAnzahl;
        bool gesendet = false;
        AnfTime = Module1.clock();
        while (true)
        {
            if (!gesendet && SchutzEmpfPufferVoll == 0)
            {
                BefSpeicherBlockRead();
                gesendet = true;
                AnfTime = Module1.clock();
            }
            else if (ErkenneDatenKlasse1() == TRUE)
            {
                LesenDatenKlasse1();
            }
            else
            {
                LesenDatenKlasse2();
            }
            int RetVal = SendeEmpfange();
            MonitorAusgabe();
            if (RetVal < 0)
            {
                EmpfTeleAuswertung.AbbruchCode = -117;
                EmpfTeleAuswertung.ResultCode = RetVal;
                return EmpfTeleAuswertung.AbbruchCode;
            }
            AktTime = Module1.clock();
            if (Math.Abs(AktTime - AnfTime) > ResponseDelay)
            {
                CloseCom();
                throw new TimeoutException();
            }
            ErkenneSchutzEmpfBufUeberlauf();
            if (ErkenneZurueckweisung() == TRUE)
            {
                PruefeZurueckweisung();
                if (IsLoginRequired() != 0 || IsInsufficientRight() != 0)
                {
                    AuthenticationResult result = Authenticate(IsInsufficientRight() != 0);
                    if (result == AuthenticationResult.Success)
                    {
                        return SpeicherBlockLesen(HelpOffset, HelpSelector, HelpByteAnzahl);
                    }
                    EmpfTeleAuswertung.AbbruchCode = (result == AuthenticationResult.Cancelled) ? CANCELRETURNTRANSFER : UserLoginRequested;
                    return EmpfTeleAuswertung.AbbruchCode;
                }
                EmpfTeleAuswertung.AbbruchCode = CANCELRETURNTRANSFER;
                return EmpfTeleAuswertung.AbbruchCode;
            }
            if (ErkenneUeberwachung() == TRUE)
            {
                PruefeUeberwachung();
                return EmpfTeleAuswertung.AbbruchCode;
            }
            if (ErkenneSingleBlockTransferMeldung() == TRUE && PruefeSingleBlockTransferMeldung() == TRUE)
            {
                return EmpfTeleAuswertung.AbbruchCode;
            }
        }
    }

    /// <summary>
    /// Reads Anzahl bytes of a slot's EEPROM (the slot number is the memory selector) from Start on
    /// into the EEPROM block; returns the number of bytes read or a negative code. The slot text is
    /// the caller's label of the slot.
    /// </summary>
    unsafe private int EEPromBytesLesen(int SteckplatzNummer, sbyte* SteckplatzText, int Start, int Anzahl)
    {
        DumpElementType[] bereich = new DumpElementType[(Anzahl + SPEICHER_BLOCK_BYTES - 1) / SPEICHER_BLOCK_BYTES];
        int result = SpeicherBereichLesen((uint)Start, (uint)SteckplatzNummer, Anzahl, bereich, bereich.Length, 0L);
        if (result < 0)
        {
            return result;
        }
        byte* ziel = (byte*)EEPromInhaltPtr;
        int position = 0;
        foreach (DumpElementType element in bereich)
        {
            for (int i = 0; i < element.Anzahl && Start + position < 1144; i++)
            {
                ziel[Start + position] = element.Daten[i];
                position++;
            }
        }
        return result;
    }
}
