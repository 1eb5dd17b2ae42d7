/*
 * Static entry points that set up a device link and then run one operation on it: reading MCL file
 * info, uploading or downloading a settings file, switching configuration banks, logging off,
 * identifying the device or reading single numeric cells. Each configureAnd* method first calls a
 * ConfigureComms overload for the chosen transport: a serial port, a native tunnel pointer, or an
 * IP address with bay address and TCP port. LogOff, DoSwitchbankOperation and configureAndIdentify
 * then work through the static KommProcPtr, so concurrent calls share that one object. Login
 * callbacks are not kept here; the set*Handler methods store them in LoginHelper's static fields.
 */
using System;
using System.Runtime.InteropServices;
using System.ComponentModel;
using System.Threading;
using System.IO.Ports;

using System.Runtime.CompilerServices;

namespace TeldiagKlassen
{
    public partial class P30MCLKlass
    {
        /// <summary>
        /// Returned as-is by getLastMCLVersion; the methods here only read it.
        /// </summary>
        private static string m_strMCLVersion = "3";
        /// <summary>
        /// Integer counterpart returned by getLastIntMCLVersion; the methods here only read it.
        /// </summary>
        private static int m_iMCLVersion = 2097152;
        private static int m_lMaxSettingsFileLength = 0;

        /// <summary>
        /// These link objects are static and shared by every call on the class. KommProcPtr starts
        /// null, so using it before it is assigned throws a NullReferenceException.
        /// </summary>
        private static ComDeviceDataType ComDeviceDataPtr = null;
        private static KommProzedurType KommProcPtr = null;
        private static SpeicherDumpDlg DumpProcPtr;

        /// <summary>
        /// These are high/low address pairs of the cells read by
        /// configureAndReadIfIECFunctionGroupIsEnabled (56/59),
        /// configureAndReadIfGeneralEnableUserIsEnabled (104/0) and configureAndGetDeviceMode
        /// (104/79). They are public and not readonly, so an outside assignment changes which cell
        /// those methods read.
        /// </summary>
        public static int MPA_HIGH_DM_IEC_FUNCTION_GROUP = 56;
        public static int MPA_LOW_DM_IEC_FUNCTION_GROUP = 59;
        public static int MPA_HIGH_DM_IEC_GENERAL_ENABLE_USER = 104;
        public static int MPA_LOW_DM_IEC_GENERAL_ENABLE_USER = 0;

        public static int MPA_HIGH_DM_IEC_PROTOCOL_VARIANT = 104;
        public static int MPA_LOW_DM_IEC_PROTOCOL_VARIANT = 79;

        /// <summary>
        /// These are the values the two configureAndReadIf* methods compare the read cell against;
        /// both are 2, and only an exact match yields 1.
        /// </summary>
        public static int WITH_OPTION_IEC_FUNCTION_GROUP = 2;
        public static int YES_OPTION = 2;

        /// <summary>
        /// Writes to cell 104/43 and maps the reply to a SwitchBankResultEnum. A valid answer on
        /// Ethernet returns Done at once. On other links it waits, reads cell 105/180 back, and
        /// returns Done or ReadBackFailed. Login replies map to LoginRequired,
        /// LoginFailedNotAllowed or LoginOptional, depending on whether KommProcPtr has a login
        /// handler. Any other reply gives WrongParameterization.
        /// </summary>
        private static SwitchBankResultEnum DoSwitchbankOperation()
        {
            int iResult; 
            // Variante die beim ILS-P30 verwendet werden muss          
            TelegrammPruefType TelPruefTmp = null, TmpTeleAusw = null;
            int iValue;

            try
            {
                // The return value is compared only with GueltigeAntwort here; every other value
                // goes to the else branch, where the login codes are sorted out.
                iResult = KommProcPtr.AdresseSchreiben(104, 43, 2, 41);
                if (iResult == (int)KommProzedurType.NegativeMeldungEnum.GueltigeAntwort)
                {
                    // kein zwangsweiser Logoff bei Ethernet durchführen!
                    // Anbindung an Ethernet funktioniert nicht mehr, obwohl sie manuell in HyperTerminal funktioniert
                    if (KommProcPtr.GetConnectionType() == TeldiagKlassen.ConnectionTypeEnum.ConnTypeEthernet)
                    {
                        return SwitchBankResultEnum.Done;
                    }
                    else
                    {
                        TmpTeleAusw = new TelegrammPruefType();
                        TmpTeleAusw = KommProcPtr.GetEmpfTeleAuswertung();
                        iValue = TmpTeleAusw.Wert;

                        // Blocks the calling thread for four timeout periods before the read-back.
                        // With m_iTimeout at 250 the pause is 1000 ms, so the wait grows directly
                        // with the configured timeout.
                        System.Threading.Thread.Sleep(4 * KommProcPtr.m_iTimeout);

                        iResult = KommProcPtr.AdresseLesen(105, 180, 41);
                        // Only the sign of the read result is checked: any positive value counts
                        // as success, and zero or a negative code gives ReadBackFailed.
                        if (iResult > 0)
                        {
                            TelPruefTmp = new TelegrammPruefType();
                            TelPruefTmp = KommProcPtr.GetEmpfTeleAuswertung();
                            iValue = TelPruefTmp.Wert;
                            iValue = (int)SwitchBankResultEnum.Done;
                            return SwitchBankResultEnum.Done;
                        }
                        else
                        {
                            return SwitchBankResultEnum.ReadBackFailed;
                        }
                    }
                }
                else
                {
                    // Without a login handler on KommProcPtr the result is LoginRequired, and with
                    // one it is LoginOptional. The not-granted case below follows the same split,
                    // with LoginFailedNotAllowed in place of LoginRequired.
                    if (iResult == KommProzedurType.UserLoginRequested)
                    {
                        if (KommProcPtr.LoginUserHandler == null)
                            return SwitchBankResultEnum.LoginRequired;

                        return SwitchBankResultEnum.LoginOptional;
                    }
                    if (iResult == KommProzedurType.UserLoginNotGranted)
                    {
                        if (KommProcPtr.LoginUserHandler == null)
                            return SwitchBankResultEnum.LoginFailedNotAllowed;

                        return SwitchBankResultEnum.LoginOptional;
                    }
                    return SwitchBankResultEnum.WrongParameterization;
                }
            }
            catch (Exception ex)
            {
                // The exception text goes to the debug output, and "throw;" rethrows the same
                // exception with its original stack trace, so callers still see the failure.
                System.Diagnostics.Debug.WriteLine(string.Format("Exception occured in TeldiagKlassen::P30MCLKlass::DoSwitchbankOperation(): {0}", ex.ToString()));
                throw;
            }
        }

        /// <summary>
        /// Opens the interface, writes cell 180/32 and closes the link again. A failed open, or a
        /// reply other than GueltigeAntwort, becomes an exception.
        /// </summary>
        private static void LogOff(BackgroundWorker worker, DoWorkEventArgs e)
        {
            int iResult;

            try
            {
                // Connect to device
                iResult = KommProcPtr.SchnittstelleOefnen();
                if (iResult != 0)
                {
                    // This throw lands in the catch below, which closes the link before
                    // rethrowing, so CloseCom runs on success and on every failure path.
                    throw (new Exception("Cannot connect to the device!"));
                }

                iResult = KommProcPtr.AdresseSchreiben(180, 32, 2, 41);
                if (iResult != (int)KommProzedurType.NegativeMeldungEnum.GueltigeAntwort)
                {
                    throw (new Exception("Cannot log off"));
                }

                // Reached only after a valid reply; the catch closes the link on the other paths.
                KommProcPtr.CloseCom();                
            }
            catch (Exception ex)
            {
                System.Diagnostics.Debug.WriteLine(string.Format("Exception occured in TeldiagKlassen::P30MCLKlass::DoSwitchbankOperation(): {0}", ex.ToString()));
                KommProcPtr.CloseCom();
                throw;
            }
        }

        /// <summary>
        /// Sets up the serial link and returns the raw value at AdrHi/AdrLo; Convert.ToInt32 on an
        /// int returns the same value.
        /// </summary>
        private static int configureAndReadNumericCell(string ComPort, int DeviceAddress,
            int Timeout, int BaudRate, Parity Parity, int AdrHi, int AdrLo)
        {
            ConfigureComms(ComPort, DeviceAddress, Timeout, BaudRate, Parity);
            return ReadNumericCell(Convert.ToInt32(AdrHi), Convert.ToInt32(AdrLo));
        }
        /// <summary>
        /// Both getters return the static version fields unchanged and touch no device.
        /// </summary>
        public static string getLastMCLVersion()
        {
            return m_strMCLVersion;
        }
        public static int getLastIntMCLVersion()
        {
            return m_iMCLVersion;
        }
        /// <summary>
        /// The active and inactive variants differ only in the bank they pass: sdMCLSetBankActive
        /// for the active set, sdMCLSetAlternative for the inactive one.
        /// </summary>
        public static string[] configureAndGetActiveMCLFileInfo(BackgroundWorker worker, DoWorkEventArgs e,
    string ComPort, int DeviceAddress, int Timeout, int BaudRate, Parity Parity)
        {
            return configureAndGetMCLFileInfo(TeldiagKlassen.TenBankType.sdMCLSetBankActive, worker, e, ComPort, DeviceAddress, Timeout, BaudRate, Parity);
        }

        /// <summary>
        /// The Ethernet overloads choose the link by their arguments: a native tunnel handle, or an
        /// IP address with bay address and TCP port.
        /// </summary>
        public static string[] configureAndGetActiveMCLFileInfoViaEthernet(BackgroundWorker worker, DoWorkEventArgs e,
            nint tunnelHandle,
               int DeviceAddress, int Timeout)
        {
            return configureAndGetMCLFileInfoViaEthernet(TeldiagKlassen.TenBankType.sdMCLSetBankActive, worker, e, tunnelHandle, DeviceAddress, Timeout);
        }
        public static string[] configureAndGetActiveMCLFileInfoViaEthernet(BackgroundWorker worker, DoWorkEventArgs e,
            String IpAddress,
               int DeviceAddress, int Timeout, int BayAddres, int TcpPort)
        {
            return configureAndGetMCLFileInfoViaEthernet(TeldiagKlassen.TenBankType.sdMCLSetBankActive, worker, e, IpAddress, DeviceAddress, Timeout, BayAddres, TcpPort);
        }

        public static string[] configureAndGetInactiveMCLFileInfo(BackgroundWorker worker, DoWorkEventArgs e,
            string ComPort, int DeviceAddress, int Timeout, int BaudRate, Parity Parity)
        {
            return configureAndGetMCLFileInfo(TeldiagKlassen.TenBankType.sdMCLSetAlternative, worker, e, ComPort, DeviceAddress, Timeout, BaudRate, Parity);
        }

        public static string[] configureAndGetInactiveMCLFileInfoViaEthernet(BackgroundWorker worker, DoWorkEventArgs e,
            nint tunnelHandle,
               int DeviceAddress, int Timeout)
        {
            return configureAndGetMCLFileInfoViaEthernet(TeldiagKlassen.TenBankType.sdMCLSetAlternative, worker, e, tunnelHandle, DeviceAddress, Timeout);
        }
        public static string[] configureAndGetInactiveMCLFileInfoViaEthernet(BackgroundWorker worker, DoWorkEventArgs e,
            String IpAddress,
               int DeviceAddress, int Timeout, int BayAddress, int TcpPort)
        {
            return configureAndGetMCLFileInfoViaEthernet(TeldiagKlassen.TenBankType.sdMCLSetAlternative, worker, e, IpAddress, DeviceAddress, Timeout, BayAddress, TcpPort);
        }

        /// <summary>
        /// Sets up the serial link, then runs UploadFromRelay for the active bank with Filename;
        /// the two overloads below do the same over a tunnel handle or an IP address.
        /// </summary>
        public static void configureAndUploadActiveMCL(BackgroundWorker worker, DoWorkEventArgs e,
            string Filename,
            string ComPort, int DeviceAddress, int Timeout,
            int BaudRate, Parity Parity)
        {
            ConfigureComms(ComPort, DeviceAddress, Timeout, BaudRate, Parity);
            UploadFromRelay(worker, e, TeldiagKlassen.TenBankType.sdMCLSetBankActive, Filename);
        }
        /// <summary>
        /// unsafe is required because IntPtr.ToPointer yields a void*, which is what the
        /// pointer-taking ConfigureComms overload receives.
        /// </summary>
        public unsafe static void configureAndUploadActiveMCLViaEthernet(BackgroundWorker worker, DoWorkEventArgs e,
            string Filename,
            IntPtr tunnelHandle, int DeviceAddress, int Timeout)
        {
            ConfigureComms(tunnelHandle.ToPointer(), DeviceAddress, Timeout);
            UploadFromRelay(worker, e, TeldiagKlassen.TenBankType.sdMCLSetBankActive, Filename);
        }
        public static void configureAndUploadActiveMCLViaEthernet(BackgroundWorker worker, DoWorkEventArgs e,
            string Filename,
            string IpAddress, int DeviceAddress, int Timeout, int BayAddress, int TcpPort)
        {
            ConfigureComms(IpAddress, DeviceAddress, Timeout, BayAddress, TcpPort);
            UploadFromRelay(worker, e, TeldiagKlassen.TenBankType.sdMCLSetBankActive, Filename);
        }

        /// <summary>
        /// Same steps as configureAndUploadActiveMCL, but it passes sdMCLSetAlternative, so the
        /// inactive bank is used.
        /// </summary>
        public static void configureAndUploadInactiveMCL(BackgroundWorker worker, DoWorkEventArgs e,
            string Filename,
            string ComPort, int DeviceAddress, int Timeout,
            int BaudRate, Parity Parity)
        {
            ConfigureComms(ComPort, DeviceAddress, Timeout, BaudRate, Parity);
            UploadFromRelay(worker, e, TeldiagKlassen.TenBankType.sdMCLSetAlternative, Filename);
        }
        public static unsafe void configureAndUploadInactiveMCLViaEthernet(BackgroundWorker worker, DoWorkEventArgs e,
            string Filename,
           IntPtr tunnelHandle, int DeviceAddress, int Timeout)
        {
            ConfigureComms(tunnelHandle.ToPointer(), DeviceAddress, Timeout);
            UploadFromRelay(worker, e, TeldiagKlassen.TenBankType.sdMCLSetAlternative, Filename);
        }
        public static void configureAndUploadInactiveMCLViaEthernet(BackgroundWorker worker, DoWorkEventArgs e,
            string Filename,
            string IpAddress, int DeviceAddress, int Timeout, int BayAddress, int TcpPort)
        {
            ConfigureComms(IpAddress, DeviceAddress, Timeout, BayAddress, TcpPort);
            UploadFromRelay(worker, e, TeldiagKlassen.TenBankType.sdMCLSetAlternative, Filename);
        }

        /// <summary>
        /// Link setup followed by LogOff, which opens and closes the interface itself.
        /// </summary>
        public static void configureAndLogOff(BackgroundWorker worker, DoWorkEventArgs e,
            string ComPort, int DeviceAddress, int Timeout,
            int BaudRate, Parity Parity)
        {
            ConfigureComms(ComPort, DeviceAddress, Timeout, BaudRate, Parity);
            LogOff(worker, e);
        }
        public unsafe static void configureAndLogOffViaEthernet(BackgroundWorker worker, DoWorkEventArgs e,
           IntPtr tunnelHandle, int DeviceAddress, int Timeout)
        {
            ConfigureComms(tunnelHandle.ToPointer(), DeviceAddress, Timeout);
            LogOff(worker, e);
        }
        public static void configureAndLogOffViaEthernet(BackgroundWorker worker, DoWorkEventArgs e,
            string IpAddress, int DeviceAddress, int Timeout, int BayAddress, int TcpPort)
        {
            ConfigureComms(IpAddress, DeviceAddress, Timeout, BayAddress, TcpPort);
            LogOff(worker, e);
        }

        /// <summary>
        /// Link setup followed by SwitchConfigBanks; the three overloads differ only in the
        /// ConfigureComms overload they call.
        /// </summary>
        public static void configureAndSwitch(BackgroundWorker worker, DoWorkEventArgs e,
            string ComPort, int DeviceAddress, int Timeout,
            int BaudRate, Parity Parity)
        {
            ConfigureComms(ComPort, DeviceAddress, Timeout, BaudRate, Parity);
            SwitchConfigBanks(worker, e);
        }
        public unsafe static void configureAndSwitchViaEthernet(BackgroundWorker worker, DoWorkEventArgs e,
           IntPtr tunnelHandle, int DeviceAddress, int Timeout)
        {
            ConfigureComms(tunnelHandle.ToPointer(), DeviceAddress, Timeout);
            SwitchConfigBanks(worker, e);
        }
        public static void configureAndSwitchViaEthernet(BackgroundWorker worker, DoWorkEventArgs e,
            string IpAddress, int DeviceAddress, int Timeout, int BayAddress, int TcpPort)
        {
            ConfigureComms(IpAddress, DeviceAddress, Timeout, BayAddress, TcpPort);
            SwitchConfigBanks(worker, e);
        }

        /// <summary>
        /// Makes the same two calls as configureAndUploadActiveMCL, so it also targets the active
        /// bank.
        /// </summary>
        public static void configureAndUpload(BackgroundWorker worker, DoWorkEventArgs e,
            string Filename,
            string ComPort, int DeviceAddress, int Timeout,
            int BaudRate, Parity Parity)
        {
            ConfigureComms(ComPort, DeviceAddress, Timeout, BaudRate, Parity);
            UploadFromRelay(worker, e, TeldiagKlassen.TenBankType.sdMCLSetBankActive, Filename);
        }

        /// <summary>
        /// Unlike the upload methods, DownloadToRelay is given no bank argument.
        /// </summary>
        public static void configureAndDownload(BackgroundWorker worker, DoWorkEventArgs e,
            string Filename, string ComPort, int DeviceAddress, int Timeout,
            int BaudRate, Parity Parity)
        {
            ConfigureComms(ComPort, DeviceAddress, Timeout, BaudRate, Parity);
            DownloadToRelay(worker, e, Filename);
        }
        public unsafe static void configureAndDownloadViaEthernet(BackgroundWorker worker, DoWorkEventArgs e,
            string Filename, IntPtr tunnelHandle,
            int DeviceAddress, int Timeout)
        {
            ConfigureComms(tunnelHandle.ToPointer(), DeviceAddress, Timeout);
            DownloadToRelay(worker, e, Filename);
        }
        public static void configureAndDownloadViaEthernet(BackgroundWorker worker, DoWorkEventArgs e,
            string Filename,
            string IpAddress,
            int DeviceAddress, int Timeout, int BayAddress, int TcpPort)
        {
            ConfigureComms(IpAddress, DeviceAddress, Timeout, BayAddress, TcpPort);
            DownloadToRelay(worker, e, Filename);
        }

        /// <summary>
        /// Opens the link, builds an identifier from the device name and dmod version reported by
        /// KommProcPtr, and closes the link. The prefix is P, or C when the name is exactly "434";
        /// for name 434 and version V1 the result is "C434-V1".
        /// </summary>
        public static string configureAndIdentify(BackgroundWorker worker, DoWorkEventArgs e,
            string ComPort, int DeviceAddress, int Timeout,
            int BaudRate, Parity Parity)
        {
            SchutzgeraetType tmpDev = new SchutzgeraetType();
            string retval = null;

            ConfigureComms(ComPort, DeviceAddress, Timeout, BaudRate, Parity);

            try
            {
                // On a failed open the link is closed before the throw. The exception reaches the
                // caller after the finally block disposes tmpDev.
                if (KommProcPtr.SchnittstelleOefnen() != 0)
                {
                    KommProcPtr.CloseCom();
                    throw (new Exception("Cannot connect to the device!"));
                }

                string prefix = "P";

                if (KommProcPtr.deviceName.Equals("434"))
                {
                    prefix = "C";
                }

                retval = prefix + KommProcPtr.deviceName + "-" + KommProcPtr.dmodVersion;
                KommProcPtr.CloseCom();
            }
            finally
            {
                // Runs on every path out of the try, including the throw above.
                tmpDev.Dispose();
            }

            // Reached only when the try block finishes without throwing.
            return retval;
        }

        /// <summary>
        /// Member values equal the baud rates themselves, so (int)BaudrateEnum.BR_9600 is 9600.
        /// </summary>
        public enum BaudrateEnum
        {
            BR_300 = 300,
            BR_600 = 600,
            BR_1200 = 1200,
            BR_2400 = 2400,
            BR_4800 = 4800,
            BR_9600 = 9600,
            BR_19200 = 19200,
            BR_38400 = 38400,
            BR_57600 = 57600,
            BR_115200 = 115200
        }
        // ---------------------------------------------------------
        // not sure where to put it, it is the cleanest way i found
        public static int configureAndReadIfIECFunctionGroupIsEnabled(BackgroundWorker worker, DoWorkEventArgs e,
            string ComPort, int DeviceAddress, int Timeout,
            int BaudRate, Parity Parity)
        {
            ConfigureComms(ComPort, DeviceAddress, Timeout, BaudRate, Parity);
            // Cell 56/59 must hold exactly 2 for a result of 1; every other value, whatever it
            // means, collapses to 0.
            return (ReadNumericCell(Convert.ToInt32(MPA_HIGH_DM_IEC_FUNCTION_GROUP),
                                    Convert.ToInt32(MPA_LOW_DM_IEC_FUNCTION_GROUP))
                    == WITH_OPTION_IEC_FUNCTION_GROUP) ? 1 : 0; // 1 with option IEC 103 / 0 without it
        }

        public static int configureAndReadIfGeneralEnableUserIsEnabled(BackgroundWorker worker, DoWorkEventArgs e,
            string ComPort, int DeviceAddress, int Timeout,
            int BaudRate, Parity Parity)
        {
            ConfigureComms(ComPort, DeviceAddress, Timeout, BaudRate, Parity);
            // Same test on cell 104/0 against YES_OPTION: exactly 2 gives 1, anything else gives
            // 0.
            return (ReadNumericCell(Convert.ToInt32(MPA_HIGH_DM_IEC_GENERAL_ENABLE_USER),
                                    Convert.ToInt32(MPA_LOW_DM_IEC_GENERAL_ENABLE_USER))
                    == YES_OPTION) ? 1 : 0;
        }

        public static int configureAndGetDeviceMode(BackgroundWorker worker, DoWorkEventArgs e,
            string ComPort, int DeviceAddress, int Timeout,
            int BaudRate, Parity Parity)
        {
            ConfigureComms(ComPort, DeviceAddress, Timeout, BaudRate, Parity);
            // Returns the raw value of cell 104/79 without mapping it.
            return ReadNumericCell(Convert.ToInt32(MPA_HIGH_DM_IEC_PROTOCOL_VARIANT),
                                   Convert.ToInt32(MPA_LOW_DM_IEC_PROTOCOL_VARIANT));
        }

        // ---------------------------------------------------------

        public static void setLoginRequiredHandler(dLoginRequiredCS_delegate loginUserHandler)
        {
            // Each setter overwrites the matching LoginHelper field and replaces any earlier
            // handler. Passing null makes LoginHelper fall back to returning -1, or, for
            // cancellation, to doing nothing.
            LoginHelper.LoginUserHandler = loginUserHandler;
        }

        public static void setLoginConfirmationHandler(dLoginConfirmationCS_delegate loginAcceptedHandler)
        {
            LoginHelper.LoginAcceptedHandler = loginAcceptedHandler;
        }

        public static void setLoginCancelledHandler(dLoginCancelledCS_delegate loginCancelledHandler)
        {
            LoginHelper.LoginCancelledHandler = loginCancelledHandler;
        }

        /// <summary>
        /// These are the handler types the setters accept. LoginHelper's fields are declared with
        /// them, and LoginHelper.LoginRequest's parameter list mirrors dLoginRequiredCS_delegate.
        /// </summary>
        public delegate void dLoginCancelledCS_delegate();

        public delegate int dLoginConfirmationCS_delegate(string deviceType, string softwareVersion);

        /// <summary>
        /// username and password are passed by ref so a handler can hand the entered credentials
        /// back to LoginRequest's caller. The two bools are marshalled as single bytes
        /// (UnmanagedType.U1) when the delegate crosses a native boundary.
        /// </summary>
        public delegate int dLoginRequiredCS_delegate(string type, string softwareVersion, string fNumber, string[] availableUsernames,
            ref string username, int usernameMaxLength, ref string password, int passwordMaxLength,
            int errorCode, int errorArg, int authenticationMode, int failedLoginCnt, string lastSuccessfulLogin, string lastFailedLogin,
            [MarshalAs(UnmanagedType.U1)] bool configDisabled, [MarshalAs(UnmanagedType.U1)] bool defaultPasswordAllowed, int signatureKey);
    }
}
