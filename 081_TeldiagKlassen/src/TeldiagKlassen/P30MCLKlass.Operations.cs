using System;
using System.ComponentModel;
using System.IO;
using System.IO.Ports;

namespace TeldiagKlassen
{
    /// <summary>
    /// The rest of P30MCLKlass: the comms set-up behind every configureAnd... entry point and the
    /// operations they run (cell read, MCL upload and download, bank switch, file info).
    /// </summary>
    public partial class P30MCLKlass
    {
        /// <summary>
        /// Memory selector and offset of the MCL file of each bank.
        /// </summary>
        public static int MCL_SELECTOR_ACTIVE_BANK = 0;
        public static int MCL_SELECTOR_ALTERNATIVE_BANK = 1;
        public static int MCL_FILE_OFFSET = 0;

        /// <summary>
        /// Cells of the MCL file identifier (text) and version (tenths) of each bank.
        /// </summary>
        public static int MPA_HIGH_DM_MCL_FILE = 104;
        public static int MPA_LOW_DM_MCL_ACTIVE_ID = 64;
        public static int MPA_LOW_DM_MCL_ACTIVE_VERSION = 63;
        public static int MPA_LOW_DM_MCL_ALTERNATIVE_ID = 66;
        public static int MPA_LOW_DM_MCL_ALTERNATIVE_VERSION = 65;

        private const int TELEGRAM_LENGTH = 512;

        /// <summary>
        /// A new connection object for the serial port; nothing is opened yet.
        /// </summary>
        private static void ConfigureComms(string ComPort, int DeviceAddress, int Timeout, int BaudRate, Parity Parity)
        {
            ComDeviceDataPtr = new ComDeviceDataType();
            ComDeviceDataPtr.AusgabeComAktiv = ComPort;
            ComDeviceDataPtr.ComParity = Parity;
            ComDeviceDataPtr.StartGeraeteAdresse = DeviceAddress;
            ComDeviceDataPtr.EndGeraeteAdresse = DeviceAddress;
            ComDeviceDataPtr.SendeEmpfangsTimeout = Timeout;
            ComDeviceDataPtr.NormierTimeout = Timeout;

            NewConnection(Timeout);
            SerialPortSettings settings = new SerialPortSettings();
            settings.ComNr = ComPort;
            settings.deviceAddress = DeviceAddress;
            settings.baudrate = BaudRate;
            settings.parity = Parity;
            settings.dataBits = 8;
            settings.stopBits = StopBits.One;
            settings.timeout = Timeout;
            KommProcPtr.SetSerialSettings(settings);
        }

        /// <summary>
        /// A new connection object over a tunnel the caller keeps open.
        /// </summary>
        private unsafe static void ConfigureComms(void* tunnelHandle, int DeviceAddress, int Timeout)
        {
            NewConnection(Timeout);
            KommProcPtr.SetTunnel(tunnelHandle, DeviceAddress, Timeout);
        }

        /// <summary>
        /// A new connection object that opens its own tunnel to the address.
        /// </summary>
        private static void ConfigureComms(string IpAddress, int DeviceAddress, int Timeout, int BayAddress, int TcpPort)
        {
            NewConnection(Timeout);
            EthernetSettings settings = new EthernetSettings();
            settings.IpAddress = IpAddress;
            settings.DeviceAddress = DeviceAddress;
            settings.BayAddress = BayAddress;
            settings.Timeout = Timeout;
            settings.TcpPort = TcpPort;
            KommProcPtr.SetEthernetSettings(settings);
        }

        /// <summary>
        /// The login handlers registered through setLogin...Handler answer the device's login
        /// requests of this connection.
        /// </summary>
        private static void NewConnection(int Timeout)
        {
            KommProcPtr = new KommProzedurType(TELEGRAM_LENGTH, Timeout, Timeout, 0);
            if (LoginHelper.LoginUserHandler != null)
            {
                KommProcPtr.LoginUserHandler = LoginHelper.LoginRequest;
            }
            if (LoginHelper.LoginAcceptedHandler != null)
            {
                KommProcPtr.LoginAcceptedHandler = LoginHelper.LoginCofirmationRequest;
            }
            if (LoginHelper.LoginCancelledHandler != null)
            {
                KommProcPtr.LoginCancelledHandler = LoginHelper.LoginCancelled;
            }
        }

        /// <summary>
        /// Reads one numeric cell through the configured connection.
        /// </summary>
        private static int ReadNumericCell(int AdrHi, int AdrLo)
        {
            BlockTransferDlg dlg = new BlockTransferDlg(KommProcPtr);
            try
            {
                return dlg.MPRead(AdrHi, AdrLo);
            }
            finally
            {
                dlg.Dispose();
            }
        }

        private static void UploadFromRelay(BackgroundWorker worker, DoWorkEventArgs e, TenBankType bank, string Filename)
        {
            DumpProcPtr = new SpeicherDumpDlg(KommProcPtr, Convert.ToInt32(m_strMCLVersion));
            try
            {
                DumpProcPtr.SetSelOffsetByteAnz(bank == TenBankType.sdMCLSetBankActive ? MCL_SELECTOR_ACTIVE_BANK : MCL_SELECTOR_ALTERNATIVE_BANK,
                    (uint)MCL_FILE_OFFSET, 0);
                DumpProcPtr.SetMCLUploadFileName(Filename);
                int result = DumpProcPtr.MCLUpload(worker, e);
                if (result < 0)
                {
                    throw new InvalidOperationException("MCL upload failed (" + result + ")");
                }
            }
            finally
            {
                DumpProcPtr.Dispose();
                DumpProcPtr = null;
            }
        }

        /// <summary>
        /// Writes the MCL file into the alternative bank, one block-transfer telegram per 50 bytes,
        /// reporting the progress in percent.
        /// </summary>
        private unsafe static void DownloadToRelay(BackgroundWorker worker, DoWorkEventArgs e, string Filename)
        {
            byte[] datei = File.ReadAllBytes(Filename);
            m_lMaxSettingsFileLength = datei.Length;
            if (KommProcPtr.SchnittstelleOefnen() != 0)
            {
                KommProcPtr.CloseCom();
                throw new InvalidOperationException("Device not ready");
            }
            try
            {
                int geschrieben = 0;
                while (geschrieben < datei.Length)
                {
                    if (worker.CancellationPending)
                    {
                        e.Cancel = true;
                        throw new OperationCancelledException();
                    }
                    int anzahl = Math.Min(KommProzedurType.SPEICHER_BLOCK_BYTES, datei.Length - geschrieben);
                    DumpElementType[] block = new DumpElementType[1] { new DumpElementType() };
                    Buffer.BlockCopy(datei, geschrieben, block[0].Daten, 0, anzahl);
                    block[0].Anzahl = anzahl;
                    int index = 0;
                    int bytesGeschrieben = 0;
                    int result = KommProcPtr.BlockTransferSchreiben((uint)(MCL_FILE_OFFSET + geschrieben), (uint)MCL_SELECTOR_ALTERNATIVE_BANK,
                        (ushort)anzahl, block, 1, &index, &bytesGeschrieben);
                    if (result < 0 || bytesGeschrieben != anzahl)
                    {
                        throw new InvalidOperationException("MCL download failed (" + result + ")");
                    }
                    geschrieben += anzahl;
                    worker.ReportProgress((int)(100L * geschrieben / datei.Length));
                }
            }
            finally
            {
                KommProcPtr.CloseCom();
            }
        }

        /// <summary>
        /// Runs the bank switch on an opened connection and turns every result but Done into an
        /// exception.
        /// </summary>
        private static void SwitchConfigBanks(BackgroundWorker worker, DoWorkEventArgs e)
        {
            if (KommProcPtr.SchnittstelleOefnen() != 0)
            {
                KommProcPtr.CloseCom();
                throw new InvalidOperationException("Device not ready");
            }
            SwitchBankResultEnum result;
            try
            {
                result = DoSwitchbankOperation();
            }
            finally
            {
                KommProcPtr.CloseCom();
            }
            switch (result)
            {
                case SwitchBankResultEnum.Done:
                    return;
                case SwitchBankResultEnum.ReadBackFailed:
                    throw new TimeoutException("The device did not answer after the bank switch");
                case SwitchBankResultEnum.LoginRequired:
                case SwitchBankResultEnum.LoginFailedNotAllowed:
                    throw new LoginRequiredException("The bank switch needs a login with the right to switch banks");
                case SwitchBankResultEnum.LoginOptional:
                    throw new OperationCancelledException();
                default:
                    throw new InvalidOperationException("The device rejected the bank switch");
            }
        }

        /// <summary>
        /// Identifier and version of the bank's MCL file, e.g. { "MCL-0815", "12.3" }.
        /// </summary>
        private static string[] GetMCLFileInfo(TenBankType bank)
        {
            int idLo = (bank == TenBankType.sdMCLSetBankActive) ? MPA_LOW_DM_MCL_ACTIVE_ID : MPA_LOW_DM_MCL_ALTERNATIVE_ID;
            int versionLo = (bank == TenBankType.sdMCLSetBankActive) ? MPA_LOW_DM_MCL_ACTIVE_VERSION : MPA_LOW_DM_MCL_ALTERNATIVE_VERSION;
            BlockTransferDlg dlg = new BlockTransferDlg(KommProcPtr);
            try
            {
                string id = string.Empty;
                dlg.MPRead(MPA_HIGH_DM_MCL_FILE, idLo, ref id);
                string version = Convert.ToString(dlg.MPRead(MPA_HIGH_DM_MCL_FILE, versionLo));
                return new string[2] { id, version.Insert(version.Length - 1, ".") };
            }
            finally
            {
                KommProcPtr.CloseCom();
                dlg.Dispose();
            }
        }

        private static string[] configureAndGetMCLFileInfo(TenBankType bank, BackgroundWorker worker, DoWorkEventArgs e,
            string ComPort, int DeviceAddress, int Timeout, int BaudRate, Parity Parity)
        {
            ConfigureComms(ComPort, DeviceAddress, Timeout, BaudRate, Parity);
            return GetMCLFileInfo(bank);
        }

        private unsafe static string[] configureAndGetMCLFileInfoViaEthernet(TenBankType bank, BackgroundWorker worker, DoWorkEventArgs e,
            nint tunnelHandle, int DeviceAddress, int Timeout)
        {
            ConfigureComms((void*)tunnelHandle, DeviceAddress, Timeout);
            return GetMCLFileInfo(bank);
        }

        private static string[] configureAndGetMCLFileInfoViaEthernet(TenBankType bank, BackgroundWorker worker, DoWorkEventArgs e,
            string IpAddress, int DeviceAddress, int Timeout, int BayAddress, int TcpPort)
        {
            ConfigureComms(IpAddress, DeviceAddress, Timeout, BayAddress, TcpPort);
            return GetMCLFileInfo(bank);
        }

        /// <summary>
        /// Version of the active MCL file as the device reports it, e.g. "12.3".
        /// </summary>
        private static string ExtractVersion()
        {
            BlockTransferDlg dlg = new BlockTransferDlg(KommProcPtr);
            try
            {
                return dlg.GetMCLFileVersionInfo();
            }
            finally
            {
                dlg.Dispose();
            }
        }

        public static string ConfigureAndExtractVersion(string ComPort, int DeviceAddress, int Timeout, int BaudRate, Parity Parity)
        {
            ConfigureComms(ComPort, DeviceAddress, Timeout, BaudRate, Parity);
            return ExtractVersion();
        }

        public unsafe static string ConfigureAndExtractVersionViaEthernet(IntPtr tunnelHandle, int DeviceAddress, int Timeout)
        {
            ConfigureComms(tunnelHandle.ToPointer(), DeviceAddress, Timeout);
            return ExtractVersion();
        }

        public static string ConfigureAndExtractVersionViaEthernet(string IpAddress, int DeviceAddress, int Timeout, int BayAddress, int TcpPort)
        {
            ConfigureComms(IpAddress, DeviceAddress, Timeout, BayAddress, TcpPort);
            return ExtractVersion();
        }
    }
}
