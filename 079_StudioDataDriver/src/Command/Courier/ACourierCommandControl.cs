/*
 * Runs a Courier device session through the native ACourierFileDll library, on top of
 * DataDeviceCommandControlBase. Load checks that the Courier bridge is initialized and reads the
 * device's online info. It then caches capability flags and hands over to the base Load. The
 * breaker, command, SCL, port and group loaders each run their base step first, stop on failure or
 * cancellation, then add Courier items such as breakers, reset cells, a SwitchBank command, ports
 * and groups. Password calls pick a library routine by device kind, pass strings as UTF-8 C
 * buffers and map numeric library results to ChangePasswordEnum. The DEBUG define keeps the
 * Debug.WriteLine logging compiled in every build.
 */
#define DEBUG
using System;
using System.Diagnostics;
using System.Runtime.CompilerServices;
using System.Runtime.ExceptionServices;
using System.Runtime.InteropServices;
using System.Runtime.Remoting.Messaging;


using Studio.Data.Driver.Courier;
using Studio.Data.Library.Device.Command;
using Studio.Data.Library.Device.Connection;

namespace Studio.Data.Driver.Command.Courier
{
    public partial class ACourierCommandControl : DataDeviceCommandControlBase
    {
        /// <summary>
        /// Control-input count shared by every instance; the static constructor sets it to 32.
        /// </summary>
        public static int CONTROL_INPUT_COUNT;

        /// <summary>
        /// Shared value for the first control input; the static constructor sets it to 4610.
        /// </summary>
        public static int CONTROL_INPUT_1;

        protected int m_iProgress;

        protected int m_iCancel;

        private Studio.Data.Library.Device.Command.OnlineOperations mOnlineFeatures;

        /// <summary>
        /// These text keys are set once in the static constructor and shared by all instances.
        /// </summary>
        private static string m_strModelName;

        private static string m_strModelType;

        private static string m_strDescription;

        private static string m_strPlantRef;

        private static string m_strSerialNumber;

        private static string m_strSoftwareRef;

        private static string m_strActiveGroup;

        private static string m_strDeviceBanner;

        private static string m_strCalvitecPx40Edition;

        private static string m_strCyberSecurity;

        private static string m_strCyberSecurityBrickIntegrated;

        private ADeviceCommandGroup m_pActiveGroup;

        /// <summary>
        /// These capability flags are cached by Load only after the online-info read returns 0;
        /// until then they keep their default of false.
        /// </summary>
        private bool m_bSupportsSclCommands;

        private bool m_bIsCyberSecurityDevice;

        private bool m_bIsCyberSecurityBrickIntegratedDevice;

        private bool m_bIsControlInputsAvailable;

        /// <summary>
        /// Set by the first LoadPorts call that gets past the base step, so the port range is read
        /// from the device once per instance, even when that read fails.
        /// </summary>
        private bool mPortsInitialized;

        /// <summary>
        /// True only when both range bounds were read; while false, LoadPorts returns true without
        /// listing any port.
        /// </summary>
        private bool mPortsSupported;

        /// <summary>
        /// Inclusive bounds of the cells that LoadPorts walks, one port per cell.
        /// </summary>
        private int mPortsFirstAddress;

        private int mPortsLastAddress;

        private int mSettingsAndPSLGroupsCount;

        /// <summary>
        /// Value written by the SwitchBank SCL command; the static constructor sets it to 1.
        /// </summary>
        private static int SwitchConfBankCellValue;

        /// <summary>
        /// Passes the connection and a new ACourierBreakerList to the base class; device data is
        /// read later by Load and the other Load overrides.
        /// </summary>
        public ACourierCommandControl(IConnectionProxy pConnection)
        : base(pConnection, new ACourierBreakerList())
        {
        }
        
		/// <summary>
		/// Both branches end in Close, through Managed or Unmanaged; the finally blocks make the
		/// base Dispose run even if Close throws.
		/// </summary>
		[HandleProcessCorruptedStateExceptions]
        protected override void Dispose([MarshalAs(UnmanagedType.U1)] bool bDispose)
        {
            if (bDispose)
            {
                try
                {
                    Managed();
                }
                finally
                {
                    base.Dispose(true);
                }
            }
            else
            {
                try
                {
                    Unmanaged();
                }
                finally
                {
                    base.Dispose(false);
                }
            }
        }
        
		private void Unmanaged()
        {
            Close();
        }
        
		/// <summary>
		/// Managed cleanup adds nothing beyond the unmanaged path, so both dispose modes end in
		/// Close.
		/// </summary>
		private void Managed()
        {
            Unmanaged();
        }

        /// <summary>
        /// Returns false without any library call when the Courier bridge is not initialized;
        /// otherwise the online-info read must succeed before the flags are cached and the base
        /// Load runs.
        /// </summary>
        [return: MarshalAs(UnmanagedType.U1)]
		public override bool Load()
        {
            Debug.WriteLine("ACourierCommandControl::Load() started...");
            if (!IsIntInit())
            {
                return false;
            }
            try
            {
                int num = ACourierFileDll.CFWReadOnlineInfo();
                // -111 is treated as cancellation: the base Cancel is called, so later steps that
                // check Canceled stop as well.
                if (num == -111)
                {
                    base.Cancel();
                    int num5 = -111;
                    Debug.WriteLine("Studio::Data::Driver::Command::Courier::ACourierCommandControl::Load(): " + ("ACourierFileDll::CFWReadOnlineInfo() canceled (" + num5.ToString()) + ")");
                    return false;
                }
                // Any other nonzero code is a plain failure, and no capability flags are cached.
                if (num != 0)
                {
                    int num4 = num;
                    Debug.WriteLine("Studio::Data::Driver::Command::Courier::ACourierCommandControl::Load(): " + ("ACourierFileDll::CFWReadOnlineInfo() failed (" + num4.ToString()) + ")");
                    return false;
                }
                int num3 = 0;
                Debug.WriteLine("Studio::Data::Driver::Command::Courier::ACourierCommandControl::Load(): " + ("ACourierFileDll::CFWReadOnlineInfo() succeded (" + num3.ToString()) + ")");
            }
            catch (Exception ex)
            {
                // An exception from the native call is logged and turned into false instead of
                // propagating.
                Debug.WriteLine("Studio::Data::Driver::Command::Courier::ACourierCommandControl::Load(): " + "ACourierFileDll::CFWReadOnlineInfo() throws an exception");
                Debug.WriteLine("Studio::Data::Driver::Command::Courier::ACourierCommandControl::Load(): " + ex.Message);
                return false;
            }
            // These checks run only after the online-info read returned 0, and their results are
            // stored before the base Load.
            this.m_bSupportsSclCommands = this.IsSclCommandsSupported();
            this.m_bIsCyberSecurityDevice = this.IsCyberSecurityDevice();
            this.m_bIsCyberSecurityBrickIntegratedDevice = this.IsCyberSecurityBrickIntegratedDevice();
            this.m_bIsControlInputsAvailable = this.IsControlInputsAvailable();
            bool flag;
            try
            {
                // Exceptions from the base Load are also logged and reported as false.
                flag = base.Load();
            }
            catch (Exception ex)
            {
                Debug.WriteLine("Studio::Data::Driver::Command::Courier::ACourierCommandControl::Load(): " + "DataDeviceCommandControlBase::Load() throws an exception");
                Debug.WriteLine("Studio::Data::Driver::Command::Courier::ACourierCommandControl::Load(): " + ex.Message);
                return false;
            }
            // The result only mirrors the base Load outcome.
            bool result;
            if (!flag)
            {
                result = false;
            }
            else
            {
                result = true;
            }
            return result;
        }
        /// <summary>
        /// Close holds nothing here and always reports success, so both Dispose paths complete.
        /// </summary>
        [return: MarshalAs(UnmanagedType.U1)]
		public override bool Close()
        {
            return true;
        }

        /// <summary>
        /// The breaker list is built only after the base step succeeds and no cancellation is
        /// flagged; a cancel during the base step gives false.
        /// </summary>
        [return: MarshalAs(UnmanagedType.U1)]
		public override bool LoadBreakers()
        {
            Debug.WriteLine("ACourierCommandControl::LoadBreakers() started...");
            if (!base.LoadBreakers())
            {
                return false;
            }
            bool result;
            if (base.Canceled)
            {
                result = false;
            }
            else
            {
                result = base.Breakers.BuildBreakerList();
            }
            return result;
        }
        
		/// <summary>
		/// The Courier breaker list is refreshed only when the base refresh succeeds, and the
		/// list's own result becomes the return value.
		/// </summary>
		[return: MarshalAs(UnmanagedType.U1)]
		public override bool RefreshBreakers()
        {
            bool result;
            if (!base.RefreshBreakers())
            {
                result = false;
            }
            else
            {
                result = base.Breakers.RefreshBreakersList();
            }
            return result;
        }
        
		/// <summary>
		/// Accepts 1 to 254 only, so the cast to byte never truncates. For example, 0 or 255 is
		/// logged as invalid and gives false without a library call.
		/// </summary>
		[return: MarshalAs(UnmanagedType.U1)]
		public override unsafe bool SetRelayAddress(int iAddress)
        {
            if (iAddress >= 1 && iAddress <= 254)
            {
                int num = ACourierFileDll.CFWSetSetAddress((byte)iAddress);
                // A nonzero library code is logged with the library's last-error text and gives
                // false.
                if (0 != num)
                {
                    int num2 = num;
                    Debug.WriteLine("Studio::Data::Driver::Command::Courier::ACourierCommandControl::SetRelayAddress(): " + ("CFWSetSetAddress() failed: " + num2.ToString()));
                    Debug.WriteLine("Studio::Data::Driver::Command::Courier::ACourierCommandControl::SetRelayAddress(): " + new string(ACourierFileDll.CFWGetLastError()));
                    return false;
                }
                return true;
            }
            else
            {
                int num3 = iAddress;
                Debug.WriteLine("Studio::Data::Driver::Command::Courier::ACourierCommandControl::SetRelayAddress(): " + ("Invalid address parameter (" + num3.ToString() + ")."));
            }
            return false;
        }
        
		/// <summary>
		/// Levels outside 0 to 3 are rejected before the library call; on success the chosen level
		/// is logged.
		/// </summary>
		[return: MarshalAs(UnmanagedType.U1)]
		public override unsafe bool SetRelayPasswordControl(int iLevel)
        {
            bool result;
            if (!this.IsValidPasswordLevel(iLevel))
            {
                result = false;
            }
            else
            {
                int num = ACourierFileDll.CFWSetPasswordControl(iLevel);
                if (0 != num)
                {
                    int num2 = num;
                    Debug.WriteLine("Studio::Data::Driver::Command::Courier::ACourierCommandControl::SetRelayPasswordControl(): " + ("CFWSetPasswordControl() failed: " + num2.ToString()));
                    Debug.WriteLine("Studio::Data::Driver::Command::Courier::ACourierCommandControl::SetRelayPasswordControl(): " + new string(ACourierFileDll.CFWGetLastError()));
                    result = false;
                }
                else
                {
                    int num3 = iLevel;
                    Debug.WriteLine("Studio::Data::Driver::Command::Courier::ACourierCommandControl::SetRelayPasswordControl(): " + ("Control set to level: " + num3.ToString()));
                    result = true;
                }
            }
            return result;
        }
        
		/// <summary>
		/// Brick-integrated devices take a single password with no level, so the level check is
		/// skipped for them. Other devices need a level from 0 to 3, or they get NotValid before
		/// any library call.
		/// </summary>
		public override unsafe ChangePasswordEnum SetRelayPassword(int iLevel, string strNewPassword, [MarshalAs(UnmanagedType.U1)] bool defaultPasswordAllowed)
        {
            int num;
            // The device kind is read once and reused, so the failure log names the routine that
            // was actually called.
            bool isCyberSecurityBrickIntegratedDevice = this.IsCyberSecurityBrickIntegratedDevice();
            if (isCyberSecurityBrickIntegratedDevice)
            {
                num = this.ChangeCyberSecurityBrickIntegratedPassword(strNewPassword);
            }
            else
            {
                if (!this.IsValidPasswordLevel(iLevel))
                {
                    return ChangePasswordEnum.NotValid;
                }
                num = this.ChangePassword(iLevel, strNewPassword);
            }
            // Library results are mapped onto ChangePasswordEnum: 0 is Ok, 262144 is too short,
            // 327680 is default not allowed, and 786432 is DLMS address same as default. Any other
            // code is logged with the library's last error and reported as NotValid.
            if (num <= 327680)
            {
                if (num == 327680)
                {
                    return ChangePasswordEnum.DefaultPasswordNotAllowed;
                }
                if (num == 0)
                {
                    return ChangePasswordEnum.OK;
                }
                if (num == 262144)
                {
                    return ChangePasswordEnum.PasswordTooShort;
                }
            }
            else if (num == 786432)
            {
                return ChangePasswordEnum.DlmsAddressIsSameAsDefault;
            }
            if (isCyberSecurityBrickIntegratedDevice)
            {
                int num2 = num;
                Debug.WriteLine("Studio::Data::Driver::Command::Courier::ACourierCommandControl::SetRelayPassword(): " + ("CFWSetPasswordCyberSecurityBrickIntegrated() failed: " + num2.ToString()));
            }
            else
            {
                int num3 = num;
                Debug.WriteLine("Studio::Data::Driver::Command::Courier::ACourierCommandControl::SetRelayPassword(): " + ("CFWSetPassword() failed: " + num3.ToString()));
            }
            Debug.WriteLine("Studio::Data::Driver::Command::Courier::ACourierCommandControl::SetRelayPassword(): " + new string(ACourierFileDll.CFWGetLastError()));
            return ChangePasswordEnum.NotValid;
        }
        
		/// <summary>
		/// A null password becomes an empty string so the marshaller always gets a string. The
		/// UTF-8 buffer is released right after the library call returns.
		/// </summary>
		private unsafe int ChangeCyberSecurityBrickIntegratedPassword(string strNewPassword)
        {
            if ((string)null == strNewPassword)
            {
                strNewPassword = string.Empty;
            }
            char* szNew = Module1.MarshalCStringFromStringUTF8(strNewPassword);
            int result = ACourierFileDll.CFWSetPasswordCyberSecurityBrickIntegrated(szNew);
            Module1.FreeCString((void*)szNew);
            return result;
        }
        
		/// <summary>
		/// Uses the same marshalling pattern as the brick-integrated path, but passes the level
		/// through to the library.
		/// </summary>
		private unsafe int ChangePassword(int iLevel, string strNewPassword)
        {
            if ((string)null == strNewPassword)
            {
                strNewPassword = string.Empty;
            }
            char* szPassword = Module1.MarshalCStringFromStringUTF8(strNewPassword);
            int result = ACourierFileDll.CFWSetPassword(iLevel, szPassword);
            Module1.FreeCString((void*)szPassword);
            return result;
        }
        
		/// <summary>
		/// Uses the same code mapping as SetRelayPassword, plus 917504 for an invalid username.
		/// Every other code is logged with the library's last error and returned as NotValid.
		/// </summary>
		public unsafe override ChangePasswordEnum SetRelayPasswordForCSEd3(string username, string strNewPassword, [MarshalAs(UnmanagedType.U1)] bool passwordDisabled)
        {
            int num = ChangePasswordForCSEd3(username, strNewPassword, passwordDisabled);
            if (num <= 327680)
            {
                if (num == 327680)
                {
                    return ChangePasswordEnum.DefaultPasswordNotAllowed;
                }
                if (num == 0)
                {
                    return ChangePasswordEnum.OK;
                }
                if (num == 262144)
                {
                    return ChangePasswordEnum.PasswordTooShort;
                }
            }
            else
            {
                switch (num)
                {
                    case 786432:
                        return ChangePasswordEnum.DlmsAddressIsSameAsDefault;
                    case 917504:
                        return ChangePasswordEnum.InvalidUsername;
                }
            }
            int num2 = num;
            Debug.WriteLine("Studio::Data::Driver::Command::Courier::ACourierCommandControl::SetRelayPasswordForCSEd3(): " + ("CFWSetPasswordForCSEd3() failed: " + num2.ToString()));
            Debug.WriteLine("Studio::Data::Driver::Command::Courier::ACourierCommandControl::SetRelayPasswordForCSEd3(): " + new string(ACourierFileDll.CFWGetLastError()));
            return ChangePasswordEnum.NotValid;
        }
        
		/// <summary>
		/// Returns the raw library code, where 0 means success. The reset routine is chosen by
		/// device kind, and a nonzero code is only logged, not converted.
		/// </summary>
		public override int LogOffDevice()
        {
            int num;
            bool isCyberSecurityBrickIntegratedDevice = this.IsCyberSecurityBrickIntegratedDevice();
            if (isCyberSecurityBrickIntegratedDevice)
            {
                num = ACourierFileDll.CourierRequestResetCyberSecurityBrickIntegratedPassword();
            }
            else
            {
                num = ACourierFileDll.CourierRequestResetPassword();
            }
            if (num != 0)
            {
                if (isCyberSecurityBrickIntegratedDevice)
                {
                    int num2 = num;
                    Debug.WriteLine("Studio::Data::Driver::Command::Courier::ACourierCommandControl::LogOffDevice(): " + ("ACourierFileDll::CourierRequestResetCyberSecurityBrickIntegratePassword() failed :" + num2.ToString()));
                }
                else
                {
                    int num3 = num;
                    Debug.WriteLine("Studio::Data::Driver::Command::Courier::ACourierCommandControl::LogOffDevice(): " + ("ACourierFileDll::CourierRequestResetPassword() failed :" + num3.ToString()));
                }
            }
            return num;
        }
        
		/// <summary>
		/// The range is 0 to 3 inclusive; for example, level 4 is logged as invalid and gives
		/// false.
		/// </summary>
		private bool IsValidPasswordLevel(int iLevel)
        {
            bool result;
            if (iLevel >= 0 && iLevel <= 3)
            {
                result = true;
            }
            else
            {
                int num = iLevel;
                Debug.WriteLine("Studio::Data::Driver::Command::Courier::ACourierCommandControl::IsValidPasswordLevel(): " + ("Invalid level number (" + num.ToString() + ")."));
                result = false;
            }
            return result;
        }
        
		/// <summary>
		/// Plain get and set over m_pActiveGroup, with no validation.
		/// </summary>
		public ADeviceCommandGroup ActiveGroup
        {
            get
            {
                return this.m_pActiveGroup;
            }
            set
            {
                this.m_pActiveGroup = value;
            }
        }
        
		public int SettingsAndPSLGroupsCount
        {
            get
            {
                return this.mSettingsAndPSLGroupsCount;
            }
        }
        
		/// <summary>
		/// Reads CourierBridgeInitialized from the DriverManager singleton and logs when it is
		/// false; Load calls this before any native call.
		/// </summary>
		[return: MarshalAs(UnmanagedType.U1)]
		protected virtual bool IsIntInit()
        {
            DriverManager instance = DriverManager.GetInstance();
            bool courierBridgeInitialized = instance.CourierBridgeInitialized;
            if (!courierBridgeInitialized)
            {
                Debug.WriteLine("Studio::Data::Driver::Command::Courier::ACourierCommandControl::IsIntInit(): CourierBridge library is not initialized.");
            }
            return courierBridgeInitialized;
        }
        
		/// <summary>
		/// Reset cells are loaded only after the base commands succeed and no cancel is flagged;
		/// their load result is the return value.
		/// </summary>
		[return: MarshalAs(UnmanagedType.U1)]
		public override bool LoadCommands()
        {
            Debug.WriteLine("ACourierCommandControl::LoadCommands() started...");
            if (!base.LoadCommands())
            {
                return false;
            }
            if (base.Canceled)
            {
                return false;
            }
            return LoadResetCells();
        }
        
        /// <summary>
        /// Appends a SwitchBank command after the base SCL commands; when the base step fails,
        /// nothing is added.
        /// </summary>
        [return: MarshalAs(UnmanagedType.U1)]
		public override bool LoadSclCommands()
        {
            Debug.WriteLine("ACourierCommandControl::LoadSclCommands() started...");
            bool flag = base.LoadSclCommands();
            if (!flag)
            {
                return false;
            }
            ACourierDeviceCommandScl aCourierDeviceCommandScl = new ACourierDeviceCommandScl(this, "SwitchBank", this.Connection);
            // Executing this command writes SwitchConfBankCellValue, which is 1, to cell 6405
            // through SetUnsignedIntCellValue.
            aCourierDeviceCommandScl.CellAddress = 6405;
            aCourierDeviceCommandScl.CellValue = ACourierCommandControl.SwitchConfBankCellValue;
            base.SclCommands.Add(aCourierDeviceCommandScl);
            return flag;
        }
        
		/// <summary>
		/// On the first call, reads the first and last port cell addresses from two menu-location
		/// cells; later calls reuse them. It then reads the connected port index, reconnecting once
		/// if that read fails, and adds one PortsListItem for each readable cell in the range.
		/// </summary>
		[return: MarshalAs(UnmanagedType.U1)]
		public override bool LoadPorts()
        {
            string text = null;
            int cellNameAndValue;
            bool result;
            if (!base.LoadPorts())
            {
                result = false;
            }
            else
            {
                text = string.Empty;
                // The flag is set before the reads, so a failed range read is not retried; later
                // calls see mPortsSupported as false and return true.
                if (!this.mPortsInitialized)
                {
                    this.mPortsInitialized = true;
                    this.mPortsSupported = false;
                    try
                    {
                        cellNameAndValue = this.GetMenuLocationCellNameAndValue(48915, ref text, ref this.mPortsFirstAddress);
                        // -71 on the first bound means the device has no ports: the method returns
                        // true and leaves mPortsSupported false.
                        if (cellNameAndValue == -71)
                        {
                            return true;
                        }
                        if (cellNameAndValue != 0)
                        {
                            return false;
                        }
                        this.mPortsSupported = true;
                    }
                    catch (Exception ex)
                    {
                        Debug.WriteLine("Studio::Data::Driver::Command::Courier::ACourierCommandControl::LoadPorts(): " + "ACourierFileDll::LoadPorts() throws an exception");
                        Debug.WriteLine("Studio::Data::Driver::Command::Courier::ACourierCommandControl::LoadPorts(): " + ex.Message);
                        result = false;
                        return result;
                    }
                    try
                    {
                        cellNameAndValue = this.GetMenuLocationCellNameAndValue(48916, ref text, ref this.mPortsLastAddress);
                        // Once the first bound is read, a missing or failed second bound disables
                        // ports and reports failure.
                        if (cellNameAndValue == -71)
                        {
                            this.mPortsSupported = false;
                            result = false;
                            return result;
                        }
                        if (cellNameAndValue != 0)
                        {
                            this.mPortsSupported = false;
                            return false;
                        }
                    }
                    catch (Exception ex2)
                    {
                        Debug.WriteLine("Studio::Data::Driver::Command::Courier::ACourierCommandControl::LoadPorts(): " + "ACourierFileDll::LoadPorts() throws an exception");
                        Debug.WriteLine("Studio::Data::Driver::Command::Courier::ACourierCommandControl::LoadPorts(): " + ex2.Message);
                        this.mPortsSupported = false;
                        result = false;
                        return result;
                    }
                }
                if (!this.mPortsSupported)
                {
                    return true;
                }
                // Index of the connected port relative to mPortsFirstAddress; it is compared with
                // each item's index below.
                int num2 = -1;
                try
                {
                    int num = -1;
                    cellNameAndValue = this.GetUnsignedIntCellNameAndValue(48913, ref text, ref num);
                    // Retries once after Reconnect; if the reconnect or the second read fails, the
                    // method returns false without listing ports.
                    if (cellNameAndValue != 0)
                    {
                        if (!this.Reconnect())
                        {
                            result = false;
                            return result;
                        }
                        cellNameAndValue = this.GetUnsignedIntCellNameAndValue(48913, ref text, ref num);
                        if (cellNameAndValue != 0)
                        {
                            result = false;
                            return result;
                        }
                    }
                    num2 = num;
                }
                catch (Exception ex3)
                {
                    Debug.WriteLine("Studio::Data::Driver::Command::Courier::ACourierCommandControl::LoadPorts(): " + "ACourierFileDll::LoadPorts() throws an exception");
                    Debug.WriteLine("Studio::Data::Driver::Command::Courier::ACourierCommandControl::LoadPorts(): " + ex3.Message);
                    result = false;
                    return result;
                }
                // The result starts true. A failed cell sets it to false, but the loop keeps going
                // so the other ports are still listed.
                result = true;
                for (int i = this.mPortsFirstAddress; i <= this.mPortsLastAddress; i++)
                {
                    try
                    {
                        int num3 = -1;
                        cellNameAndValue = this.GetStringIndexCellNameAndValue(i, ref text, ref num3);
                        // -111 is treated as cancellation: Cancel is called and the loop stops at
                        // once.
                        if (cellNameAndValue == -111)
                        {
                            base.Cancel();
                            result = false;
                            return result;
                        }
                        // Cells returning -71 are skipped without changing the result.
                        if (cellNameAndValue != -71)
                        {
                            if (cellNameAndValue != 0)
                            {
                                result = false;
                            }
                            else
                            {
                                // Example: with a first address of 10 and a connected index of 1,
                                // the cell at address 11 gets index 1 and is marked Connected.
                                // Enabled is set when the cell's value is 1.
                                int num4 = i - this.mPortsFirstAddress;
                                PortsListItem portsListItem = new PortsListItem(text, i, num4);
                                bool enabled = num3 == 1;
                                portsListItem.Enabled = enabled;
                                bool connected = num4 == num2;
                                portsListItem.Connected = connected;
                                base.DevicePorts.Add(portsListItem);
                            }
                        }
                    }
                    catch (Exception ex4)
                    {
                        Debug.WriteLine("Studio::Data::Driver::Command::Courier::ACourierCommandControl::LoadPorts(): " + "ACourierFileDll::LoadPorts() throws an exception");
                        Debug.WriteLine("Studio::Data::Driver::Command::Courier::ACourierCommandControl::LoadPorts(): " + ex4.Message);
                        result = false;
                        return result;
                    }
                }
            }
            return result;
        }
        
		/// <summary>
		/// Checks Canceled after the base step and again after filling the list, so the
		/// active-group status is set only when no cancel was seen; in that case the result is
		/// true.
		/// </summary>
		[return: MarshalAs(UnmanagedType.U1)]
		protected override bool LoadGroups()
        {
            Debug.WriteLine("ACourierCommandControl::LoadGroups() started...");
            if (!base.LoadGroups())
            {
                return false;
            }
            if (base.Canceled)
            {
                return false;
            }
            this.LoadAndFillGroupsList();
            if (base.Canceled)
            {
                return false;
            }
            this.SetGroupActiveStatus();
            return true;
        }
        
		/// <summary>
		/// Passes both strings as UTF-8 C buffers, with null treated as empty, and frees both after
		/// the call; passwordDisabled goes to the library unchanged.
		/// </summary>
		private unsafe int ChangePasswordForCSEd3(string username, string strNewPassword, [MarshalAs(UnmanagedType.U1)] bool passwordDisabled)
        {
            if ((string)null == strNewPassword)
            {
                strNewPassword = string.Empty;
            }
            if ((string)null == username)
            {
                username = string.Empty;
            }
            char* szNew = Module1.MarshalCStringFromStringUTF8(strNewPassword);
            char* szUsername = Module1.MarshalCStringFromStringUTF8(username);
            int result = ACourierFileDll.CFWSetPasswordForCSEd3(szUsername, szNew, passwordDisabled);
            Module1.FreeCString((void*)szNew);
            Module1.FreeCString((void*)szUsername);
            return result;
        }
        
        /// <summary>
        /// Always returns false and leaves username unchanged.
        /// </summary>
        [return: MarshalAs(UnmanagedType.U1)]
		public override bool ExtractCSCurrentlyLoggedInUsername(ref string username, [MarshalAs(UnmanagedType.U1)] bool defaultPasswordAllowed)
        {
            return false;
        }

        /// <summary>
        /// Runs once for the type and fills the shared values: SwitchBank value 1, control-input
        /// values 4610 and 32, and the text keys.
        /// </summary>
        static ACourierCommandControl()
        {
            ACourierCommandControl.SwitchConfBankCellValue = 1;
            ACourierCommandControl.CONTROL_INPUT_1 = 4610;
            ACourierCommandControl.CONTROL_INPUT_COUNT = 32;
            ACourierCommandControl.m_strModelName = "ModelName";
            ACourierCommandControl.m_strModelType = "ModelType";
            ACourierCommandControl.m_strDescription = "Description";
            ACourierCommandControl.m_strPlantRef = "PlantReference";
            ACourierCommandControl.m_strSerialNumber = "SerialNumber";
            ACourierCommandControl.m_strSoftwareRef = "SoftwareReference";
            ACourierCommandControl.m_strActiveGroup = "ActiveGroup";
            ACourierCommandControl.m_strDeviceBanner = "DeviceBanner";
            ACourierCommandControl.m_strCalvitecPx40Edition = "CalvitecPx40Edition";
            ACourierCommandControl.m_strCyberSecurity = "CyberSecurity";
            ACourierCommandControl.m_strCyberSecurityBrickIntegrated = "CyberSecurityBrickIntegrated";
        }
    }
}
