/*
 * Runs request and reply exchanges with a device and handles login rejections inside them. The
 * read and write methods store the target address and send their command once SchutzEmpfPufferVoll
 * is 0. They then poll with class 1 or class 2 requests through SendeEmpfange until a matching
 * reply, a rejection, an unknown start byte or the ResponseDelay window ends the loop. Rejections
 * are sorted into no login and insufficient right; Authenticate is called, and on success the
 * method reruns itself from the start. The private helpers read user names, device identity and
 * login history, and AnfTime and EmpfTeleAuswertung are instance state shared by the loops.
 */
using System;
using System.Collections.Generic;
using System.Text;
using System.Runtime.ExceptionServices;
using System.Collections;
using System.Security;
using System.Threading;

public partial class KommProzedurType : TelegrammType
{
    /// <summary>
    /// Signature of the login prompt callback. It receives device type, software version, F number,
    /// a list of user names, an error code and argument, the authentication mode and the login
    /// history. Its ref parameters let the handler hand back a username and a password, and it also
    /// returns an int result.
    /// </summary>
    public delegate int dLoginRequiredCS_delegate(string type, string softwareVersion,
        string fNumber, string[] availableUsernames, ref string username, int usernameMaxLength,
        ref string password, int passwordMaxLength, int errorCode, int errorArg, int authenticationMode,
        int failedLoginCnt, string lastSuccessfullLogin, string lastFailedLogin, bool configDisabled, bool defaultPasswordAllowed, int signatureKey);

    /// <summary>
    /// Signature of the callback for an accepted login; it gets the device type and the software
    /// version as text.
    /// </summary>
    public delegate int dLoginAcceptedCS_delegate(string deviceType, string softwareVersion);

    public delegate void dLoginCancelledCS_delegate();

    /// <summary>
    /// The handler fields are plain public fields, so callers can set or replace each callback at
    /// any time.
    /// </summary>
    public dLoginRequiredCS_delegate LoginUserHandler;

    public dLoginAcceptedCS_delegate LoginAcceptedHandler;

    public dLoginCancelledCS_delegate LoginCancelledHandler;

    /// <summary>
    /// Unmanaged block that FreeEEPromInhalt releases with size 1144; a null value means nothing is
    /// held, so releasing it can run more than once.
    /// </summary>
    unsafe private EEPromInhaltStruct* EEPromInhaltPtr;

    public string deviceName;
    public string dmodVersion;

    /// <summary>
    /// AktTime holds the last clock sample taken after an exchange, and AnfTime marks the start of
    /// the current timeout window. Both are instance fields, so the loops read and reset the same
    /// AnfTime, while NormFcb declares a local of that name instead.
    /// </summary>
    int AktTime;
    int AnfTime;
    const int P30_CSBRICK_VERSION = 2;
    /// <summary>
    /// Addresses are given as a high part and a low part. CS_ADDR_HIGH combined with
    /// USERNAME_COUNT_ADDR_LOW, or with low parts from MPA_LOW_CS_USERNAME1 onward, addresses the
    /// user count and the user name slots.
    /// </summary>
    const int CS_ADDR_HIGH = 180;
    const int USERNAME_COUNT_ADDR_LOW = 2;
    const int EP1_ADDR_LOW = 5;
    const int EP2_ADDR_LOW = 6;
    const int EP3_ADDR_LOW = 7;
    const int EP4_ADDR_LOW = 8;
    const int SALT_ADDR_LOW = 9;
    const int USRNAME_ADDR_LOW = 1;
    const int DISPLAYROLE_ADDR_LOW = 13;
    const int LOGOUT_ADDR_LOW = 32;
    const int CHKLOGIN_ADDR_LOW = 35;
    /// <summary>
    /// Code from AdresseSchreibenText that WriteString treats as a completed write and turns into
    /// 0.
    /// </summary>
    const int WRITE_SUCCESSFUL = 117;
    /// <summary>
    /// Set as AbbruchCode when a rejection is neither a login case nor a rights case, or when
    /// Authenticate reports Cancelled. The text read helpers treat it as a failure and leave their
    /// outputs untouched.
    /// </summary>
    const int CANCELRETURNTRANSFER = 112;
    /// <summary>
    /// Upper bound on the name slots GetUserNames reads, whatever count the device reports. With
    /// MPA_LOW_CS_USERNAME1 at 16, the slots span low addresses 16 to 30.
    /// </summary>
    const int MAX_IEC103_RBAC_USERS_LIST = 15;
    const int MPA_LOW_CS_USERNAME1 = 16;
    /// <summary>
    /// Numeric identity parameters read by GetDeviceType, GetSoftwareVersion and GetFNumber. The F
    /// number is split across low addresses 124 and 125, both under high part 2.
    /// </summary>
    const int MPA_LOW_DM_DEVICE_TYPE = 0;
    const int MPA_HIGH_DM_DEVICE_TYPE = 0;
    const int MPA_LOW_DM_SOFTWARE_VERSION = 167;
    const int MPA_HIGH_DM_SOFTWARE_VERSION = 10;
    const int MPA_LOW_DM_F_NUMBER_LOW = 124;
    const int MPA_HIGH_DM_F_NUMBER_LOW = 2;
    const int MPA_LOW_DM_F_NUMBER_HIGH = 125;
    const int MPA_HIGH_DM_F_NUMBER_HIGH = 2;
    /// <summary>
    /// Length limits for the CS password and username. NormFcb also passes the username limit, 20,
    /// to SpontanmeldungenLesen as its telegram count.
    /// </summary>
    const int MAX_IEC103_CSED3_PASSWORD_LENGTH = 50;
    const int MAX_IEC103_CSED3_USERNAME_LENGTH = 20;
    /// <summary>
    /// Login failure details read by SetupLoginFailedErrorCodeAndArg, all under high part 180.
    /// </summary>
    const int MPA_HIGH_DM_CS_MAX_LOGIN_ATTEMPTS = 180;
    const int MPA_LOW_DM_CS_MAX_LOGIN_ATTEMPTS = 11;
    const int MPA_HIGH_DM_CS_LOGIN_ATTEMPTS_LEFT = 180;
    const int MPA_LOW_DM_CS_LOGIN_ATTEMPTS_LEFT = 10;
    const int MPA_HIGH_DM_CS_BLOCK_TIME_LEFT = 180;
    const int MPA_LOW_DM_CS_BLOCK_TIME_LEFT = 12;
    const int MPA_HIGH_CS_COMMS_USERNAME = 180;
    const int MPA_LOW_CS_COMMS_USERNAME = 43;
    const string CS_IEC103_DEFAULT_USER = "DefaultUser";
    /// <summary>
    /// Settings and login history read by the private Get and Is helpers, all under high part 180
    /// with the low parts listed below.
    /// </summary>
    const int MPA_HIGH_DM_CS = 180;
    const int MPA_LOW_DM_CS_CONFIG_DISABLED = 44;
    const int MPA_LOW_DM_CS_AUTHENTICATION_MODE = 50;
    const int MPA_LOW_DM_CS_UNSUCCESSFUL_LOGIN_COUNTER = 51;
    const int MPA_LOW_DM_CS_TIME_LAST_SUCCESSFUL_LOGIN = 52;
    const int MPA_LOW_DM_CS_DATE_LAST_SUCCESSFUL_LOGIN = 53;
    const int MPA_LOW_DM_CS_TIME_LAST_UNSUCCESSFUL_LOGIN = 54;
    const int MPA_LOW_DM_CS_DATE_LAST_UNSUCCESSFUL_LOGIN = 55;
    const int MPA_LOW_DM_CS_SIGNATURE_KEYS_SUPPORT = 61;

    private bool AuthenticationRunning = false;

    /// <summary>
    /// Classifies the telegram now in EmpfangsTelegramm and returns a code that tells the caller
    /// whether to stop polling. Rejections become 800, 801 or CANCELRETURNTRANSFER without any
    /// authentication here; that is left to the caller. Recognised data telegrams return their
    /// AbbruchCode, and the address-bound ones do so only when their address equals AdrHi and
    /// AdrLo. An unrecognised telegram returns FALSE, and an unknown start byte gives -117.
    /// </summary>
    private int MeldungPruefen(int AdrHi, int AdrLo)
    {

        // Receive buffer berlauf erkennen
        ErkenneSchutzEmpfBufUeberlauf();

        // Sendetelegramm Startkennung auswerten
        switch (EmpfangsTelegramm[0])
        {
            // Only these three start values are accepted. Among them, only a 104 telegram with 104
            // again at index 3 is examined further, so the other two fall through to FALSE.
            case 16: case 104:
            case 229:

                // Gltige Meldung
                if ((EmpfangsTelegramm[0] == 104) && (EmpfangsTelegramm[3] == 104))
                {

                    // NormFCB aktivieren/deaktivieren
                    ErkenneNormFcbMeldung();

                    // PruefeZurueckweisung runs before IsLoginRequired and IsInsufficientRight are
                    // asked. The login case is tested first, so a telegram matching both gives
                    // 800.
                    if (ErkenneZurueckweisung() == TRUE)
                    {
                        PruefeZurueckweisung();
                        if (IsLoginRequired() != 0)
                        {
                            EmpfTeleAuswertung.AbbruchCode = 800;               // authentication required
                        }
                        else if (IsInsufficientRight() != 0)
                        {
                            EmpfTeleAuswertung.AbbruchCode = 801;               // authenticated but unauthorised
                        }
                        else
                        {
                            // A rejection that fits neither case is returned as
                            // CANCELRETURNTRANSFER, and callers pass that code on without calling
                            // Authenticate.
                            EmpfTeleAuswertung.AbbruchCode = CANCELRETURNTRANSFER;
                        }
                        return EmpfTeleAuswertung.AbbruchCode;
                    }
                    // Vdew Datenmeldung Klasse 1 erkennen
                    else if (ErkenneVdewDataUnit1() == TRUE)
                    {
                        // The checks run in a fixed order and the first match returns. These six
                        // Vdew and proprietary data units return without any address check.
                        PruefeVdewDataUnit1();
                        return EmpfTeleAuswertung.AbbruchCode;
                    }
                    // Proprietary Datenmeldung Klasse 1 erkennen
                    else if (ErkennePVdewDataUnit1() == TRUE)
                    {
                        PruefePVdewDataUnit1();
                        return EmpfTeleAuswertung.AbbruchCode;
                    }
                    // Vdew Datenmeldung Klasse 2 erkennen
                    else if (ErkenneVdewDataUnit2() == TRUE)
                    {
                        PruefeVdewDataUnit2();
                        return EmpfTeleAuswertung.AbbruchCode;
                    }
                    // Proprietary Datenmeldung Klasse 2 erkennen
                    else if (ErkennePVdewDataUnit2() == TRUE)
                    {
                        PruefePVdewDataUnit2();
                        return EmpfTeleAuswertung.AbbruchCode;
                    }
                    // Vdew Datenmeldung Klasse 3 erkennen
                    else if (ErkenneVdewDataUnit4() == TRUE)
                    {
                        PruefeVdewDataUnit4();
                        return EmpfTeleAuswertung.AbbruchCode;
                    }
                    // Proprietary Datenmeldung Klasse 3 erkennen
                    else if (ErkennePVdewDataUnit4() == TRUE)
                    {
                        PruefePVdewDataUnit4();
                        return EmpfTeleAuswertung.AbbruchCode;
                    }
                    // Datenmeldung EP1/2/3
                    else if (ErkenneLannerelDataUnit69() == TRUE)
                    {
                        // A DataUnit69 reply for another address does not return. Since the next
                        // test is a plain if rather than else if, the same telegram is then tried
                        // as DataUnit11, 0D, 31 and the rest.
                        PruefeLannerelDataUnit69();
                        if (((EmpfTeleAuswertung.AdrLo == (byte)AdrLo) &&
                            (EmpfTeleAuswertung.AdrHi == (byte)AdrHi)))
                        {
                            return EmpfTeleAuswertung.AbbruchCode;
                        }
                    }
                    // Datenmeldung Adresse 1/2/3
                    if (ErkenneLannerelDataUnit11() == TRUE)
                    {
                        // Address-bound replies that name a different address fall through, so a
                        // telegram meant for another request keeps the caller polling.
                        PruefeLannerelDataUnit11();
                        if (((EmpfTeleAuswertung.AdrLo == (byte)AdrLo) &&
                            (EmpfTeleAuswertung.AdrHi == (byte)AdrHi)))
                        {
                            return EmpfTeleAuswertung.AbbruchCode;
                        }
                    }
                    // Datenmeldung TimeSync
                    if (ErkenneLannerelDataUnit0D() == TRUE)
                    {
                        PruefeLannerelDataUnit0D();
                        return EmpfTeleAuswertung.AbbruchCode;
                    }
                    // Analog Datenmeldung
                    else if (ErkenneLannerelDataUnit31() == TRUE)
                    {
                        PruefeLannerelDataUnit31();
                        TelegrammPruefType help = EmpfTeleAuswertung;
                        if (((help.AdrLo == (byte)AdrLo) &&
                            (help.AdrHi == (byte)AdrHi)))
                        {
                            return help.AbbruchCode;
                        }
                    }
                    // Zhler Datenmeldung
                    if (ErkenneZaehler() == TRUE)
                    {
                        // Counter, monitoring and single block transfer telegrams end the exchange
                        // with their AbbruchCode whatever address they carry.
                        PruefeZaehler();
                        return EmpfTeleAuswertung.AbbruchCode;
                    }
                    // Unerspielte Daten
                    else if (ErkenneUeberwachung() == TRUE)
                    {
                        PruefeUeberwachung();
                        return EmpfTeleAuswertung.AbbruchCode;
                    }
                    // Single Block Transfer Meldung fehlerfrei
                    else if ((ErkenneSingleBlockTransferMeldung() == TRUE) &&
                    (PruefeSingleBlockTransferMeldung() == TRUE))
                    {
                        // The short-circuit && calls PruefeSingleBlockTransferMeldung only after
                        // ErkenneSingleBlockTransferMeldung matched. If that check fails, control
                        // goes on to the DataUnitAB test.
                        return EmpfTeleAuswertung.AbbruchCode;
                    }
                    // Datenmeldung Spontan Adresse
                    if (ErkenneLannerelDataUnitAB() == TRUE)
                    {
                        PruefeLannerelDataUnitAB();
                        TelegrammPruefType help = EmpfTeleAuswertung;
                        if (((help.AdrLo == (byte)AdrLo) &&
                                    (help.AdrHi == (byte)AdrHi)))
                        {
                            return help.AbbruchCode;
                        }
                    }
                }
                // Reached for a 16 or 229 start byte, for a 104 start without 104 at index 3, or
                // for a 104 telegram that no check returned on. Callers compare this result with
                // 0, 800 and 801.
                return FALSE;
        }

        // Any other start byte ends the caller's exchange with -117.
        EmpfTeleAuswertung.AbbruchCode = -117;
        return EmpfTeleAuswertung.AbbruchCode;
    }

    /// <summary>
    /// Produces a 64-character hashed password and returns the random salt used. A 16-character
    /// random alphabetic salt is made first. The password is then hashed with
    /// cs_crypto_sha256_with_salt_dll using the username as salt, and that result is hashed again
    /// with the random salt. A failing native call, or a final length other than 64, throws an
    /// Exception that reaches the caller unchanged.
    /// </summary>
    private string GenerateEncryptedPassword(string username, string password, out string salt)
    {
        int retVal;
        try
        {
            string encryptedPassword = null;
            StringBuilder passwordStringBuilder = new StringBuilder(password);
            // Capacities of 17 and 65 leave one place beyond the 16-character salt and the
            // 64-character hash the wrapper writes.
            StringBuilder saltStringBuilder = new StringBuilder(17);
            StringBuilder usernameStringBuilder = new StringBuilder(username);
            // cs_crypto_sha256_with_salt_dll returns hash with 64-bit length
            StringBuilder sha256WithSaltBuilder = new StringBuilder(65);
            StringBuilder encryptPasswordBuilder = new StringBuilder(65);
            cCryptoAPIs.CsCryptoWrapper wrapper = new cCryptoAPIs.CsCryptoWrapper();

            // Generate the random salt.
            retVal = (int)wrapper.cs_crypto_generateRandomAlphaString(saltStringBuilder, 16u);
            if (retVal != 0)
            {
                throw new Exception("cCryptoAPIs::cs_crypto_generateRandomAlphaString failed!");
            }

            // Set the output the random salt.
            salt = saltStringBuilder.ToString();

            /**
            * Encrypt the password in 2 steps.
            * 1. Hash password with username as the salt.
            * 2. Hash the encrypted password in step 1
            * from the previous step with the randomly generated salt.
            */

            // Encrypt password with username as the salt.
            retVal = (int)wrapper.cs_crypto_sha256_with_salt_dll(passwordStringBuilder, passwordStringBuilder.Length,
                usernameStringBuilder, sha256WithSaltBuilder);
            if (retVal != 0)
            {
                throw new Exception("cCryptoAPIs::cs_crypto_sha256_with_salt_dll failed!");
            }

            // Encrypt the output from prev. operation with the randomg salt.
            // This step is similar to entering password into the shadow file in Unix/Linux.
            retVal = (int)wrapper.cs_crypto_sha256_with_salt_dll(sha256WithSaltBuilder, sha256WithSaltBuilder.Length,
                saltStringBuilder, encryptPasswordBuilder);
            if (retVal != 0)
            {
                throw new Exception("cCryptoAPIs::cs_crypto_sha256_with_salt_dll failed!");
            }

            // Convert the encrypted password to string.
            encryptedPassword = encryptPasswordBuilder.ToString();

            // Confirm the length of the encrypted password.
            if (encryptedPassword.Length != 64)
            {
                // This catches a wrapper call that returned 0 but wrote a string of the wrong
                // length.
                throw new Exception("Encrypted Password length is not correct!");
            }

            return encryptedPassword;
        }
        catch (Exception)
        {
            throw;
        }
    }

    /// <summary>
    /// Writes parameter as text and, when AdresseSchreibenText returns WRITE_SUCCESSFUL, copies the
    /// reply text from GetEmpfTeleAuswertung into outputstring and reports 0. Any other code,
    /// negative or positive, is returned as is and leaves outputstring untouched. Here 0 means
    /// success, while AdresseSchreibenText itself never returns 0, because its loop only ends on a
    /// nonzero code.
    /// </summary>
    private int WriteString(int addressHigh, int addressLow, string parameter, ref string outputstring)
    {
        // 56 is the telegram type handed to GetSendDataUnit, which must yield unit 203 or
        // AdresseSchreibenText returns -104.
        int result = AdresseSchreibenText(addressHigh, addressLow, parameter, 56);

        if (result == WRITE_SUCCESSFUL)
        {
            TelegrammPruefType EmpfTeleStruct = new TelegrammPruefType();
            EmpfTeleStruct = GetEmpfTeleAuswertung();
            outputstring = EmpfTeleStruct.strText;
            result = 0;
        }

        return result;
    }

    /// <summary>
    /// Reads a text parameter and stores the received text, trimmed of surrounding white space,
    /// when the code is non-negative and not CANCELRETURNTRANSFER. The raw code is returned, so
    /// callers decide what counts as success.
    /// </summary>
    private int ReadString(int addressHigh, int addressLow, ref string parameter)
    {
        int result;
        result = ReadTextParameter(addressHigh, addressLow);
        if (result >= 0 && result != CANCELRETURNTRANSFER)
        {
            TelegrammPruefType EmpfTeleStruct = new TelegrammPruefType();
            EmpfTeleStruct = GetEmpfTeleAuswertung();
            parameter = EmpfTeleStruct.strText;
            parameter = EmpfTeleStruct.strText.Trim();
        }
        return result;
    }

    /// <summary>
    /// Reads a numeric parameter with telegram type 41. It copies Wert from the evaluation result
    /// into value only when the code is non-negative and neither 800 nor 801. Otherwise value keeps
    /// what the caller passed in, so callers preset it; GetSignatureKeysSupport, for example, sets
    /// 0 first.
    /// </summary>
    private int ReadNumeric(int addressHigh, int addressLow, ref int value)
    {
        TelegrammPruefType EmpfTeleStruct = new TelegrammPruefType();
        int result;
        result = AdresseLesen(addressHigh, addressLow, 41);
        if (result >= 0 && result != 800 && result != 801)
        {
            EmpfTeleStruct = GetEmpfTeleAuswertung();
            value = EmpfTeleStruct.Wert;
            return result;
        }
        return result;
    }

    /// <summary>
    /// Reads the user count with the two-argument AdresseLesen, which authenticates and retries by
    /// itself. Only a positive code makes Wert the count; 0 or a negative code leaves userCount at
    /// 0. Exceptions such as the TimeoutException from the read loop pass through unchanged.
    /// </summary>
    private int GetUserCount(out int userCount)
    {

        userCount = 0;
        int result;
        try
        {
            result = AdresseLesen(CS_ADDR_HIGH, USERNAME_COUNT_ADDR_LOW);

            if (result > 0)
            {
                TelegrammPruefType EmpfTeleStruct = new TelegrammPruefType();
                EmpfTeleStruct = GetEmpfTeleAuswertung();
                userCount = EmpfTeleStruct.Wert;
            }
        }
        catch (Exception)
        {
            throw;
        }
        return result;
    }

    /// <summary>
    /// Fills usernameList from consecutive name slots, reading userCount slots but never more than
    /// MAX_IEC103_RBAC_USERS_LIST. For userCount 3 it reads 180/16, 180/17 and 180/18 and stops;
    /// for 40 it stops after the fifteenth slot. A null list gives -1, and a count of 0 or less
    /// gives 0 with an empty list. A negative code, 800 or 801 stops early and keeps the names
    /// gathered so far.
    /// </summary>
    private int GetUserNames(int userCount, ref List<string> usernameList)
    {
        int result = 0, index;
        string username = string.Empty;
        if (usernameList == null)
        {
            return -1;
        }

        usernameList.Clear();
        index = 0;
        // get user names list
        if (0 < userCount)
        {
            while (index < MAX_IEC103_RBAC_USERS_LIST)
            {
                // Slot index 0 maps to low address 16, index 1 to 17, and so on.
                result = ReadTextParameter(CS_ADDR_HIGH, index + MPA_LOW_CS_USERNAME1);
                if (result >= 0 && result != CANCELRETURNTRANSFER)
                {
                    username = GetEmpfTeleAuswertung().strText;
                    username = username.Trim();
                }
                if (result < 0 || result == 800 || result == 801)
                {
                    break;
                }
                else
                {
                    // Blank slots are skipped but still advance index, so the list can hold fewer
                    // names than userCount.
                    if (!string.IsNullOrEmpty(username))
                    {
                        usernameList.Add(username);
                    }
                    index++;
                    if (index >= userCount)
                    {
                        break;
                    }
                }

            }
        }
        return result;
    }

    /// <summary>
    /// Builds the F number text from two numeric reads. The high value divided by 1000 and the low
    /// value divided by 10 are turned into strings with the current culture and joined, and commas
    /// then become dots. For high 2000 and low 15 this gives "2" plus "1.5", that is "21.5".
    /// fNumber is set only when both reads succeed; otherwise the first failing code is returned.
    /// </summary>
    private int GetFNumber(ref string fNumber)
    {
        int result, fNumberHigh = 0, fNumberLow = 0;
        // read F number low
        result = ReadNumeric(MPA_HIGH_DM_F_NUMBER_LOW, MPA_LOW_DM_F_NUMBER_LOW, ref fNumberLow);
        if (result >= 0 && result != 800 && result != 801)
        {
            // read F number high
            result = ReadNumeric(MPA_HIGH_DM_F_NUMBER_HIGH, MPA_LOW_DM_F_NUMBER_HIGH, ref fNumberHigh);
            if (result >= 0 && result != 800 && result != 801)
            {
                double fNumberValue, fNumberFractionValue;
                fNumberFractionValue = fNumberLow / 10.0;
                fNumberValue = fNumberHigh / 1000.0;
                fNumber = fNumberValue.ToString() + fNumberFractionValue.ToString();
                fNumber = fNumber.Replace(',', '.');
            }
        }
        return result;
    }

    /// <summary>
    /// Returns the software version as the decimal text of the numeric read, so 47 becomes "47".
    /// The output is left alone when the code is negative, 800 or 801.
    /// </summary>
    private int GetSoftwareVersion(ref string softwareVersion)
    {
        int result, iSoftwareVersion = 0;
        result = ReadNumeric(MPA_HIGH_DM_SOFTWARE_VERSION, MPA_LOW_DM_SOFTWARE_VERSION, ref iSoftwareVersion);
        if (result >= 0 && result != 800 && result != 801)
        {
            softwareVersion = iSoftwareVersion.ToString();
        }
        return result;
    }

    /// <summary>
    /// Same pattern as GetSoftwareVersion, applied to the device type read from address 0/0.
    /// </summary>
    private int GetDeviceType(ref string deviceType)
    {
        int result, iDeviceType = 0;
        result = ReadNumeric(MPA_HIGH_DM_DEVICE_TYPE, MPA_LOW_DM_DEVICE_TYPE, ref iDeviceType);
        if (result >= 0 && result != 800 && result != 801)
        {
            deviceType = iDeviceType.ToString();
        }
        return result;
    }
    /// <summary>
    /// Fills errorCode and errorArg after a failed login. It builds a status value from the current
    /// EmpfangsTelegramm as byte 13 times 256 plus byte 12, the indices coming from
    /// DISPLAYROLE_ADDR_LOW and MPA_LOW_DM_CS_BLOCK_TIME_LEFT; bytes 2 and 5 would give 517. The
    /// values 32918 and 32919 select their own branches, and every other value takes the default
    /// branch, which may need two more reads.
    /// </summary>
    unsafe int SetupLoginFailedErrorCodeAndArg(byte[] recvTelegramData, int* errorCode, int* errorArg)
    {
        int result;
        byte[] help;
        int blockTimeLeftTime, maxLoginAttempts, loginAttemptsLeft;
        // -1 marks each value as not yet read.
        loginAttemptsLeft = maxLoginAttempts = blockTimeLeftTime = -1;
        help = EmpfangsTelegramm;
        int statusVariableRegistered = help[DISPLAYROLE_ADDR_LOW] * 256 + help[MPA_LOW_DM_CS_BLOCK_TIME_LEFT];
        switch (statusVariableRegistered)
        {
            case 32918:
                // The value read is divided by 60 and rounded up, so 90 gives 2 and 120 gives 2. A
                // failing read returns its code before errorCode is set.
                result = ReadNumeric(MPA_HIGH_DM_CS_BLOCK_TIME_LEFT, MPA_LOW_DM_CS_BLOCK_TIME_LEFT, ref blockTimeLeftTime);
                if (result < 0)
                {
                    return result;
                }
                *errorCode = (int)ErrorCode.LOGIN_SECONDS_REBLOCK_USER;
                *errorArg = (int)Math.Ceiling(blockTimeLeftTime / 60.0);
                break;
            // Only errorCode is set in this case; errorArg keeps whatever the caller put there.
            case 32919:
                *errorCode = (int)ErrorCode.LOGIN_USER_BLOCKED;
                break;
            default:
                *errorCode = (int)ErrorCode.AUTHENTICATION_FAILURE;
                // errorCode is already set when this read runs, so a failing read returns its code
                // with errorCode filled in but errorArg unchanged.
                result = ReadNumeric(MPA_HIGH_DM_CS_MAX_LOGIN_ATTEMPTS, MPA_LOW_DM_CS_MAX_LOGIN_ATTEMPTS, ref maxLoginAttempts);
                if (result < 0)
                {
                    return result;
                }
                // A maximum of 65535 sets errorArg to -1 and returns at once, skipping the
                // attempts-left read.
                if (maxLoginAttempts == 65535)
                {
                    *errorArg = -1;
                    return 0;
                }

                // Otherwise errorArg becomes the attempts-left value exactly as read, without
                // rounding.
                result = ReadNumeric(MPA_HIGH_DM_CS_LOGIN_ATTEMPTS_LEFT, MPA_LOW_DM_CS_LOGIN_ATTEMPTS_LEFT, ref loginAttemptsLeft);
                if (result < 0)
                {
                    return result;
                }
                *errorArg = loginAttemptsLeft;
                break;


        }
        return 0;
    }

    /// <summary>
    /// Rounds up: 0 stays 0, 1 to 60 give 1, and 61 gives 2. A negative count such as -30 gives 0,
    /// since Math.Ceiling(-0.5) is negative zero and casts to 0.
    /// </summary>
    unsafe int ConvertSecondsToMinutes(int* seconds)
    {
        return (int)Math.Ceiling(*seconds / 60.0);
    }

    /// <summary>
    /// Reports true only when the authentication mode read equals 1. A negative code returns before
    /// the comparison with the flag still false. Codes 800 and 801 still reach the comparison, with
    /// authenticationMode at its preset 0.
    /// </summary>
    private int GetRemoteAuthentication(ref bool remoteAuthentication)
    {
        remoteAuthentication = false;
        int result, getAuthenticationResult, authenticationMode = 0;
        result = ReadNumeric(MPA_HIGH_DM_CS, MPA_LOW_DM_CS_AUTHENTICATION_MODE, ref authenticationMode);
        if (result < 0)
        {
            return result;
        }

        getAuthenticationResult = authenticationMode == 1 ? 1 : 0;
        remoteAuthentication = getAuthenticationResult != 0 ? true : false;

        return result;
    }

    /// <summary>
    /// Reads the time and the date of the last successful login as trimmed text, each set on its
    /// own when its read is non-negative and not CANCELRETURNTRANSFER. The result is TRUE only when
    /// both reads returned exactly 0, the code ReadTextParameter gives for a matching reply, so a
    /// partly filled pair still yields FALSE.
    /// </summary>
    private int GetLastSuccessfulLoginDetails(ref string lastSuccessfulLoginTime, ref string lastSuccessfulLoginDate)
    {
        int isLastSuccessfulLoginTimeGotten = ReadTextParameter(MPA_HIGH_DM_CS, MPA_LOW_DM_CS_TIME_LAST_SUCCESSFUL_LOGIN);
        if (isLastSuccessfulLoginTimeGotten >= 0 && isLastSuccessfulLoginTimeGotten != CANCELRETURNTRANSFER)
        {
            lastSuccessfulLoginTime = GetEmpfTeleAuswertung().strText;
            lastSuccessfulLoginTime = GetEmpfTeleAuswertung().strText.Trim();
        }

        int isLastSuccessfulLoginDateGotten = ReadTextParameter(MPA_HIGH_DM_CS, MPA_LOW_DM_CS_DATE_LAST_SUCCESSFUL_LOGIN);
        if (isLastSuccessfulLoginDateGotten >= 0 && isLastSuccessfulLoginDateGotten != CANCELRETURNTRANSFER)
        {
            lastSuccessfulLoginDate = GetEmpfTeleAuswertung().strText;
            lastSuccessfulLoginDate = GetEmpfTeleAuswertung().strText.Trim();
        }

        return (isLastSuccessfulLoginTimeGotten == 0 && isLastSuccessfulLoginDateGotten == 0) ? TRUE : FALSE;
    }

    /// <summary>
    /// Reads the failed login counter, then the time and the date of the last failed login. All
    /// three reads are attempted even when an earlier one fails. TRUE needs a counter code that is
    /// non-negative and not 800 or 801, and both text reads returning 0.
    /// </summary>
    private int GetLastFailedLoginDetails(ref int failedLoginCnt, ref string lastFailedLoginTime, ref string lastFailedLoginDate)
    {
        int isFailedLoginCntGotten = ReadNumeric(MPA_HIGH_DM_CS, MPA_LOW_DM_CS_UNSUCCESSFUL_LOGIN_COUNTER, ref failedLoginCnt);

        int isLastFailedLoginTimeGotten = ReadTextParameter(MPA_HIGH_DM_CS, MPA_LOW_DM_CS_TIME_LAST_UNSUCCESSFUL_LOGIN);
        if (isLastFailedLoginTimeGotten >= 0 && isLastFailedLoginTimeGotten != CANCELRETURNTRANSFER)
        {
            lastFailedLoginTime = GetEmpfTeleAuswertung().strText;
            lastFailedLoginTime = GetEmpfTeleAuswertung().strText.Trim();
        }

        int isLastFailedLoginDateGotten = ReadTextParameter(MPA_HIGH_DM_CS, MPA_LOW_DM_CS_DATE_LAST_UNSUCCESSFUL_LOGIN);
        if (isLastFailedLoginDateGotten >= 0 && isLastFailedLoginDateGotten != CANCELRETURNTRANSFER)
        {
            lastFailedLoginDate = GetEmpfTeleAuswertung().strText;
            lastFailedLoginDate = GetEmpfTeleAuswertung().strText.Trim();
        }

        return (isFailedLoginCntGotten >= 0 && isFailedLoginCntGotten != 800 && isFailedLoginCntGotten != 801 && isLastFailedLoginTimeGotten == 0 && isLastFailedLoginDateGotten == 0) ? TRUE : FALSE;
    }

    /// <summary>
    /// Sets configDisabled only when the read is non-negative and the value is 1; the raw code is
    /// returned either way.
    /// </summary>
    private int IsCSConfigDisabled(ref bool configDisabled)
    {
        configDisabled = false;
        int result, checkConfigDisabled, iConfigDisabled = 0;
        // read authentication enabled
        result = ReadNumeric(MPA_HIGH_DM_CS, MPA_LOW_DM_CS_CONFIG_DISABLED, ref iConfigDisabled);
        if (result >= 0)
        {
            checkConfigDisabled = iConfigDisabled == 1 ? 1 : 0;
            configDisabled = checkConfigDisabled != 0 ? true : false;
        }

        return result;
    }

    /// <summary>
    /// signatureKeys is set to 0 first, so a failed read reports 0, since ReadNumeric leaves it
    /// unchanged.
    /// </summary>
    private int GetSignatureKeysSupport(ref int signatureKeys)
    {
        signatureKeys = 0;
        return ReadNumeric(MPA_HIGH_DM_CS, MPA_LOW_DM_CS_SIGNATURE_KEYS_SUPPORT, ref signatureKeys);
    }

    /// <summary>
    /// Checks, before Buffer.BlockCopy uses the same length, that a telegram of quelle[1] + 6 bytes
    /// lies within quelle and fits into ziel from offset on. With quelle[1] = 10 the length is 16,
    /// so a 100-byte ziel accepts offsets 0 to 84 and rejects 85. Null arrays, a source too short
    /// for index 1 to be read, or a negative offset give false.
    /// </summary>
    private static bool TelegrammPasstInPuffer(byte[] quelle, byte[] ziel, int offset)
    {
        if (quelle == null || ziel == null || quelle.Length < 2 || offset < 0)
        {
            return false;
        }
        int laenge = quelle[1] + 6;
        return laenge <= quelle.Length && offset <= ziel.Length - laenge;
    }

    /// <summary>
    /// The base is built with a length of 512, and Laenge is not passed on. If KommProzedurInit
    /// throws, flag stays false and the finally block disposes the base part before the exception
    /// propagates, so a half-built instance releases its base resources.
    /// </summary>
    public KommProzedurType(int Laenge)
        : base(512)
    {
        bool flag = false;
        try
        {
            KommProzedurInit();
            flag = true;
        }
        finally
        {
            if (!flag)
            {
                base.Dispose(true);
            }
        }
    }

    /// <summary>
    /// Same guarded initialisation as the other constructor, with the caller's length and timing
    /// values handed to the base.
    /// </summary>
    public KommProzedurType(int Laenge, int SendEmpfTimeout, int NormierTimeout, int WarteZeit)
        : base(Laenge, SendEmpfTimeout, NormierTimeout, WarteZeit)
    {
        bool flag = false;
        try
        {
            KommProzedurInit();
            flag = true;
        }
        finally
        {
            if (!flag)
            {
                base.Dispose(true);
            }
        }
    }

    /// <summary>
    /// The pointer is reset after delete, so a second call, for example from a repeated Dispose,
    /// does nothing.
    /// </summary>
    unsafe private void FreeEEPromInhalt()
    {
        EEPromInhaltStruct* help = EEPromInhaltPtr;
        if ((EEPromInhaltStruct*)0L != help)
        {
            Module1.delete((void*)help, 1144UL);
            EEPromInhaltPtr = (EEPromInhaltStruct*)0L;
        }
    }

    /// <summary>
    /// Returns the current ResponseDelay, which the read and write loops compare with the elapsed
    /// clock time.
    /// </summary>
    public int GetResponseDelayInit()
    {
        return ResponseDelay;
    }

    /// <summary>
    /// Negative delays are refused with -1 and leave ResponseDelay unchanged. 0 is accepted, and
    /// then any clock advance between the send and the reply ends a loop with a timeout.
    /// </summary>
    public int SetResponseDelay(int Wert)
    {
        if (Wert >= 0)
        {
            ResponseDelay = Wert;
            return 0;
        }
        return -1;
    }

    /// <summary>
    /// When disposing, the unmanaged block is freed first and the base is disposed in finally, so a
    /// failure in FreeEEPromInhalt still releases the base. With A_0 false only the base runs.
    /// </summary>
    [HandleProcessCorruptedStateExceptions]
    protected override void Dispose(bool A_0)
    {
        if (A_0)
        {
            try
            {
                FreeEEPromInhalt();
            }
            finally
            {
                base.Dispose(true);
            }
        }
        else
        {
            base.Dispose(false);
        }
    }

    /// <summary>
    /// Sends BefNormFcb, then polls with class 1 or class 2 requests until ErkenneNormFcbMeldung
    /// recognises a reply, and stores the device data it holds. Bytes 23 and 24 become
    /// DatModVersion as decimal text, bytes 21 and 22 become GeraeteInfo.Name, and byte 10 becomes
    /// VdewTyp. Rejections lead to Authenticate and, on success, a fresh NormFcb. Afterwards
    /// SpontanmeldungenLesen reads further telegrams and 115 is returned.
    /// </summary>
    public unsafe int NormFcb()
    {
        // This local hides the AnfTime field, so the timeout here neither reads nor resets the
        // shared field.
        int AnfTime = 0;
        int RetVal = 0;
        sbyte OpState = 1;
        int Weiter = 1;
        int AnzTele = 0;
        int UeberwachungsWert = 0;
        AuthenticationResult result;
        // -121 ends the call at once when IKommPtr is null, before any field is touched.
        if (IKommPtr == null)
        {
            return -121;
        }
        while (Weiter == 1)
        {
            switch (OpState)
            {
                case (sbyte)0:
                    // In the polling state, ErkenneDatenKlasse1 decides whether class 1 or class 2
                    // data is requested next, and each poll counts toward AnzTele.
                    if (ErkenneDatenKlasse1() == TRUE)
                    {
                        LesenDatenKlasse1();
                        AnzTele++;
                    }
                    else
                    {
                        LesenDatenKlasse2();
                        AnzTele++;
                    }
                    break;

                // State 1 runs once. It builds the NormFcb command, moves to polling, and resets
                // the poll count and the timeout start.
                case (sbyte)1:
                    BefNormFcb();
                    OpState = 0;
                    AnzTele = 0;
                    AnfTime = Module1.clock();
                    break;

                default:
                    EmpfTeleAuswertung.AbbruchCode = -102;
                    return EmpfTeleAuswertung.AbbruchCode;
            }
            try
            {
                RetVal = SendeEmpfange();
            }
            catch (Exception ex)
            {
                throw ex;
            }
            MonitorAusgabe();
            if (RetVal < 0)
            {
                EmpfTeleAuswertung.AbbruchCode = -117;
                EmpfTeleAuswertung.ResultCode = RetVal;
                return EmpfTeleAuswertung.AbbruchCode;
            }
            // Com Port Timeout
            if (Module1.clock() > ComScanTimeout + AnfTime)
            {
                // This loop measures against ComScanTimeout rather than ResponseDelay, counted
                // from the moment the command was sent. On expiry the port is closed before
                // TimeoutException is thrown.
                CloseCom();
                throw new TimeoutException();
            }
            // Telegramm Anzahl berlauf
            if (AnzTele > 200)
            {
                // The 201st poll without a NormFcb message ends here; AnzTele only counts polls
                // made after the command was sent.
                EmpfTeleAuswertung.AbbruchCode = -103;
                return EmpfTeleAuswertung.AbbruchCode;
            }
            // Only 16, 104 and 229 are valid start bytes; anything else ends NormFcb with -108.
            switch (EmpfangsTelegramm[0])
            {
                case 16: case 104:
                case 229:
                    // Receive buffer berlauf erkennen
                    ErkenneSchutzEmpfBufUeberlauf();
                    // Login Message?
                    if ((EmpfangsTelegramm[0] == 104) && (EmpfangsTelegramm[3] == 104))
                    {
                        if (ErkenneNormFcbMeldung() == TRUE)
                        {
                            // Clearing Weiter ends the while loop after this pass, unless the
                            // rejection check below returns first.
                            Weiter = 0;
                            // Low byte first: byte 24 = 1 and byte 23 = 44 give 300, which _itoa
                            // writes as "300" with radix 10.
                            UeberwachungsWert = Convert.ToInt32(EmpfangsTelegramm[24]) * 256 + Convert.ToInt32(EmpfangsTelegramm[23]);
                            Module1._itoa(UeberwachungsWert, GeraeteType.DatModVersion, 10);

                            UeberwachungsWert = Convert.ToInt32(EmpfangsTelegramm[22]) * 256 + Convert.ToInt32(EmpfangsTelegramm[21]);
                            // The name is the decimal text of bytes 22 and 21, combined the same
                            // way.
                            GeraeteInfo.Name = Convert.ToString(UeberwachungsWert);
                            GeraeteInfo.VdewTyp = (sbyte)EmpfangsTelegramm[10];
                        }
                        if (ErkenneZurueckweisung() == TRUE)
                        {
                            //New login process
                            PruefeZurueckweisung();
                            if (IsLoginRequired() != 0)
                            {
                                // Authenticate gets false when no login is present and true,
                                // below, when the right is insufficient.
                                result = Authenticate(false);
                                if (result == AuthenticationResult.Success)
                                {
                                    // On success the whole exchange restarts through recursion, so
                                    // each further rejection after a successful login nests one
                                    // more call.
                                    return NormFcb();
                                }
                                else if (result == AuthenticationResult.Cancelled)
                                {
                                    EmpfTeleAuswertung.AbbruchCode = CANCELRETURNTRANSFER;
                                }
                                else
                                {
                                    EmpfTeleAuswertung.AbbruchCode = 800;               // authentication required
                                }
                                return EmpfTeleAuswertung.AbbruchCode;
                            }
                            else if (IsInsufficientRight() != 0)
                            {
                                result = Authenticate(true);
                                if (result == AuthenticationResult.Success)
                                {
                                    return NormFcb();
                                }
                                else if (result == AuthenticationResult.Cancelled)
                                {
                                    EmpfTeleAuswertung.AbbruchCode = CANCELRETURNTRANSFER;
                                }
                                else
                                {
                                    EmpfTeleAuswertung.AbbruchCode = 801;       // authenticated but unauthorised
                                }
                                return EmpfTeleAuswertung.AbbruchCode;
                            }
                            else
                            {
                                EmpfTeleAuswertung.AbbruchCode = CANCELRETURNTRANSFER;
                                return EmpfTeleAuswertung.AbbruchCode;
                            }
                        }
                    }
                    break;
                default:
                    EmpfTeleAuswertung.AbbruchCode = -108;
                    return EmpfTeleAuswertung.AbbruchCode;
            }
        }
        // The value of MAX_IEC103_CSED3_USERNAME_LENGTH, 20, is the telegram count here, and
        // SpontanmeldungenLesen stops after that many replies.
        SpontanmeldungenLesen(MAX_IEC103_CSED3_USERNAME_LENGTH);
        EmpfTeleAuswertung.AbbruchCode = 115;
        return EmpfTeleAuswertung.AbbruchCode;
    }

    /// <summary>
    /// Reads one address and evaluates the replies itself rather than through MeldungPruefen,
    /// adding the ControlDataUnit checks and special handling for TelegrammTyp 55. The command goes
    /// out only while SchutzEmpfPufferVoll is 0; otherwise class 1 or class 2 polls drain the
    /// device and state 3 is tried again on the next pass. A NormFcb message puts the state back to
    /// 3, so the read is reissued. Rejections go through Authenticate and a recursive retry.
    /// </summary>
    public int AdresseLesen(int AdrHi, int AdrLo, int TelegrammTyp)
    {
        int KommZeit = 0;
        int RetVal = 0;
        // For type 55, OkResponse is the Wert reported once a matching DataUnit69 reply arrives.
        // It starts at 15360 and is replaced by the Wert of any matching DataUnit11 reply seen in
        // an earlier pass or the same one.
        int OkResponse = 15360;
        sbyte OpState = 1;
        AuthenticationResult result;
        if (IKommPtr == null)
        {
            return -121;
        }
        AdresseHiByte = AdrHi;
        AdresseLoByte = AdrLo;
        OpState = 3;
        // Set here as well, so the window also holds while the buffer flag keeps the command from
        // being sent.
        AnfTime = Module1.clock();
        while (true)
        {
            switch (OpState)
            {
                case (sbyte)0:
                    if (ErkenneDatenKlasse1() == TRUE)
                    {
                        LesenDatenKlasse1();
                    }
                    else
                    {
                        LesenDatenKlasse2();
                    }
                    break;

                case (sbyte)3:
                    if (SchutzEmpfPufferVoll == 0)
                    {
                        // The send time restarts the window, so ResponseDelay counts from the
                        // command and not from the call.
                        BefAdresseLesen();
                        OpState = 0;
                        AnfTime = Module1.clock();
                    }
                    else
                    {
                        if (ErkenneDatenKlasse1() == TRUE)
                        {
                            LesenDatenKlasse1();
                        }
                        else
                        {
                            LesenDatenKlasse2();
                        }
                    }
                    break;

                default:
                    EmpfTeleAuswertung.AbbruchCode = -102;
                    return EmpfTeleAuswertung.AbbruchCode;
            }
            try
            {
                RetVal = SendeEmpfange();
            }
            catch (Exception ex)
            {
                throw ex;
            }
            MonitorAusgabe();
            if (RetVal < 0)
            {
                EmpfTeleAuswertung.AbbruchCode = -117;
                EmpfTeleAuswertung.ResultCode = RetVal;
                return EmpfTeleAuswertung.AbbruchCode;
            }
            KommZeit = Module1.clock();
            AktTime = KommZeit;
            // The window is ResponseDelay clock ticks long; when it has passed, the port is closed
            // and TimeoutException is thrown.
            if (Math.Abs(KommZeit - AnfTime) > ResponseDelay)
            {
                // Com Port Timeout kann eigentlich niemals erreicht werden
                CloseCom();
                throw new TimeoutException();
            }
            // Receive buffer berlauf erkennen
            ErkenneSchutzEmpfBufUeberlauf();
            switch (EmpfangsTelegramm[0])
            {
                case 16: case 104:
                case 229:
                    // Login Message?
                    if ((EmpfangsTelegramm[0] == 104) && (EmpfangsTelegramm[3] == 104))
                    {
                        // A NormFcb message sets OpState back to 3, so the read is sent again on
                        // the next pass, again subject to the buffer flag.
                        if (ErkenneNormFcbMeldung() == TRUE)
                        {
                            OpState = 3;
                        }
                        if (ErkenneZurueckweisung() == TRUE)
                        {
                            PruefeZurueckweisung();
                            if (IsLoginRequired() != 0)
                            {
                                result = Authenticate(false);
                                if (result == AuthenticationResult.Success)
                                {
                                    // reissue command
                                    return AdresseLesen(AdrHi, AdrLo, TelegrammTyp);
                                }
                                else if (result == AuthenticationResult.Cancelled)
                                {
                                    EmpfTeleAuswertung.AbbruchCode = CANCELRETURNTRANSFER;
                                }
                                else
                                {
                                    EmpfTeleAuswertung.AbbruchCode = 800;               // authentication required
                                }
                                return EmpfTeleAuswertung.AbbruchCode;
                            }
                            else if (IsInsufficientRight() != 0)
                            {
                                result = Authenticate(true);
                                if (result == AuthenticationResult.Success)
                                {
                                    // reissue command
                                    return AdresseLesen(AdrHi, AdrLo, TelegrammTyp);
                                }
                                else if (result == AuthenticationResult.Cancelled)
                                {
                                    EmpfTeleAuswertung.AbbruchCode = CANCELRETURNTRANSFER;
                                }
                                else
                                {
                                    EmpfTeleAuswertung.AbbruchCode = 801;       // authenticated but unauthorised
                                }
                                return EmpfTeleAuswertung.AbbruchCode;
                            }
                            else
                            {
                                EmpfTeleAuswertung.AbbruchCode = CANCELRETURNTRANSFER;
                                return EmpfTeleAuswertung.AbbruchCode;
                            }
                        }
                        // Vdew Datenmeldung Klasse 1 erkennen
                        else if (ErkenneVdewDataUnit1() == TRUE)
                        {
                            // As in MeldungPruefen, these six data units return without an address
                            // check.
                            PruefeVdewDataUnit1();
                            return EmpfTeleAuswertung.AbbruchCode;
                        }
                        // Proprietary Datenmeldung Klasse 1 erkennen
                        else if (ErkennePVdewDataUnit1() == TRUE)
                        {
                            PruefePVdewDataUnit1();
                            return EmpfTeleAuswertung.AbbruchCode;
                        }
                        // Vdew Datenmeldung Klasse 2 erkennen
                        else if (ErkenneVdewDataUnit2() == TRUE)
                        {
                            PruefeVdewDataUnit2();
                            return EmpfTeleAuswertung.AbbruchCode;
                        }
                        // Proprietary Datenmeldung Klasse 2 erkennen
                        else if (ErkennePVdewDataUnit2() == TRUE)
                        {
                            PruefePVdewDataUnit2();
                            return EmpfTeleAuswertung.AbbruchCode;
                        }
                        // Vdew Datenmeldung Klasse 3 erkennen
                        else if (ErkenneVdewDataUnit4() == TRUE)
                        {
                            PruefeVdewDataUnit4();
                            return EmpfTeleAuswertung.AbbruchCode;
                        }
                        // Proprietary Datenmeldung Klasse 3 erkennen
                        else if (ErkennePVdewDataUnit4() == TRUE)
                        {
                            PruefePVdewDataUnit4();
                            return EmpfTeleAuswertung.AbbruchCode;
                        }
                        // Datenmeldung EP1/2/3
                        else if (ErkenneLannerelDataUnit69() == TRUE)
                        {
                            PruefeLannerelDataUnit69();
                            TelegrammPruefType help3 = EmpfTeleAuswertung;
                            if ((help3.AdrLo == (byte)AdrLo) &&
                                (help3.AdrHi == (byte)AdrHi))
                            {
                                // For type 55 a matching DataUnit69 reply ends the read only when
                                // byte 13 is 128, and Wert then reports OkResponse. With any other
                                // byte 13 the telegram goes on to the checks below and polling
                                // continues.
                                if (TelegrammTyp == 55)
                                {
                                    // EP out from Device ref 069
                                    if (EmpfangsTelegramm[DISPLAYROLE_ADDR_LOW] == 128)
                                    {
                                        EmpfTeleAuswertung.Wert = OkResponse;
                                        return EmpfTeleAuswertung.AbbruchCode;
                                    }
                                }
                                else
                                {
                                    return help3.AbbruchCode;
                                }
                            }
                        }
                        // Datenmeldung Adresse 1/2/3
                        if (ErkenneLannerelDataUnit11() == TRUE)
                        {
                            PruefeLannerelDataUnit11();
                            TelegrammPruefType help4 = EmpfTeleAuswertung;
                            if ((help4.AdrLo == (byte)AdrLo) &&
                                    (help4.AdrHi == (byte)AdrHi))
                            {
                                // Type 55 keeps polling after a matching DataUnit11 reply and only
                                // remembers its Wert for the DataUnit69 reply expected later.
                                if (TelegrammTyp == 55)
                                {
                                    // EP out from Device ref 011
                                    OkResponse = help4.Wert;
                                }
                                else
                                {
                                    return help4.AbbruchCode;
                                }
                            }
                        }
                        // Datenmeldung TimeSync
                        if (ErkenneLannerelDataUnit0D() == TRUE)
                        {
                            PruefeLannerelDataUnit0D();
                            return EmpfTeleAuswertung.AbbruchCode;
                        }
                        // Analog Datenmeldung
                        else if (ErkenneLannerelDataUnit31() == TRUE)
                        {
                            PruefeLannerelDataUnit31();
                            TelegrammPruefType help2 = EmpfTeleAuswertung;
                            if (((help2.AdrLo == (byte)AdrLo) &&
                                    (help2.AdrHi == (byte)AdrHi)))
                            {
                                return help2.AbbruchCode;
                            }
                        }
                        // Zhler Datenmeldung
                        if (ErkenneZaehler() == TRUE)
                        {
                            PruefeZaehler();
                            return EmpfTeleAuswertung.AbbruchCode;
                        }
                        // Unerspielte Daten
                        else if (ErkenneUeberwachung() == TRUE)
                        {
                            PruefeUeberwachung();
                            return EmpfTeleAuswertung.AbbruchCode;
                        }
                        // Single Block Transfer Meldung fehlerfrei
                        else if ((ErkenneSingleBlockTransferMeldung() == TRUE) &&
                        (PruefeSingleBlockTransferMeldung() == TRUE))
                        {
                            return EmpfTeleAuswertung.AbbruchCode;
                        }
                        // Control Data Unit Jakko Antwort Klasse 1 erkennen
                        else if (ErkenneControlDataUnit42() == TRUE)
                        {
                            // MeldungPruefen has no counterpart to these ControlDataUnit checks,
                            // so only this overload ends on such replies.
                            PruefeControlDataUnit42();
                            return EmpfTeleAuswertung.AbbruchCode;
                        }
                        // Control Data Unit Jakko Antwort Klasse 2 erkennen
                        else if (ErkenneControlDataUnit44() == TRUE)
                        {
                            PruefeControlDataUnit44();
                            return EmpfTeleAuswertung.AbbruchCode;
                        }
                        // Control Data Unit Jakko Antwort Klasse 3 erkennen
                        else if (ErkenneControlDataUnit46() == TRUE)
                        {
                            PruefeControlDataUnit46();
                            return EmpfTeleAuswertung.AbbruchCode;
                        }
                        // Control Data Unit Jakko Antwort Klasse 4 erkennen
                        else if (ErkenneControlDataUnit48() == TRUE)
                        {
                            PruefeControlDataUnit48();
                            return EmpfTeleAuswertung.AbbruchCode;
                        }
                        // Control Data Unit Jakko Antwort Klasse 5 erkennen
                        else if (ErkenneControlDataUnit49() == TRUE)
                        {
                            PruefeControlDataUnit49();
                            return EmpfTeleAuswertung.AbbruchCode;
                        }
                        // Control Data Unit Jakko Antwort Klasse S erkennen
                        else if (ErkenneControlDataUnit4F() == TRUE)
                        {
                            PruefeControlDataUnit4F();
                            return EmpfTeleAuswertung.AbbruchCode;
                        }
                        // Datenmeldung Spontan Adresse
                        if (ErkenneLannerelDataUnitAB() == TRUE)
                        {
                            PruefeLannerelDataUnitAB();
                            TelegrammPruefType help = EmpfTeleAuswertung;
                            if (((help.AdrLo == (byte)AdrLo) &&
                                        (help.AdrHi == (byte)AdrHi)))
                            {
                                return help.AbbruchCode;
                            }
                        }
                    }
                    // An unmatched valid telegram lands here and the loop polls again; only a
                    // timeout, an error code or a match ends it.
                    break;
                default:
                    // An unknown start byte ends the read with -117.
                    EmpfTeleAuswertung.AbbruchCode = -117;
                    return EmpfTeleAuswertung.AbbruchCode;
            }
        }
    }

    /// <summary>
    /// Sends the read like the three-argument overload but leaves reply evaluation to
    /// MeldungPruefen. 800 and 801 lead to Authenticate and a recursive call whose result replaces
    /// RetVal; a login that does not succeed returns 800 or 801 unchanged. Any nonzero code ends
    /// the call. A result of 0 means poll again after a pause that grows by 5 each pass: 0, 5, 10,
    /// 15 and so on.
    /// </summary>
    public int AdresseLesen(int AdrHi, int AdrLo)
    {
        int KommZeit = 0;
        int RetVal = 0;
        int ebenenensprung = 0;
        sbyte OpState = 1;
        if (IKommPtr == null)
        {
            return -121;
        }
        AdresseHiByte = AdrHi;
        AdresseLoByte = AdrLo;
        OpState = 3;
        AnfTime = Module1.clock();
        ebenenensprung = 0;
        while (true)
        {
            switch (OpState)
            {
                case (sbyte)0:
                    if (ErkenneDatenKlasse1() == TRUE)
                    {
                        LesenDatenKlasse1();
                    }
                    else
                    {
                        LesenDatenKlasse2();
                    }
                    break;

                case (sbyte)3:
                    if (SchutzEmpfPufferVoll == 0)
                    {
                        BefAdresseLesen();
                        OpState = 0;
                        AnfTime = Module1.clock();
                    }
                    else
                    {
                        if (ErkenneDatenKlasse1() == TRUE)
                        {
                            LesenDatenKlasse1();
                        }
                        else
                        {
                            LesenDatenKlasse2();
                        }
                    }
                    break;

                default:
                    EmpfTeleAuswertung.AbbruchCode = -102;
                    return EmpfTeleAuswertung.AbbruchCode;
            }
            try
            {
                RetVal = SendeEmpfange();
            }
            catch (Exception ex)
            {
                throw ex;
            }

            MonitorAusgabe();
            if (RetVal < 0)
            {
                EmpfTeleAuswertung.AbbruchCode = -117;
                EmpfTeleAuswertung.ResultCode = RetVal;
                return EmpfTeleAuswertung.AbbruchCode;
            }
            KommZeit = Module1.clock();
            AktTime = KommZeit;
            if (Math.Abs(KommZeit - AnfTime) > ResponseDelay)
            {
                // Com Port Timeout kann eigentlich niemals erreicht werden
                CloseCom();
                throw new TimeoutException();
            }
            AuthenticationResult result;
            // There is no NormFcb check here, so OpState stays 0 after the first send and the
            // command is not resent.
            RetVal = MeldungPruefen(AdrHi, AdrLo);
            if (RetVal == 800)
            {
                result = Authenticate(false);
                if (result == AuthenticationResult.Success)
                {
                    RetVal = AdresseLesen(AdrHi, AdrLo);
                }
            }
            else if (RetVal == 801)
            {
                result = Authenticate(true);
                if (result == AuthenticationResult.Success)
                {
                    RetVal = AdresseLesen(AdrHi, AdrLo);
                }
            }
            if (RetVal != 0)
            {
                return RetVal;
            }

            // The pause comes after the evaluation, so the first repeated poll waits 0 and each
            // later one waits 5 more than the last.
            Module1.Sleep((uint)ebenenensprung);
            ebenenensprung += 5;
        }
    }

    /// <summary>
    /// Plain alias of ReadTextParameter.
    /// </summary>
    public int AdresseLesenText(int AdrHi, int AdrLo)
    {
        return ReadTextParameter(AdrHi, AdrLo);
    }

    /// <summary>
    /// Reads a text address with the same send and poll loop as AdresseLesen. The only reply it
    /// accepts is a DataUnitAB telegram for the requested address, for which it returns 0. The text
    /// then sits in the evaluation result, where ReadString and the login detail helpers take it
    /// through GetEmpfTeleAuswertung. Other data telegrams are ignored, and polling continues until
    /// a timeout.
    /// </summary>
    public int ReadTextParameter(int AdrHi, int AdrLo)
    {
        int KommZeit = 0;
        int RetVal = 0;
        sbyte OpState = 1;
        AuthenticationResult result;
        if (IKommPtr == null)
        {
            return -121;
        }
        AdresseHiByte = AdrHi;
        AdresseLoByte = AdrLo;
        OpState = 3;
        AnfTime = Module1.clock();
        while (true)
        {
            switch (OpState)
            {
                case (sbyte)0:
                    if (ErkenneDatenKlasse1() == TRUE)
                    {
                        LesenDatenKlasse1();
                    }
                    else
                    {
                        LesenDatenKlasse2();
                    }
                    break;

                case (sbyte)3:
                    if (SchutzEmpfPufferVoll == 0)
                    {
                        BefAdresseLesen();
                        OpState = 0;
                        AnfTime = Module1.clock();
                    }
                    else
                    {
                        if (ErkenneDatenKlasse1() == TRUE)
                        {
                            LesenDatenKlasse1();
                        }
                        else
                        {
                            LesenDatenKlasse2();
                        }
                    }
                    break;

                default:
                    EmpfTeleAuswertung.AbbruchCode = -102;
                    return EmpfTeleAuswertung.AbbruchCode;
            }
            try
            {
                RetVal = SendeEmpfange();
            }
            catch (Exception ex)
            {
                throw ex;
            }
            MonitorAusgabe();
            if (RetVal < 0)
            {
                EmpfTeleAuswertung.AbbruchCode = -117;
                EmpfTeleAuswertung.ResultCode = RetVal;
                return EmpfTeleAuswertung.AbbruchCode;
            }
            KommZeit = Module1.clock();
            AktTime = KommZeit;
            if (Math.Abs(KommZeit - AnfTime) > ResponseDelay)
            {
                // Com Port Timeout kann eigentlich niemals erreicht werden
                CloseCom();
                throw new TimeoutException();
            }
            // Receive buffer berlauf erkennen
            ErkenneSchutzEmpfBufUeberlauf();
            switch (EmpfangsTelegramm[0])
            {
                case 16: case 104:
                case 229:
                    // Login Message?
                    if ((EmpfangsTelegramm[0] == 104) && (EmpfangsTelegramm[3] == 104))
                    {
                        if (ErkenneNormFcbMeldung() == TRUE)
                        {
                            OpState = 3;
                        }
                        if (ErkenneZurueckweisung() == TRUE)
                        {
                            PruefeZurueckweisung();
                            if (IsLoginRequired() != 0)
                            {
                                result = Authenticate(false);
                                if (result == AuthenticationResult.Success)
                                {
                                    // reissue command
                                    return ReadTextParameter(AdrHi, AdrLo);
                                }
                                else if (result == AuthenticationResult.Cancelled)
                                {
                                    EmpfTeleAuswertung.AbbruchCode = CANCELRETURNTRANSFER;
                                }
                                else
                                {
                                    EmpfTeleAuswertung.AbbruchCode = 800;               // authentication required
                                }
                                return EmpfTeleAuswertung.AbbruchCode;
                            }
                            else if (IsInsufficientRight() != 0)
                            {
                                result = Authenticate(true);
                                if (result == AuthenticationResult.Success)
                                {
                                    // reissue command
                                    return ReadTextParameter(AdrHi, AdrLo);
                                }
                                else if (result == AuthenticationResult.Cancelled)
                                {
                                    EmpfTeleAuswertung.AbbruchCode = CANCELRETURNTRANSFER;
                                }
                                else
                                {
                                    EmpfTeleAuswertung.AbbruchCode = 801;       // authenticated but unauthorised
                                }
                                return EmpfTeleAuswertung.AbbruchCode;
                            }
                            else
                            {
                                EmpfTeleAuswertung.AbbruchCode = CANCELRETURNTRANSFER;
                                return EmpfTeleAuswertung.AbbruchCode;
                            }
                        }
                        // Datenmeldung Adresse 1/2/3
                        if (ErkenneLannerelDataUnitAB() == TRUE)
                        {
                            PruefeLannerelDataUnitAB();
                            TelegrammPruefType help = EmpfTeleAuswertung;
                            if (((help.AdrLo == (byte)AdrLo) &&
                                    (help.AdrHi == (byte)AdrHi)))
                            {
                                // Callers such as GetLastSuccessfulLoginDetails test for this 0,
                                // not for the AbbruchCode left by PruefeLannerelDataUnitAB.
                                return 0;
                            }
                        }
                    }
                    break;
                default:
                    EmpfTeleAuswertung.AbbruchCode = -117;
                    return EmpfTeleAuswertung.AbbruchCode;
            }
        }
    }

    /// <summary>
    /// Writes a value using the send unit that GetSendDataUnit picks for TelegrammTyp, then
    /// evaluates replies through MeldungPruefen and repeats while the result is 0. 800 and 801
    /// trigger Authenticate and a full recursive retry, whose result replaces RetVal.
    /// </summary>
    public int AdresseSchreiben(int AdrHi, int AdrLo, int Wert, int TelegrammTyp)
    {
        int KommZeit = 0;
        int RetVal;
        int ebenenensprung = 0;
        int DatenTyp;
        sbyte OpState = 1;

        if (IKommPtr == null)
        {
            return -121;
        }
        // Telegramm Reset
        OpState = 4;
        AdresseLoByte = AdrLo;
        AdresseHiByte = AdrHi;
        // Warten vor dem Senden 
        do
        {
            // The pause comes first in every pass, including the sending one: 0 on the first, then
            // 10, 20 and so on, so a long wait for a reply also slows each poll.
            Module1.Sleep((uint)ebenenensprung);
            ebenenensprung += 10;
            switch (OpState)
            {
                case (sbyte)0:
                    if (ErkenneDatenKlasse1() == TRUE)
                    {
                        LesenDatenKlasse1();
                    }
                    else
                    {
                        LesenDatenKlasse2();
                    }
                    break;

                case (sbyte)4:
                    if (SchutzEmpfPufferVoll == 0)
                    {
                        // Only units 20, 144, 203 and 232 can be sent; any other unit returns
                        // -104. Unit 203 sends the fixed text "HALLO" and ignores Wert.
                        DatenTyp = GetSendDataUnit(TelegrammTyp);
                        switch (DatenTyp)
                        {
                            case 20:
                                // Only this unit can be refused locally: BefVdewAdresseEinAus
                                // returning FALSE ends the call with -118.
                                if (BefVdewAdresseEinAus(Wert) == FALSE)
                                {
                                    EmpfTeleAuswertung.AbbruchCode = -118;
                                    return EmpfTeleAuswertung.AbbruchCode;
                                }
                                AnfTime = Module1.clock();
                                OpState = 0;
                                break;

                            case 144:
                                BefAdresseAnalog(Wert);
                                OpState = 0;
                                AnfTime = Module1.clock();
                                break;

                            case 203:
                                BefAdresseText("HALLO");
                                OpState = 0;
                                AnfTime = Module1.clock();
                                break;

                            case 232:
                                BefAdresseEinAus(Wert);
                                OpState = 0;
                                AnfTime = Module1.clock();
                                break;

                            default:
                                EmpfTeleAuswertung.AbbruchCode = -104;
                                return EmpfTeleAuswertung.AbbruchCode;
                        }
                    }
                    else
                    {
                        if (ErkenneDatenKlasse1() == TRUE)
                        {
                            LesenDatenKlasse1();
                        }
                        else
                        {
                            LesenDatenKlasse2();
                        }
                    }
                    break;

                default:
                    EmpfTeleAuswertung.AbbruchCode = -102;
                    return EmpfTeleAuswertung.AbbruchCode;
            }

            try
            {
                RetVal = SendeEmpfange();
            }
            catch (Exception ex)
            {
                throw ex;
            }
            MonitorAusgabe();
            if (RetVal < 0)
            {
                EmpfTeleAuswertung.AbbruchCode = -117;
                EmpfTeleAuswertung.ResultCode = RetVal;
                return EmpfTeleAuswertung.AbbruchCode;
            }
            KommZeit = Module1.clock();
            AktTime = KommZeit;
            if (Math.Abs(KommZeit - AnfTime) > ResponseDelay)
            {
                CloseCom();
                throw new TimeoutException();
            }
            RetVal = MeldungPruefen(AdrHi, AdrLo);
            if (RetVal == 800)
            {
                if (Authenticate(false) == AuthenticationResult.Success)
                {
                    RetVal = AdresseSchreiben(AdrHi, AdrLo, Wert, TelegrammTyp);
                }
            }
            else if (RetVal == 801)
            {
                if (Authenticate(true) == AuthenticationResult.Success)
                {
                    RetVal = AdresseSchreiben(AdrHi, AdrLo, Wert, TelegrammTyp);
                }
            }
        } while (RetVal == 0);
        // The loop only ends on a nonzero code, so callers such as AdresseSchreibenSf read any
        // positive code other than CANCELRETURNTRANSFER as a completed write.
        return RetVal;
    }

    /// <summary>
    /// For TelegrammTyp 55, writes a series of logic and value pairs to the first entries of AdrHi
    /// and AdrLo, then a closing value of 1024, and waits for the reply. Other types make a single
    /// AdresseSchreiben with the first entries. Each pair is written as Logik[i], parsed from hex,
    /// with type 41, followed by Wert[i] with type 40. A failed write in the series, or of the
    /// closing value, throws AccessViolationException naming the address.
    /// </summary>
    public int AdresseSchreibenSf(ArrayList AdrHi, ArrayList AdrLo, ArrayList Wert, ArrayList Logik, int TelegrammTyp)
    {
        if (IKommPtr == null)
        {
            return -121;
        }
        int KommZeit;
        int i;
        int RetVal;
        int BcdRetVal;
        int OkResponse = 15360;
        byte OpState;
        TelegrammPruefType help2;
        AuthenticationResult result;

        if (TelegrammTyp != 55)
        {
            return AdresseSchreiben(Convert.ToInt32(AdrHi[0]), Convert.ToInt32(AdrLo[0]), Convert.ToInt32(Wert[0]), TelegrammTyp);
        }
        else
        {
            i = 0;

            if (0 < Wert.Count)
            {
                do
                {
                    // Logik entries must be strings in hex, so "1A" is sent as 26. A non-string
                    // entry fails the cast, and a string that is not hex makes Convert.ToInt32
                    // throw FormatException.
                    BcdRetVal = AdresseSchreiben(Convert.ToInt32(AdrHi[0]), Convert.ToInt32(AdrLo[0]), Convert.ToInt32((string)Logik[i], 16), 41);
                    if (BcdRetVal >= 0 && BcdRetVal != CANCELRETURNTRANSFER && BcdRetVal != 0)
                    {
                        BcdRetVal = AdresseSchreiben(Convert.ToInt32(AdrHi[0]), Convert.ToInt32(AdrLo[0]), Convert.ToInt32(Wert[i]), 40);
                        if (BcdRetVal >= 0 && BcdRetVal != CANCELRETURNTRANSFER && BcdRetVal != 0)
                        {
                            // i advances only after both writes of a pair succeed. An empty Wert
                            // list skips straight to the closing write.
                            i++;
                        }
                        else
                        {
                            int help, help1;
                            // The message splits the value by 256, so Wert 770 is shown as MP:
                            // 3.2.
                            help = Math.DivRem(Convert.ToInt32(Wert[i]), 256, out help1);
                            throw new AccessViolationException("MP: " + help + "." + help1 + " Function group not configured or not available");
                        }
                    }
                    else
                    {
                        throw new AccessViolationException("MP: " + AdrHi[0] + "." + AdrLo[0] + " Function group not configured or not available");
                    }
                }
                while (i < Wert.Count);
            }
        }

        RetVal = AdresseSchreiben(Convert.ToInt32(AdrHi[0]), Convert.ToInt32(AdrLo[0]), 1024, 41);

        if (RetVal >= 0 && RetVal != CANCELRETURNTRANSFER && RetVal != 0)
        {
            AnfTime = Module1.clock();

            while (true)
            {
                if (ErkenneDatenKlasse1() != FALSE)
                {
                    LesenDatenKlasse1();
                }
                else
                {
                    LesenDatenKlasse2();
                    // Only class 2 polls are followed by a 100 ms wait; class 1 polls follow at
                    // once.
                    Thread.Sleep(100);
                }

                RetVal = SendeEmpfange();
                if (RetVal < 0)
                {
                    EmpfTeleAuswertung.AbbruchCode = -117;
                    // The second assignment replaces -117, so the code returned is the raw
                    // negative value from SendeEmpfange.
                    EmpfTeleAuswertung.AbbruchCode = RetVal;
                    return EmpfTeleAuswertung.AbbruchCode;
                }
                KommZeit = Module1.clock();
                AktTime = KommZeit;
                if (Math.Abs(KommZeit - AnfTime) > ResponseDelay)
                {
                    // Here an elapsed window returns -300 instead of throwing, and the port stays
                    // open.
                    EmpfTeleAuswertung.AbbruchCode = -300;
                    return EmpfTeleAuswertung.AbbruchCode;
                }
                OpState = EmpfangsTelegramm[0];
                switch (OpState)
                {
                    case 16:
                    case 104:
                    case 229:
                        break;
                    default:
                        EmpfTeleAuswertung.AbbruchCode = -117;
                        return EmpfTeleAuswertung.AbbruchCode;
                }
                // Receive buffer berlauf erkennen
                ErkenneSchutzEmpfBufUeberlauf();

                // Login Message?
                if (EmpfangsTelegramm[0] == 104)
                {
                    if (EmpfangsTelegramm[3] == 104)
                    {
                        if (ErkenneZurueckweisung() != FALSE)
                        {
                            PruefeZurueckweisung();
                            if (IsLoginRequired() != 0)
                            {
                                result = Authenticate(false);
                                if (result == AuthenticationResult.Success)
                                {
                                    // The retry restarts the whole series, logic and value pairs
                                    // included, with type 55.
                                    return AdresseSchreibenSf(AdrHi, AdrLo, Wert, Logik, 55);
                                }
                                else if (result == AuthenticationResult.Cancelled)
                                {
                                    EmpfTeleAuswertung.AbbruchCode = CANCELRETURNTRANSFER;
                                }
                                else
                                {
                                    EmpfTeleAuswertung.AbbruchCode = 800;               // authentication required
                                }
                                return EmpfTeleAuswertung.AbbruchCode;
                            }
                            else if (IsInsufficientRight() != 0)
                            {
                                result = Authenticate(true);
                                if (result == AuthenticationResult.Success)
                                {
                                    return AdresseSchreibenSf(AdrHi, AdrLo, Wert, Logik, 55);
                                }
                                else if (result == AuthenticationResult.Cancelled)
                                {
                                    EmpfTeleAuswertung.AbbruchCode = CANCELRETURNTRANSFER;
                                }
                                else
                                {
                                    EmpfTeleAuswertung.AbbruchCode = 801;               // authenticated but unauthorised
                                }
                                return EmpfTeleAuswertung.AbbruchCode;
                            }
                            else
                            {
                                EmpfTeleAuswertung.AbbruchCode = CANCELRETURNTRANSFER;
                                return EmpfTeleAuswertung.AbbruchCode;
                            }
                        }
                        else if (ErkenneVdewDataUnit1() != FALSE)
                        {
                            PruefeVdewDataUnit1();
                            return EmpfTeleAuswertung.AbbruchCode;
                        }
                        else if (ErkennePVdewDataUnit1() != FALSE)
                        {
                            PruefePVdewDataUnit1();
                            return EmpfTeleAuswertung.AbbruchCode;
                        }
                        else if (ErkenneVdewDataUnit2() != FALSE)
                        {
                            PruefeVdewDataUnit2();
                            return EmpfTeleAuswertung.AbbruchCode;
                        }
                        else if (ErkennePVdewDataUnit2() != FALSE)
                        {
                            PruefePVdewDataUnit2();
                            return EmpfTeleAuswertung.AbbruchCode;
                        }
                        else if (ErkenneVdewDataUnit4() != FALSE)
                        {
                            PruefeVdewDataUnit4();
                            return EmpfTeleAuswertung.AbbruchCode;
                        }
                        else if (ErkennePVdewDataUnit4() != FALSE)
                        {
                            PruefePVdewDataUnit4();
                            return EmpfTeleAuswertung.AbbruchCode;
                        }
                        // Datenmeldung EP1/2/3
                        else if (ErkenneLannerelDataUnit69() != FALSE)
                        {
                            PruefeLannerelDataUnit69();
                            // Addresses are compared with the first entries converted to byte, so
                            // an entry above 255 makes Convert.ToByte throw OverflowException.
                            if (EmpfTeleAuswertung.AdrLo == Convert.ToByte(AdrLo[0]) && EmpfTeleAuswertung.AdrHi == Convert.ToByte(AdrHi[0]))
                            {
                                if (EmpfangsTelegramm[DISPLAYROLE_ADDR_LOW] == 128)
                                {
                                    EmpfTeleAuswertung.Wert = OkResponse;
                                    return EmpfTeleAuswertung.AbbruchCode;
                                }
                            }
                        }
                        // Datenmeldung Adresse 1/2/3
                        if (ErkenneLannerelDataUnit11() != FALSE)
                        {
                            PruefeLannerelDataUnit11();

                            // Von EP1/2/3 Schreib- oder Lesevorgang an Adresse 1/2/3 ?
                            if (EmpfTeleAuswertung.AdrLo == Convert.ToByte(AdrLo[0]))
                            {
                                help2 = EmpfTeleAuswertung;
                                // Von EP1/2/3 Schreib- oder Lesevorgang an Adresse 1/2/3 ?
                                if (help2.AdrHi == Convert.ToByte(AdrHi[0]))
                                {
                                    // Remembered for a later DataUnit69 reply, as in the
                                    // three-argument AdresseLesen.
                                    OkResponse = help2.Wert;
                                }
                            }
                        }
                        // Datenmeldung TimeSync
                        if (ErkenneLannerelDataUnit0D() != FALSE)
                        {
                            PruefeLannerelDataUnit0D();
                            return EmpfTeleAuswertung.AbbruchCode;
                        }
                        // Analog Datenmeldung
                        else if (ErkenneLannerelDataUnit31() != FALSE)
                        {
                            PruefeLannerelDataUnit31();
                            if (EmpfTeleAuswertung.AdrLo == Convert.ToByte(AdrLo[0]) && EmpfTeleAuswertung.AdrHi == Convert.ToByte(AdrHi[0]))
                            {
                                return EmpfTeleAuswertung.AbbruchCode;
                            }
                        }
                        // Zhler Datenmeldung
                        if (ErkenneZaehler() != FALSE)
                        {
                            PruefeZaehler();
                            return EmpfTeleAuswertung.AbbruchCode;
                        }
                        // Unerspielte Daten
                        else if (ErkenneUeberwachung() != FALSE)
                        {
                            PruefeUeberwachung();
                            return EmpfTeleAuswertung.AbbruchCode;
                        }
                        // Single Block Transfer Meldung fehlerfrei
                        else if ((ErkenneSingleBlockTransferMeldung() != FALSE) &&
                        (PruefeSingleBlockTransferMeldung() != FALSE))
                        {
                            return EmpfTeleAuswertung.AbbruchCode;
                        }
                        // Datenmeldung Spontan Adresse
                        if (ErkenneLannerelDataUnitAB() != FALSE)
                        {
                            PruefeLannerelDataUnitAB();

                            help2 = EmpfTeleAuswertung;

                            if (help2.AdrLo == Convert.ToByte(AdrLo[0]) && help2.AdrHi == Convert.ToByte(AdrHi[0]))
                            {
                                return EmpfTeleAuswertung.AbbruchCode;
                            }
                        }
                    }
                }
            }
        }
        else
        {
            // Reached when the closing write returns a negative code, 0 or CANCELRETURNTRANSFER.
            throw new AccessViolationException("MP: " + AdrHi[0] + "." + AdrLo[0] + " Function group not configured or not available");
        }
    }

    /// <summary>
    /// Pointer overload for a single value. For TelegrammTyp 55 it writes 258 with type 41, then
    /// *Wert with type 40, then 1024 with type 41 to the same address, returning the first code
    /// that is negative, 0, CANCELRETURNTRANSFER, 800 or 801. Other types write *Wert once through
    /// AdresseSchreiben. After the three writes it polls for the reply with the same checks as the
    /// three-argument AdresseLesen, minus the ControlDataUnit units.
    /// </summary>
    public unsafe int AdresseSchreibenSf(int AdrHi, int AdrLo, int* Wert, int TelegrammTyp)
    {
        int KommZeit;
        int RetVal;
        int OK_RESPONSE;
        byte OpState;
        AuthenticationResult result;
        if (IKommPtr == null)
        {
            return -121;
        }
        OK_RESPONSE = 15360;
        if (TelegrammTyp != 55)
        {
            return AdresseSchreiben(AdrHi, AdrLo, *Wert, TelegrammTyp);
        }
        // Each step uses AdresseSchreiben, which authenticates by itself, so 800 or 801 here means
        // a login that did not succeed.
        RetVal = AdresseSchreiben(AdrHi, AdrLo, 258, 41);
        if (RetVal < 0 || RetVal == CANCELRETURNTRANSFER || RetVal == 800 || RetVal == 801 || RetVal == 0)
        {
            return RetVal;
        }
        RetVal = AdresseSchreiben(AdrHi, AdrLo, *Wert, 40);
        if (RetVal < 0 || RetVal == CANCELRETURNTRANSFER || RetVal == 800 || RetVal == 801 || RetVal == 0)
        {
            return RetVal;
        }
        RetVal = AdresseSchreiben(AdrHi, AdrLo, 1024, 41);
        if (RetVal < 0 || RetVal == CANCELRETURNTRANSFER || RetVal == 800 || RetVal == 801 || RetVal == 0)
        {
            return RetVal;
        }
        AnfTime = Module1.clock();
        while (true)
        {
            if (ErkenneDatenKlasse1() == TRUE)
            {
                LesenDatenKlasse1();
            }
            else
            {
                LesenDatenKlasse2();
            }

            try
            {
                RetVal = SendeEmpfange();
            }
            catch (Exception ex)
            {
                throw ex;
            }
            MonitorAusgabe();
            // In this loop a negative exchange result closes the port and throws TimeoutException,
            // while an elapsed ResponseDelay returns -300.
            if (RetVal < 0)
            {
                // Com Port Timeout kann eigentlich niemals erreicht werden 
                CloseCom();
                throw new TimeoutException();
            }
            KommZeit = Module1.clock();
            AktTime = KommZeit;
            if (Math.Abs(KommZeit - AnfTime) > ResponseDelay)
            {
                EmpfTeleAuswertung.AbbruchCode = -300;
                return EmpfTeleAuswertung.AbbruchCode;
            }
            OpState = EmpfangsTelegramm[0];
            switch (OpState)
            {
                case 16:
                case 104:
                case 229:
                    // Receive buffer berlauf erkennen
                    ErkenneSchutzEmpfBufUeberlauf();
                    // Login Message?
                    if (EmpfangsTelegramm[0] == 104)
                    {
                        if (EmpfangsTelegramm[3] == 104)
                        {
                            if (ErkenneZurueckweisung() == TRUE)
                            {
                                PruefeZurueckweisung();
                                if (IsLoginRequired() != 0)
                                {
                                    // The retry repeats all three writes and dereferences Wert
                                    // again, so the pointer must stay valid for the whole call.
                                    result = Authenticate(false);
                                    if (result == AuthenticationResult.Success)
                                    {
                                        // reissue command
                                        return AdresseSchreibenSf(AdrHi, AdrLo, Wert, TelegrammTyp);
                                    }
                                    else if (result == AuthenticationResult.Cancelled)
                                    {
                                        EmpfTeleAuswertung.AbbruchCode = CANCELRETURNTRANSFER;
                                    }
                                    else
                                    {
                                        EmpfTeleAuswertung.AbbruchCode = 800;               // authentication required
                                    }
                                    return EmpfTeleAuswertung.AbbruchCode;
                                }
                                else if (IsInsufficientRight() != 0)
                                {
                                    result = Authenticate(true);
                                    if (result == AuthenticationResult.Success)
                                    {
                                        // reissue command
                                        return AdresseSchreibenSf(AdrHi, AdrLo, Wert, TelegrammTyp);
                                    }
                                    else if (result == AuthenticationResult.Cancelled)
                                    {
                                        EmpfTeleAuswertung.AbbruchCode = CANCELRETURNTRANSFER;
                                    }
                                    else
                                    {
                                        EmpfTeleAuswertung.AbbruchCode = 801;       // authenticated but unauthorised
                                    }
                                    return EmpfTeleAuswertung.AbbruchCode;
                                }
                                else
                                {
                                    EmpfTeleAuswertung.AbbruchCode = CANCELRETURNTRANSFER;
                                    return EmpfTeleAuswertung.AbbruchCode;
                                }
                            }
                            else if (ErkenneVdewDataUnit1() == TRUE)
                            {
                                PruefeVdewDataUnit1();
                                return EmpfTeleAuswertung.AbbruchCode;
                            }
                            else if (ErkennePVdewDataUnit1() == TRUE)
                            {
                                PruefePVdewDataUnit1();
                                return EmpfTeleAuswertung.AbbruchCode;
                            }
                            else if (ErkenneVdewDataUnit2() == TRUE)
                            {
                                PruefeVdewDataUnit2();
                                return EmpfTeleAuswertung.AbbruchCode;
                            }
                            else if (ErkennePVdewDataUnit2() == TRUE)
                            {
                                PruefePVdewDataUnit2();
                                return EmpfTeleAuswertung.AbbruchCode;
                            }
                            else if (ErkenneVdewDataUnit4() == TRUE)
                            {
                                PruefeVdewDataUnit4();
                                return EmpfTeleAuswertung.AbbruchCode;
                            }
                            else if (ErkennePVdewDataUnit4() == TRUE)
                            {
                                PruefePVdewDataUnit4();
                                return EmpfTeleAuswertung.AbbruchCode;
                            }
                            // Datenmeldung EP1/2/3
                            else if (ErkenneLannerelDataUnit69() == TRUE)
                            {
                                PruefeLannerelDataUnit69();
                                TelegrammPruefType help3 = EmpfTeleAuswertung;
                                if (help3.AdrLo == (byte)AdrLo &&
                                    help3.AdrHi == (byte)AdrHi)
                                {
                                    if (TelegrammTyp == 55)
                                    {
                                        if (EmpfangsTelegramm[DISPLAYROLE_ADDR_LOW] == 128)
                                        {
                                            EmpfTeleAuswertung.Wert = OK_RESPONSE;
                                            return EmpfTeleAuswertung.AbbruchCode;
                                        }
                                    }
                                    else
                                    {
                                        return help3.AbbruchCode;
                                    }
                                }
                            }
                            // Datenmeldung Adresse 1/2/3
                            if (ErkenneLannerelDataUnit11() == TRUE)
                            {
                                PruefeLannerelDataUnit11();
                                TelegrammPruefType help4 = EmpfTeleAuswertung;
                                if (help4.AdrLo == (byte)AdrLo &&
                                        help4.AdrHi == (byte)AdrHi)
                                {
                                    if (TelegrammTyp == 55)
                                    {
                                        OK_RESPONSE = help4.Wert;
                                    }
                                    else
                                    {
                                        return help4.AbbruchCode;
                                    }
                                }
                            }
                            if (ErkenneLannerelDataUnit0D() == TRUE)
                            {
                                PruefeLannerelDataUnit0D();
                                return EmpfTeleAuswertung.AbbruchCode;
                            }
                            else if (ErkenneLannerelDataUnit31() == TRUE)
                            {
                                PruefeLannerelDataUnit31();
                                TelegrammPruefType help1 = EmpfTeleAuswertung;
                                if (help1.AdrLo == (byte)AdrLo && help1.AdrHi == (byte)AdrHi)
                                {
                                    return help1.AbbruchCode;
                                }
                            }
                            // Zhler Datenmeldung
                            if (ErkenneZaehler() == TRUE)
                            {
                                PruefeZaehler();
                                return EmpfTeleAuswertung.AbbruchCode;
                            }
                            // Unerspielte Daten
                            else if (ErkenneUeberwachung() == TRUE)
                            {
                                PruefeUeberwachung();
                                return EmpfTeleAuswertung.AbbruchCode;
                            }
                            else if ((ErkenneSingleBlockTransferMeldung() == TRUE) &&
                            (PruefeSingleBlockTransferMeldung() == TRUE))
                            {
                                return EmpfTeleAuswertung.AbbruchCode;
                            }
                            // Datenmeldung Spontan Adresse
                            if (ErkenneLannerelDataUnitAB() == TRUE)
                            {
                                PruefeLannerelDataUnitAB();
                                TelegrammPruefType help = EmpfTeleAuswertung;
                                if (help.AdrLo == (byte)AdrLo && help.AdrHi == (byte)AdrHi)
                                {
                                    return help.AbbruchCode;
                                }
                            }
                        }
                    }
                    break;
                default:
                    EmpfTeleAuswertung.AbbruchCode = -117;
                    return EmpfTeleAuswertung.AbbruchCode;
            }
        }
    }

    /// <summary>
    /// Writes Wert as text when GetSendDataUnit maps TelegrammTyp to unit 203; any other unit gives
    /// -104. Unlike AdresseSchreiben, there is no pause between passes. Replies go through
    /// MeldungPruefen and the loop repeats while it returns 0. 800 and 801 trigger Authenticate and
    /// a recursive retry.
    /// </summary>
    public int AdresseSchreibenText(int AdrHi, int AdrLo, string Wert, int TelegrammTyp)
    {
        int KommZeit = 0;
        int RetVal;
        int DatenTyp;
        sbyte OpState = 1;
        if (IKommPtr == null)
        {
            return -121;
        }
        // Telegramm Reset
        OpState = 4;
        AdresseLoByte = AdrLo;
        AdresseHiByte = AdrHi;
        do
        {
            switch (OpState)
            {
                case (sbyte)0:
                    if (ErkenneDatenKlasse1() == TRUE)
                    {
                        LesenDatenKlasse1();
                    }
                    else
                    {
                        LesenDatenKlasse2();
                    }
                    break;

                case (sbyte)4:
                    if (SchutzEmpfPufferVoll == 0)
                    {
                        // The unit is looked up again on every pass that finds the buffer free,
                        // but only the first of these sends, since the state then moves to 0.
                        DatenTyp = GetSendDataUnit(TelegrammTyp);
                        switch (DatenTyp)
                        {
                            case 203:
                                BefAdresseText(Wert);
                                OpState = 0;
                                AnfTime = Module1.clock();
                                break;

                            default:
                                EmpfTeleAuswertung.AbbruchCode = -104;
                                return EmpfTeleAuswertung.AbbruchCode;
                        }
                    }
                    else
                    {
                        if (ErkenneDatenKlasse1() == TRUE)
                        {
                            LesenDatenKlasse1();
                        }
                        else
                        {
                            LesenDatenKlasse2();
                        }
                    }
                    break;

                default:
                    EmpfTeleAuswertung.AbbruchCode = -102;
                    return EmpfTeleAuswertung.AbbruchCode;
            }
            try
            {
                RetVal = SendeEmpfange();
            }
            catch (Exception ex)
            {
                throw ex;
            }
            MonitorAusgabe();
            // A negative exchange result closes the port and throws TimeoutException, while an
            // elapsed ResponseDelay below returns -300 instead.
            if (RetVal < 0)
            {
                // Com Port Timeout kann eigentlich niemals erreicht werden 
                CloseCom();
                throw new TimeoutException();
            }
            KommZeit = Module1.clock();
            AktTime = KommZeit;
            if (Math.Abs(KommZeit - AnfTime) > ResponseDelay)
            {
                EmpfTeleAuswertung.AbbruchCode = -300;
                return EmpfTeleAuswertung.AbbruchCode;
            }
            AuthenticationResult result;
            RetVal = MeldungPruefen(AdrHi, AdrLo);
            if (RetVal == 800)
            {
                result = Authenticate(false);
                if (result == AuthenticationResult.Success)
                {
                    RetVal = AdresseSchreibenText(AdrHi, AdrLo, Wert, TelegrammTyp);

                }
            }
            else if (RetVal == 801)
            {
                result = Authenticate(true);
                if (result == AuthenticationResult.Success)
                {
                    RetVal = AdresseSchreibenText(AdrHi, AdrLo, Wert, TelegrammTyp);
                }
            }
        } while (RetVal == 0);
        return RetVal;
    }

    /// <summary>
    /// Same as the string overload, but the text comes from a null-terminated byte string. The
    /// recursive retry uses the pointer again, so the memory must stay valid until the call
    /// returns.
    /// </summary>
    public unsafe int AdresseSchreibenText(int AdrHi, int AdrLo, byte* Wert, int TelegrammTyp)
    {
        int KommZeit = 0;
        int RetVal;
        int DatenTyp;
        sbyte OpState = 1;
        string StrPtr;

        if (IKommPtr == null)
        {
            return -121;
        }
        // Telegramm Reset
        OpState = 4;
        AdresseLoByte = AdrLo;
        AdresseHiByte = AdrHi;
        do
        {
            switch (OpState)
            {
                case (sbyte)0:
                    if (ErkenneDatenKlasse1() == TRUE)
                    {
                        LesenDatenKlasse1();
                    }
                    else
                    {
                        LesenDatenKlasse2();
                    }
                    break;
                case (sbyte)4:
                    if (SchutzEmpfPufferVoll == 0)
                    {
                        // The conversion happens only when the command is built, so later polling
                        // passes don't read the pointer.
                        StrPtr = new string((sbyte*)Wert);
                        DatenTyp = GetSendDataUnit(TelegrammTyp);
                        switch (DatenTyp)
                        {
                            case 203:
                                BefAdresseText(StrPtr);
                                OpState = 0;
                                AnfTime = Module1.clock();
                                break;

                            default:
                                EmpfTeleAuswertung.AbbruchCode = -104;
                                return EmpfTeleAuswertung.AbbruchCode;
                        }
                    }
                    else
                    {
                        if (ErkenneDatenKlasse1() == TRUE)
                        {
                            LesenDatenKlasse1();
                        }
                        else
                        {
                            LesenDatenKlasse2();
                        }
                    }
                    break;
                default:
                    EmpfTeleAuswertung.AbbruchCode = -102;
                    return EmpfTeleAuswertung.AbbruchCode;
            }
            try
            {
                RetVal = SendeEmpfange();
            }
            catch (Exception ex)
            {
                throw ex;
            }
            MonitorAusgabe();
            if (RetVal < 0)
            {
                // Com Port Timeout kann eigentlich niemals erreicht werden 
                CloseCom();
                throw new TimeoutException();
            }
            KommZeit = Module1.clock();
            AktTime = KommZeit;
            if (Math.Abs(KommZeit - AnfTime) > ResponseDelay)
            {
                EmpfTeleAuswertung.AbbruchCode = -300;
                return EmpfTeleAuswertung.AbbruchCode;
            }
            AuthenticationResult result;
            RetVal = MeldungPruefen(AdrHi, AdrLo);
            if (RetVal == 800)
            {
                result = Authenticate(false);
                if (result == AuthenticationResult.Success)
                {
                    RetVal = AdresseSchreibenText(AdrHi, AdrLo, Wert, TelegrammTyp);
                }
            }
            else if (RetVal == 801)
            {
                result = Authenticate(true);
                if (result == AuthenticationResult.Success)
                {
                    RetVal = AdresseSchreibenText(AdrHi, AdrLo, Wert, TelegrammTyp);
                }
            }
        } while (RetVal == 0);
        return RetVal;
    }

    /// <summary>
    /// Polls until a telegram matches the given markers and throws on every other outcome. Before
    /// each exchange it checks the telegram already in EmpfangsTelegramm, so a match left by an
    /// earlier exchange ends the loop without sending anything. The loop also ends when a start
    /// byte other than 16, 104 or 229 arrives, which throws. A found telegram whose byte 8 equals
    /// valueneg throws a rejection exception; otherwise AbbruchCode becomes 114.
    /// </summary>
    public void WaitForMessage(int typ, int inf, int valuepos, int valueneg)
    {
        if (IKommPtr == null)
        {
            throw new Exception("Com port closed!");
        }
        int RetVal;
        byte StartKennung;
        byte Sendequitt;
        int resultloop;
        bool gefunden = false;
        resultloop = 0;
        AnfTime = Module1.clock();
        do
        {
            // Either index matching is enough; typ and inf need not both match, and byte 8 is a
            // separate third test.
            if ((EmpfangsTelegramm[6] == typ) || (EmpfangsTelegramm[11] == inf))
            {
                gefunden = true;
                break;
            }
            Sendequitt = EmpfangsTelegramm[8];
            if (Sendequitt == valuepos || Sendequitt == valueneg)
            {
                gefunden = true;
                break;
            }
            // No command is sent here, so the window runs from the call itself, and expiry sets
            // -300 before throwing.
            if (Math.Abs(Module1.clock() - AnfTime) > ResponseDelay)
            {
                EmpfTeleAuswertung.AbbruchCode = -300;
                throw new TimeoutException();
            }
            if (resultloop == 0)
            {
                if (ErkenneDatenKlasse1() == TRUE)
                {
                    LesenDatenKlasse1();
                }
                else
                {
                    LesenDatenKlasse2();
                }
            }
            try
            {
                RetVal = SendeEmpfange();
            }
            catch (Exception ex)
            {
                throw ex;
            }
            MonitorAusgabe();
            if (RetVal < 0)
            {
                EmpfTeleAuswertung.AbbruchCode = -117;
                EmpfTeleAuswertung.ResultCode = RetVal;
                throw new Exception("Com port problem!");
            }
            StartKennung = EmpfangsTelegramm[0];
        }
        while (StartKennung == 16 || StartKennung == 104 || StartKennung == 229);
        // Reaching this point means the start byte was unknown and no marker had matched.
        if (!gefunden)
        {
            EmpfTeleAuswertung.AbbruchCode = -108;
            throw new Exception("Invalid telegramm start byte!");
        }
        if (EmpfangsTelegramm[8] == valueneg)
        {
            throw new Exception("Received rejection telegram");
        }
        EmpfTeleAuswertung.AbbruchCode = 114;
    }

    /// <summary>
    /// Polls with class 1 or class 2 requests and returns 114 when done. AnzTele counts every valid
    /// reply and FcbSelect counts those starting with 229. Polling continues while AnzTele is below
    /// Anzahl and FcbSelect differs from CountA. For Anzahl 20, CountA is also 20, and since
    /// FcbSelect never exceeds AnzTele the call ends after 20 replies. A negative exchange gives
    /// -117 and an unknown start byte -108.
    /// </summary>
    public int SpontanmeldungenLesen(int Anzahl)
    {
        if (IKommPtr == null)
        {
            return -121;
        }

        byte StartKennung;
        int RetVal;
        int FcbSelect;
        int AnzTele;
        int CountA;
        sbyte OpState = 1;

        FcbSelect = 0;
        AnzTele = 0;
        CountA = 3;
        // CountA is 3 only when Anzahl is 0 or less; Anzahl is then set to 0, so the AnzTele test
        // already ends the loop after one reply.
        if (Anzahl > 0)
            CountA = Anzahl;
        else
        {
            Anzahl = 0;
        }
        while (OpState == 1)
        {
            if (ErkenneDatenKlasse1() == TRUE)
            {
                LesenDatenKlasse1();
            }
            else
            {
                LesenDatenKlasse2();
            }
            try
            {
                RetVal = SendeEmpfange();
            }
            catch (Exception ex)
            {
                throw ex;
            }
            MonitorAusgabe();
            if (RetVal < 0)
            {
                EmpfTeleAuswertung.AbbruchCode = -117;
                EmpfTeleAuswertung.ResultCode = RetVal;
                return EmpfTeleAuswertung.AbbruchCode;
            }
            StartKennung = EmpfangsTelegramm[0];
            switch (StartKennung)
            {
                case 16:
                case 104:
                case 229:
                    if (StartKennung == 229)
                    {
                        // A reply starting with 229 counts toward FcbSelect as well as AnzTele.
                        FcbSelect++;
                    }
                    AnzTele++;
                    if (AnzTele < Anzahl)
                    {
                        if (FcbSelect != CountA)
                        {
                            continue;
                        }
                    }
                    OpState = 0;
                    continue;
                default:
                    EmpfTeleAuswertung.AbbruchCode = -108;
                    return EmpfTeleAuswertung.AbbruchCode;
            }
        }
        EmpfTeleAuswertung.AbbruchCode = 114;
        return EmpfTeleAuswertung.AbbruchCode;
    }

    /// <summary>
    /// Sends a read for the given address and collects telegrams of three stores into
    /// EmpfTeleListePtr: diagnose data, error list data and operating message data, each until its
    /// end telegram arrives. The active flags and message counters of the stores are instance
    /// fields, so a store stays open across calls until its end telegram or an overflow clears the
    /// flag. Each stored telegram restarts the window. An elapsed window returns -302, and a
    /// negative exchange throws TimeoutException.
    /// </summary>
    public int WarnDiagnoseSpeicherLesen(byte[] EmpfTeleListePtr, int EmpfTeleMaxAnzahl, int AdrHi, int AdrLo)
    {
        byte[] EmpfTeleSpeicher = EmpfTeleListePtr;
        byte[] EmpfTeleSpeichernHelp;
        int ZeitHelp;
        int CounterBetriebs;
        int CounterDiagnose;
        int CounterError;
        byte StartKennung;
        int RetVal;
        sbyte OpState = 1;

        AuthenticationResult result;
        if (IKommPtr == null)
        {
            return -121;
        }
        AdresseHiByte = AdrHi;
        AdresseLoByte = AdrLo;
        OpState = 3;
        while (true)
        {
            if (OpState == 0)
            {
                if (ErkenneDatenKlasse1() == TRUE)
                {
                    LesenDatenKlasse1();
                }
                else
                {
                    LesenDatenKlasse2();
                }
            }
            else if (OpState == 3)
            {
                if (SchutzEmpfPufferVoll == 0)
                {
                    BefAdresseLesen();
                    OpState = 0;
                    AnfTime = Module1.clock();
                }
                else
                {
                    if (ErkenneDatenKlasse1() == TRUE)
                    {
                        LesenDatenKlasse1();
                    }
                    else
                    {
                        LesenDatenKlasse2();
                    }
                }
            }
            else
            {
                EmpfTeleAuswertung.AbbruchCode = -102;
                return EmpfTeleAuswertung.AbbruchCode;
            }
            // This call has no try block around it, so exceptions from SendeEmpfange reach the
            // caller directly.
            RetVal = SendeEmpfange();
            MonitorAusgabe();
            if (RetVal < 0)
            {
                CloseCom();
                throw new TimeoutException();
            }
            ZeitHelp = Module1.clock();
            AktTime = ZeitHelp;
            // The condition is inverted compared with the other loops: the telegram is evaluated
            // only inside the window, and the else branch returns -302.
            if (Math.Abs(ZeitHelp - AnfTime) <= ResponseDelay)
            {
                StartKennung = EmpfangsTelegramm[0];
                switch (StartKennung)
                {
                    case 16: case 104:
                    case 229:
                        // Receive buffer berlauf erkennen
                        ErkenneSchutzEmpfBufUeberlauf();

                        EmpfTeleSpeichernHelp = EmpfangsTelegramm;

                        // Login Message?
                        if (EmpfTeleSpeichernHelp[0] == 104)
                        {
                            if (EmpfTeleSpeichernHelp[3] == 104)
                            {
                                if (ErkenneZurueckweisung() == TRUE)
                                {
                                    PruefeZurueckweisung();
                                    if (IsLoginRequired() != 0)
                                    {
                                        result = Authenticate(false);
                                        if (result == AuthenticationResult.Success)
                                        {
                                            // reissue command
                                            return WarnDiagnoseSpeicherLesen(EmpfTeleSpeicher, EmpfTeleMaxAnzahl, AdrHi, AdrLo);
                                        }
                                        else if (result == AuthenticationResult.Cancelled)
                                        {
                                            EmpfTeleAuswertung.AbbruchCode = CANCELRETURNTRANSFER;
                                        }
                                        else
                                        {
                                            EmpfTeleAuswertung.AbbruchCode = 800;               // authentication required
                                        }
                                        return EmpfTeleAuswertung.AbbruchCode;
                                    }
                                    else if (IsInsufficientRight() != 0)
                                    {
                                        result = Authenticate(true);
                                        if (result == AuthenticationResult.Success)
                                        {
                                            // reissue command
                                            return WarnDiagnoseSpeicherLesen(EmpfTeleSpeicher, EmpfTeleMaxAnzahl, AdrHi, AdrLo);
                                        }
                                        else if (result == AuthenticationResult.Cancelled)
                                        {
                                            EmpfTeleAuswertung.AbbruchCode = CANCELRETURNTRANSFER;
                                        }
                                        else
                                        {
                                            EmpfTeleAuswertung.AbbruchCode = 801;       // authenticated but unauthorised
                                        }
                                        return EmpfTeleAuswertung.AbbruchCode;
                                    }
                                    else
                                    {
                                        EmpfTeleAuswertung.AbbruchCode = CANCELRETURNTRANSFER;
                                        return EmpfTeleAuswertung.AbbruchCode;
                                    }
                                }
                                else if (ErkenneDiagnoseSpeicherDaten() == TRUE)
                                {
                                    // Am Anfang wird DiagnoseSpeicherUeberAktiv Zeiger auf 'FALSE' gesetzt
                                    // Demzufolge wird diese Fallunterscheidung erst nach der ersten 
                                    // Meldung MI_DIAGNOSE_SPEICHER_DATEN durchlaufen
                                    if (DiagnoseSpeicherUeberAktiv == FALSE)
                                    {
                                        // Opening a store sets its flag and resets its counter to
                                        // FALSE; later telegrams of the same store keep counting
                                        // from there.
                                        DiagnoseSpeicherUeberAktiv = TRUE;
                                        DiagnoseMldAnzahl = FALSE;
                                    }
                                    AnfTime = Module1.clock();
                                    CounterDiagnose = DiagnoseMldAnzahl;
                                    DiagnoseMldAnzahl = CounterDiagnose + 1;
                                    // The count before incrementing is both the limit index and
                                    // the destination offset for TelegrammPasstInPuffer and
                                    // Buffer.BlockCopy. With EmpfTeleMaxAnzahl 10, the telegram
                                    // with count 10 fails. Exceeding the limit or not fitting
                                    // closes the store and returns -119.
                                    if (CounterDiagnose + 1 > EmpfTeleMaxAnzahl ||
                                        !TelegrammPasstInPuffer(EmpfangsTelegramm, EmpfTeleSpeicher, CounterDiagnose))
                                    {
                                        // Diagnosespeicher ist dann zu
                                        DiagnoseSpeicherUeberAktiv = FALSE;
                                        EmpfTeleAuswertung.AbbruchCode = -119;
                                        return EmpfTeleAuswertung.AbbruchCode;
                                    }
                                    EmpfTeleSpeichernHelp = EmpfangsTelegramm;
                                    // Kopierroutine zum berspeichern der gesamten  
                                    Buffer.BlockCopy(EmpfTeleSpeichernHelp, 0,
                                        EmpfTeleSpeicher, CounterDiagnose, EmpfTeleSpeichernHelp[1] + 6);
                                }

                                // Ende/Ergebnis der Diagnose/Frigabe Datei
                                if (ErkenneDiagnoseSpeicherEnde() == TRUE)
                                {
                                    // Am Ende wird DiagnoseSpeicherUeberAktiv Zeiger auf 'FALSE' gesetzt
                                    // Diagnosespeicher ist dann zu
                                    DiagnoseSpeicherUeberAktiv = FALSE;
                                    // An end telegram closes the store and returns. It is tested
                                    // apart from the data check above, so it runs whether or not a
                                    // data telegram was stored in this pass.
                                    return EmpfTeleAuswertung.AbbruchCode;
                                }
                                // Empfangenes Telegramm ist von der Datenart "Errordatei-Daten" ?
                                else if (ErkenneErrorlisteDaten() == TRUE)
                                {
                                    // Am Anfang wird ErrorlisteUeberAktiv Zeiger auf 'FALSE' gesetzt
                                    // Demzufolge wird diese Fallunterscheidung erst nach der ersten 
                                    // Meldung MI_ERRORLISTE_DATEN durchlaufen
                                    if (ErrorlisteUeberAktiv == FALSE)
                                    {
                                        ErrorlisteUeberAktiv = TRUE;
                                        ErrorMldAnzahl = FALSE;
                                    }
                                    AnfTime = Module1.clock();
                                    CounterError = ErrorMldAnzahl;
                                    ErrorMldAnzahl = CounterError + 1;
                                    // Same limit and copy rule as for diagnose data, with
                                    // ErrorMldAnzahl as the count.
                                    if (CounterError + 1 > EmpfTeleMaxAnzahl ||
                                        !TelegrammPasstInPuffer(EmpfangsTelegramm, EmpfTeleSpeicher, CounterError))
                                    {
                                        // Errorlist ist dann zu
                                        ErrorlisteUeberAktiv = FALSE;
                                        EmpfTeleAuswertung.AbbruchCode = -119;
                                        return EmpfTeleAuswertung.AbbruchCode;
                                    }
                                    EmpfTeleSpeichernHelp = EmpfangsTelegramm;
                                    // Kopierroutine zum 
                                    // berspeichern der gesamten Daten (der Lnge+6) aus 
                                    Buffer.BlockCopy(EmpfTeleSpeichernHelp, 0,
                                        EmpfTeleSpeicher, CounterError, EmpfTeleSpeichernHelp[1] + 6);
                                }

                                // Ende/Ergebnis der Errorliste
                                if (ErkenneErrorlisteEnde() == TRUE)
                                {
                                    // Am Ende wird ErrorlisteUeberAktiv Zeiger auf 'FALSE' gesetzt
                                    // Errorlist ist dann zu
                                    ErrorlisteUeberAktiv = FALSE;
                                    return EmpfTeleAuswertung.AbbruchCode;
                                }
                                // Empfangenes Telegramm ist von der Datenart "Betriebsmelde-Daten" ?
                                else if (ErkenneBetriebsSpeicherDaten() == TRUE)
                                {
                                    // Am Anfang wird BetriebsSpeicherUeberAktiv Zeiger auf 'FALSE' gesetzt
                                    // Demzufolge wird diese Fallunterscheidung erst nach der ersten 
                                    // Meldung MI_BETRIEBS_SPEICHER_DATEN durchlaufen
                                    if (BetriebsSpeicherUeberAktiv == FALSE)
                                    {
                                        BetriebsSpeicherUeberAktiv = TRUE;
                                        BetriebsMldAnzahl = FALSE;
                                    }
                                    AnfTime = Module1.clock();
                                    CounterBetriebs = BetriebsMldAnzahl;
                                    BetriebsMldAnzahl = CounterBetriebs + 1;
                                    // Same rule again, with BetriebsMldAnzahl as the count and
                                    // BetriebsSpeicherUeberAktiv as the flag.
                                    if (CounterBetriebs + 1 > EmpfTeleMaxAnzahl ||
                                        !TelegrammPasstInPuffer(EmpfangsTelegramm, EmpfTeleSpeicher, CounterBetriebs))
                                    {
                                        // Betriebmeldespeicher ist dann zu
                                        BetriebsSpeicherUeberAktiv = FALSE;
                                        EmpfTeleAuswertung.AbbruchCode = -119;
                                        return EmpfTeleAuswertung.AbbruchCode;
                                    }
                                    EmpfTeleSpeichernHelp = EmpfangsTelegramm;
                                    // Kopierroutine zum 
                                    // berspeichern der gesamten Daten (der Lnge+6) aus 
                                    Buffer.BlockCopy(EmpfTeleSpeichernHelp, 0,
                                        EmpfTeleSpeicher, CounterBetriebs, EmpfTeleSpeichernHelp[1] + 6);
                                }
                                // Ende/Ergebnis der Betriebsmeldedatei		
                                if (ErkenneBetriebsSpeicherEnde() == TRUE)
                                {
                                    // Am Ende wird BetriebsSpeicherUeberAktiv Zeiger auf 'FALSE' gesetzt
                                    // Betriebmeldespeicher ist dann zu
                                    BetriebsSpeicherUeberAktiv = FALSE;
                                    return EmpfTeleAuswertung.AbbruchCode;
                                }
                            }
                        }
                        // A telegram of no store, or a valid start byte other than 104, leads to
                        // another poll.
                        break;
                    default:
                        EmpfTeleAuswertung.AbbruchCode = -117;
                        return EmpfTeleAuswertung.AbbruchCode;
                }
            }
            else
            {
                // -302 marks an elapsed window in this method; the other loops throw instead, or
                // return -300 or -303.
                EmpfTeleAuswertung.AbbruchCode = -302;
                return EmpfTeleAuswertung.AbbruchCode;
            }
        }
    }

    /// <summary>
    /// Sends one block from SendeSpeicherBereichPtr at the entry *SendeTeleListeIndex, advancing
    /// the index, and waits for the acknowledgement. The byte count must be 1 to 50, otherwise -127
    /// is returned without sending. Offset, Selector and TeleByteAnzahl are stored on the instance
    /// before the send. Success is a DataUnit31 reply for AdrHi 100 and AdrLo 127, which sets
    /// *BytesGeschriebenAnz to the byte count.
    /// </summary>
    public unsafe int BlockTransferSchreiben(uint HelpOffset, uint HelpSelector, ushort HelpByteAnzahl,
        DumpElementType[] SendeSpeicherBereichPtr, int SendeBufferElementAnzahl,
        int* SendeTeleListeIndex, int* BytesGeschriebenAnz)
    {
        byte StartKennung;
        TelegrammPruefType help;
        AuthenticationResult result;
        byte[] help2;
        int KommZeit, RetVal;
        int saveSendeTeleListeIndex, saveBytesGeschriebenAnz;

        // Index and byte count are saved on entry, so a retry after login restores them and
        // resends the same entry instead of the next one.
        saveSendeTeleListeIndex = *SendeTeleListeIndex;
        saveBytesGeschriebenAnz = *BytesGeschriebenAnz;

        if (IKommPtr == null)
        {
            return -121;
        }
        // The range check comes after the IKommPtr check, so a closed link gives -121 even for an
        // invalid count.
        if ((HelpByteAnzahl >= 1) && (HelpByteAnzahl <= 50))
        {
            Offset = HelpOffset;
            Selector = HelpSelector;
            TeleByteAnzahl = (byte)HelpByteAnzahl;
            int OpState = 9;
            *BytesGeschriebenAnz = 0;
            while (true)
            {
                switch (OpState)
                {
                    case 0:
                        if (ErkenneDatenKlasse1() == TRUE)
                        {
                            LesenDatenKlasse1();
                        }
                        else
                        {
                            LesenDatenKlasse2();
                        }
                        break;

                    case 9:
                        if (SchutzEmpfPufferVoll == 0)
                        {
                            // The index is read and advanced only when the buffer flag allows
                            // sending, so polls that drain the device don't use up entries.
                            BlockTransDaten = SendeSpeicherBereichPtr[*SendeTeleListeIndex].Daten;
                            *SendeTeleListeIndex = *SendeTeleListeIndex + 1;
                            BefSpeicherBlockWrite();
                            OpState = 0;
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
                        break;

                    default:
                        EmpfTeleAuswertung.AbbruchCode = -102;
                        return EmpfTeleAuswertung.AbbruchCode;
                }
                try
                {
                    RetVal = SendeEmpfange();
                }
                catch (Exception ex)
                {
                    throw ex;
                }
                MonitorAusgabe();
                if (RetVal < 0)
                {
                    CloseCom();
                    throw new TimeoutException();
                }
                // Com-Port Timeout kann eigentlich niemals erreicht werden kann,
                // da sonst der TCP-Server Timeout schon frher erreicht wird
                KommZeit = Module1.clock();
                AktTime = KommZeit;
                if (Math.Abs(KommZeit - AnfTime) > ResponseDelay)
                {
                    CloseCom();
                    throw new TimeoutException();
                }
                StartKennung = EmpfangsTelegramm[0];
                switch (StartKennung)
                {
                    case 16: case 104:
                    case 229:
                        // Receive buffer berlauf erkennen
                        ErkenneSchutzEmpfBufUeberlauf();
                        // Login Message?
                        help2 = EmpfangsTelegramm;
                        if (help2[0] == 104)
                        {
                            if (help2[3] == 104)
                            {
                                if (ErkenneNormFcbMeldung() == TRUE)
                                {
                                    // State 5 has no case in the switch above, so the next pass
                                    // returns -102.
                                    OpState = 5;
                                }
                                if (ErkenneZurueckweisung() == TRUE)
                                {
                                    PruefeZurueckweisung();
                                    if (IsLoginRequired() != 0)
                                    {
                                        result = Authenticate(false);
                                        // Restoring both values before the recursive call makes
                                        // the retry send the same block and start its byte count
                                        // from the saved value.
                                        if (result == AuthenticationResult.Success)
                                        {
                                            *SendeTeleListeIndex = saveSendeTeleListeIndex;
                                            *BytesGeschriebenAnz = saveBytesGeschriebenAnz;

                                            // reissue command
                                            return BlockTransferSchreiben
                                                (HelpOffset, HelpSelector, HelpByteAnzahl,
                                                SendeSpeicherBereichPtr, SendeBufferElementAnzahl,
                                                SendeTeleListeIndex, BytesGeschriebenAnz);
                                        }
                                        else if (result == AuthenticationResult.Cancelled)
                                        {
                                            EmpfTeleAuswertung.AbbruchCode = CANCELRETURNTRANSFER;
                                        }
                                        else
                                        {
                                            EmpfTeleAuswertung.AbbruchCode = 800;               // authentication required
                                        }
                                        return EmpfTeleAuswertung.AbbruchCode;
                                    }
                                    else if (IsInsufficientRight() != 0)
                                    {
                                        result = Authenticate(true);
                                        if (result == AuthenticationResult.Success)
                                        {
                                            *SendeTeleListeIndex = saveSendeTeleListeIndex;
                                            *BytesGeschriebenAnz = saveBytesGeschriebenAnz;
                                            // reissue command
                                            return BlockTransferSchreiben
                                                (HelpOffset, HelpSelector, HelpByteAnzahl,
                                                SendeSpeicherBereichPtr, SendeBufferElementAnzahl,
                                                SendeTeleListeIndex, BytesGeschriebenAnz);
                                        }
                                        else if (result == AuthenticationResult.Cancelled)
                                        {
                                            EmpfTeleAuswertung.AbbruchCode = CANCELRETURNTRANSFER;
                                        }
                                        else
                                        {
                                            EmpfTeleAuswertung.AbbruchCode = 801;       // authenticated but unauthorised
                                        }
                                        return EmpfTeleAuswertung.AbbruchCode;
                                    }
                                    else
                                    {
                                        EmpfTeleAuswertung.AbbruchCode = CANCELRETURNTRANSFER;
                                        return EmpfTeleAuswertung.AbbruchCode;
                                    }
                                }
                                // Unerspielte Daten
                                else if (ErkenneUeberwachung() == TRUE)
                                {
                                    PruefeUeberwachung();
                                    return EmpfTeleAuswertung.AbbruchCode;
                                }
                                // Datenmeldung Adresse 1/2/3
                                if (ErkenneLannerelDataUnit31() == TRUE)
                                {
                                    PruefeLannerelDataUnit31();
                                    help = EmpfTeleAuswertung;
                                    // The acknowledgement is recognised by this fixed address
                                    // pair, not by the address of the written block.
                                    if ((help.AdrLo == (byte)127) &&
                                        (help.AdrHi == (byte)100))
                                    {
                                        *BytesGeschriebenAnz = TeleByteAnzahl;
                                        return EmpfTeleAuswertung.AbbruchCode;
                                    }
                                }
                            }
                        }
                        break;
                    default:
                        EmpfTeleAuswertung.AbbruchCode = -117;
                        return EmpfTeleAuswertung.AbbruchCode;
                }
            }
        }
        EmpfTeleAuswertung.AbbruchCode = -127;
        return EmpfTeleAuswertung.AbbruchCode;
    }

    /// <summary>
    /// Reads group data telegrams into the caller's list until the end message arrives, counting them
    /// in EmpfTeleListeIndex, which is reset to 0 at the start.
    /// </summary>
    public unsafe int VdewGaLesen(byte[] EmpfTlgListePtr, int EmpfTlgAnzahl, int* EmpfTeleListeIndex)
    {
        byte[] EmpfTele;
        byte[] EmpfTeleListe;
        int ZeitHelp, EmpfTelegIndex;
        byte StartKennung;
        int RetVal;
        sbyte OpState = 1;
        AuthenticationResult result;

        // The value at entry is saved so the login retry can put it back before calling again.
        int saveEmpfTeleListeIndex = *EmpfTeleListeIndex;
        EmpfTeleListe = EmpfTlgListePtr;

        if (IKommPtr == null)
        {
            return -121;
        }

        // The caller's index is reset to 0 here, so each call fills the list from the start.
        OpState = 7;
        *EmpfTeleListeIndex = 0;

        while (true)
        {
            switch (OpState)
            {
                case (sbyte)0:
                    if (ErkenneDatenKlasse1() == TRUE)
                    {
                        LesenDatenKlasse1();
                    }
                    else
                    {
                        LesenDatenKlasse2();
                    }
                    break;

                case (sbyte)7:
                    if (SchutzEmpfPufferVoll == 0)
                    {
                        BefVdewGaRead();
                        OpState = 0;
                        AnfTime = Module1.clock();
                    }
                    else
                    {
                        if (ErkenneDatenKlasse1() == TRUE)
                        {
                            LesenDatenKlasse1();
                        }
                        else
                        {
                            LesenDatenKlasse2();
                        }
                    }
                    break;

                default:
                    EmpfTeleAuswertung.AbbruchCode = -102;
                    return EmpfTeleAuswertung.AbbruchCode;
            }
            RetVal = SendeEmpfange();
            MonitorAusgabe();
            if (RetVal < 0)
            {
                // Com-Port Timeout kann eigentlich niemals erreicht werden kann,
                // da sonst der TCP-Server Timeout schon frher erreicht wird
                CloseCom();
                throw new TimeoutException();
            }
            // ReadMessageBuf runs after every successful exchange, before the timeout check.
            Module1.ReadMessageBuf();
            ZeitHelp = Module1.clock();
            AktTime = ZeitHelp;
            if (Math.Abs(ZeitHelp - AnfTime) > ResponseDelay)
            {
                // -303 marks an elapsed window in the group reads.
                EmpfTeleAuswertung.AbbruchCode = -303;
                return EmpfTeleAuswertung.AbbruchCode;
            }
            StartKennung = EmpfangsTelegramm[0];
            switch (StartKennung)
            {
                case 16:
                case 104:
                case 229:
                    // Receive buffer berlauf erkennen
                    ErkenneSchutzEmpfBufUeberlauf();
                    EmpfTele = EmpfangsTelegramm;
                    // Login Message?
                    if (EmpfTele[0] == 104)
                    {
                        if (EmpfTele[3] == 104)
                        {
                            if (ErkenneNormFcbMeldung() == TRUE)
                            {
                                // A NormFcb message during the group read aborts with -100 instead
                                // of resending.
                                EmpfTeleAuswertung.AbbruchCode = -100;
                                return EmpfTeleAuswertung.AbbruchCode;
                            }
                            else if (ErkenneZurueckweisung() == TRUE)
                            {
                                PruefeZurueckweisung();
                                if (IsLoginRequired() != 0)
                                {
                                    result = Authenticate(false);
                                    if (result == AuthenticationResult.Success)
                                    {
                                        *EmpfTeleListeIndex = saveEmpfTeleListeIndex;
                                        // reissue command
                                        return VdewGaLesen(EmpfTeleListe, EmpfTlgAnzahl, EmpfTeleListeIndex);
                                    }
                                    else if (result == AuthenticationResult.Cancelled)
                                    {
                                        EmpfTeleAuswertung.AbbruchCode = CANCELRETURNTRANSFER;
                                    }
                                    else
                                    {
                                        EmpfTeleAuswertung.AbbruchCode = 800;               // authentication required
                                    }
                                    return EmpfTeleAuswertung.AbbruchCode;
                                }
                                else if (IsInsufficientRight() != 0)
                                {
                                    result = Authenticate(true);
                                    if (result == AuthenticationResult.Success)
                                    {
                                        *EmpfTeleListeIndex = saveEmpfTeleListeIndex;
                                        // reissue command
                                        return VdewGaLesen(EmpfTeleListe, EmpfTlgAnzahl, EmpfTeleListeIndex);
                                    }
                                    else if (result == AuthenticationResult.Cancelled)
                                    {
                                        EmpfTeleAuswertung.AbbruchCode = CANCELRETURNTRANSFER;
                                    }
                                    else
                                    {
                                        EmpfTeleAuswertung.AbbruchCode = 801;       // authenticated but unauthorised
                                    }
                                    return EmpfTeleAuswertung.AbbruchCode;
                                }
                                else
                                {
                                    EmpfTeleAuswertung.AbbruchCode = CANCELRETURNTRANSFER;
                                    return EmpfTeleAuswertung.AbbruchCode;
                                }
                            }
                            else if (ErkenneUeberwachung() == TRUE)
                            {
                                PruefeUeberwachung();
                                return EmpfTeleAuswertung.AbbruchCode;
                            }
                            // Vdew Geraetegruppen Info Blockmeldung
                            else
                            {
                                if (ErkenneVdewGaMeld() == TRUE)
                                {
                                    PruefeVdewGaMeld();
                                    AnfTime = Module1.clock();
                                    // *EmpfTeleListeIndex counts the stored telegrams and is also
                                    // the destination offset. Reaching EmpfTlgAnzahl, or a
                                    // telegram that doesn't fit, returns -130 with the count of
                                    // telegrams stored so far left in place.
                                    EmpfTelegIndex = *EmpfTeleListeIndex;
                                    if (EmpfTelegIndex >= EmpfTlgAnzahl ||
                                        !TelegrammPasstInPuffer(EmpfangsTelegramm, EmpfTeleListe, EmpfTelegIndex))
                                    {
                                        EmpfTeleAuswertung.AbbruchCode = -130;
                                        return EmpfTeleAuswertung.AbbruchCode;
                                    }
                                    EmpfTele = EmpfangsTelegramm;
                                    Buffer.BlockCopy(EmpfTele, 0,
                                        EmpfTeleListe, EmpfTelegIndex, EmpfTele[1] + 6);
                                    *EmpfTeleListeIndex = *EmpfTeleListeIndex + 1;
                                }
                                // The end telegram is stored like a data telegram before
                                // returning, so a completed call leaves at least one entry.
                                if (ErkenneVdewGaEndeMeld() == TRUE)
                                {
                                    PruefeVdewGaEndeMeld();
                                    AnfTime = Module1.clock();
                                    EmpfTelegIndex = *EmpfTeleListeIndex;
                                    if (EmpfTelegIndex >= EmpfTlgAnzahl ||
                                        !TelegrammPasstInPuffer(EmpfangsTelegramm, EmpfTeleListe, EmpfTelegIndex))
                                    {
                                        EmpfTeleAuswertung.AbbruchCode = -130;
                                        return EmpfTeleAuswertung.AbbruchCode;
                                    }

                                    EmpfTele = EmpfangsTelegramm;
                                    Buffer.BlockCopy(EmpfTele, 0,
                                        EmpfTeleListe, EmpfTelegIndex, EmpfTele[1] + 6);
                                    *EmpfTeleListeIndex = *EmpfTeleListeIndex + 1;
                                    return EmpfTeleAuswertung.AbbruchCode;
                                }
                            }
                        }
                    }
                    // Other valid telegrams, such as a data telegram not yet followed by the end,
                    // lead to the next poll.
                    break;

                default:
                    EmpfTeleAuswertung.AbbruchCode = -117;
                    return EmpfTeleAuswertung.AbbruchCode;
            }
        }
    }

    /// <summary>
    /// Same flow as VdewGaLesen, for the proprietary group read. State 8 sends
    /// BefProprietaryGaRead; telegrams recognised by ErkenneProprietaryGaMeld are appended, and the
    /// one recognised by ErkenneProprietaryGaEndeMeld is appended and ends the call. It resets the
    /// caller's index to 0 and returns -130 when the list is full, -303 when the window elapses and
    /// -100 on a NormFcb message.
    /// </summary>
    public unsafe int ProprietaryGaLesen(byte[] EmpfTlgListePtr, int EmpfTlgAnzahl, int* EmpfTeleListeIndex)
    {
        byte[] EmpfTeleListe;
        byte[] EmpfTele;
        int ZeitHelp, EmpfTelegIndex;
        byte StartKennung;
        int RetVal;
        sbyte OpState = 1;
        AuthenticationResult result;
        int saveEmpfTeleListeIndex = *EmpfTeleListeIndex;
        EmpfTeleListe = EmpfTlgListePtr;
        if (IKommPtr == null)
        {
            return -121;
        }
        OpState = 8;
        *EmpfTeleListeIndex = 0;
        while (true)
        {
            switch (OpState)
            {
                case (sbyte)0:
                    if (ErkenneDatenKlasse1() == TRUE)
                    {
                        LesenDatenKlasse1();
                    }
                    else
                    {
                        LesenDatenKlasse2();
                    }
                    break;

                case (sbyte)8:
                    if (SchutzEmpfPufferVoll == 0)
                    {
                        BefProprietaryGaRead();
                        OpState = 0;
                        AnfTime = Module1.clock();
                    }
                    else
                    {
                        if (ErkenneDatenKlasse1() == TRUE)
                        {
                            LesenDatenKlasse1();
                        }
                        else
                        {
                            LesenDatenKlasse2();
                        }
                    }
                    break;

                default:
                    EmpfTeleAuswertung.AbbruchCode = -102;
                    return EmpfTeleAuswertung.AbbruchCode;
            }
            RetVal = SendeEmpfange();
            MonitorAusgabe();
            if (RetVal < 0)
            {
                // Com-Port Timeout kann eigentlich niemals erreicht werden kann,
                // da sonst der TCP-Server Timeout schon frher erreicht wird
                CloseCom();
                throw new TimeoutException();
            }
            Module1.ReadMessageBuf();
            ZeitHelp = Module1.clock();
            AktTime = ZeitHelp;
            if (Math.Abs(ZeitHelp - AnfTime) > ResponseDelay)
            {
                EmpfTeleAuswertung.AbbruchCode = -303;
                return EmpfTeleAuswertung.AbbruchCode;
            }
            StartKennung = EmpfangsTelegramm[0];
            switch (StartKennung)
            {
                case 16:
                case 104:
                case 229:
                    // Receive buffer berlauf erkennen
                    ErkenneSchutzEmpfBufUeberlauf();
                    EmpfTele = EmpfangsTelegramm;
                    // Login Message?
                    if (EmpfTele[0] == 104)
                    {
                        if (EmpfTele[3] == 104)
                        {
                            if (ErkenneNormFcbMeldung() == TRUE)
                            {
                                EmpfTeleAuswertung.AbbruchCode = -100;
                                return EmpfTeleAuswertung.AbbruchCode;
                            }
                            else if (ErkenneZurueckweisung() == TRUE)
                            {
                                PruefeZurueckweisung();
                                if (IsLoginRequired() != 0)
                                {
                                    result = Authenticate(false);
                                    if (result == AuthenticationResult.Success)
                                    {
                                        *EmpfTeleListeIndex = saveEmpfTeleListeIndex;
                                        // reissue command
                                        return ProprietaryGaLesen(EmpfTeleListe, EmpfTlgAnzahl, EmpfTeleListeIndex);
                                    }
                                    else if (result == AuthenticationResult.Cancelled)
                                    {
                                        EmpfTeleAuswertung.AbbruchCode = CANCELRETURNTRANSFER;
                                    }
                                    else
                                    {
                                        EmpfTeleAuswertung.AbbruchCode = 800;               // authentication required
                                    }
                                    return EmpfTeleAuswertung.AbbruchCode;
                                }
                                else if (IsInsufficientRight() != 0)
                                {
                                    result = Authenticate(true);
                                    if (result == AuthenticationResult.Success)
                                    {
                                        *EmpfTeleListeIndex = saveEmpfTeleListeIndex;
                                        // reissue command
                                        return ProprietaryGaLesen(EmpfTeleListe, EmpfTlgAnzahl, EmpfTeleListeIndex);
                                    }
                                    else if (result == AuthenticationResult.Cancelled)
                                    {
                                        EmpfTeleAuswertung.AbbruchCode = CANCELRETURNTRANSFER;
                                    }
                                    else
                                    {
                                        EmpfTeleAuswertung.AbbruchCode = 801;       // authenticated but unauthorised
                                    }
                                    return EmpfTeleAuswertung.AbbruchCode;
                                }
                                else
                                {
                                    EmpfTeleAuswertung.AbbruchCode = CANCELRETURNTRANSFER;
                                    return EmpfTeleAuswertung.AbbruchCode;
                                }
                            }
                            else if (ErkenneUeberwachung() == TRUE)
                            {
                                PruefeUeberwachung();
                                return EmpfTeleAuswertung.AbbruchCode;
                            }
                            // Proprietary Geraetegruppen Info Blockmeldung
                            else
                            {
                                if (ErkenneProprietaryGaMeld() == TRUE)
                                {
                                    PruefeProprietaryGaMeld();
                                    AnfTime = Module1.clock();
                                    // As in VdewGaLesen, the count before incrementing also serves
                                    // as the byte offset of the copy.
                                    EmpfTelegIndex = *EmpfTeleListeIndex;
                                    if (EmpfTelegIndex >= EmpfTlgAnzahl ||
                                        !TelegrammPasstInPuffer(EmpfangsTelegramm, EmpfTeleListe, EmpfTelegIndex))
                                    {
                                        EmpfTeleAuswertung.AbbruchCode = -130;
                                        return EmpfTeleAuswertung.AbbruchCode;
                                    }
                                    EmpfTele = EmpfangsTelegramm;
                                    Buffer.BlockCopy(EmpfTele, 0,
                                        EmpfTeleListe, EmpfTelegIndex, EmpfTele[1] + 6);
                                    *EmpfTeleListeIndex = *EmpfTeleListeIndex + 1;
                                }
                                if (ErkenneProprietaryGaEndeMeld() == TRUE)
                                {
                                    PruefeProprietaryGaEndeMeld();
                                    AnfTime = Module1.clock();
                                    EmpfTelegIndex = *EmpfTeleListeIndex;
                                    if (EmpfTelegIndex >= EmpfTlgAnzahl ||
                                        !TelegrammPasstInPuffer(EmpfangsTelegramm, EmpfTeleListe, EmpfTelegIndex))
                                    {
                                        EmpfTeleAuswertung.AbbruchCode = -130;
                                        return EmpfTeleAuswertung.AbbruchCode;
                                    }
                                    else
                                    {
                                        EmpfTele = EmpfangsTelegramm;
                                        Buffer.BlockCopy(EmpfTele, 0,
                                            EmpfTeleListe, EmpfTelegIndex, EmpfTele[1] + 6);
                                        *EmpfTeleListeIndex = *EmpfTeleListeIndex + 1;
                                        return EmpfTeleAuswertung.AbbruchCode;
                                    }
                                }
                            }
                        }
                    }
                    break;

                default:
                    EmpfTeleAuswertung.AbbruchCode = -117;
                    return EmpfTeleAuswertung.AbbruchCode;
            }
        }
    }


    /// <summary>
    /// Delegates to EEPromBytesLesen with the fixed arguments 0 and 256.
    /// </summary>
    unsafe public int EEPromLesen(int SteckplatzNummer, sbyte* SteckplatzText)
    {
        return EEPromBytesLesen(SteckplatzNummer, SteckplatzText, 0, 256);
    }
}
