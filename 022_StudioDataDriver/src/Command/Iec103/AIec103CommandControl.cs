/*
 * Implements device command control for IEC 103 relays. It fills the property table from the
 * device and turns the capability flags it gets back into the online features shown as active or
 * inactive, with a localized reason for an inactive one. The feature properties only combine flags
 * that LoadProperties stores; until it runs, m_bIsCyberSecurityDevice is false, so both feature
 * sets are Nothing. Password change and logout go straight to the native IEC 103 wrapper, and
 * LoadSclCommands adds a single SwitchBank command that AIec103DeviceCommandScl executes. Breaker
 * operations and password levels are stubs.
 */
using Studio.Data.Library;
using Studio.Data.Library.Device;
using Studio.Data.Library.Device.Connection;
using Studio.Data.Library.Device.Command;
using System;
using System.Runtime.InteropServices;
using System.Runtime.ExceptionServices;
using System.Diagnostics;
using Studio.Data.Driver.Iec103;
using Studio.Data.Model.Configuration.Connection;
using Melrovex.Globalization;
using Studio.Data.Driver.IEC103DllWrapper;
using Studio.Data.Driver.IEC103DllWrapper.File;

namespace Studio.Data.Driver.Command.Iec103
{
    public partial class AIec103CommandControl : DataDeviceCommandControlBase
    {
        /// <summary>
        /// Property addresses passed to LoadProperty, each paired with the name field of the same
        /// meaning below. LoadProperties reads them in ascending order.
        /// </summary>
        private const int PTR_TYPE = 1;
        private const int PTR_SW_VERSION = 2;
        private const int PTR_NAME_OF_MANUFACTURER = 3;
        private const int PTR_F_NUMBER = 4;
        private const int PTR_IED_SW_VERSION = 5;
        private const int PTR_IED_61850_EDITION = 6;
        private const int PTR_EXTENDED_MODEL = 7;
        private const int PTR_FULL_SOFTWARE_VERSION = 8;

        /// <summary>
        /// Passed as the extra LoadProperty argument for the F number.
        /// MinorSoftwareVersionNotAvailable does the same for the IED software version and is read
        /// from the language resources once, when the class is first initialized.
        /// </summary>
        protected static string SerialNotAvailable = "Not available";
        protected static string MinorSoftwareVersionNotAvailable = Melrovex.Globalization.LanguageResources.GetString("NotMeasured");
        /// <summary>
        /// Property key that is added with the value "true" when the device reports cyber security.
        /// </summary>
        private static string m_strIec103CyberSecurity = "Iec103CyberSecurity";
        /// <summary>
        /// Names under which LoadProperties stores the device properties, one for each PTR_ address
        /// above.
        /// </summary>
        private string m_strDeviceType = "DeviceType";
        private string m_strSoftwareVersion = "SoftwareVersion";
        private string m_strNameOfManufacturer = "NameOfManufacturer";

        private string m_strFNumber = "FNumber";

        private string m_strIEDSWVersion = "IEDSWVersion";

        private string m_strIEC61850EditionMode = "IEC61850EditionMode";
        
        private string m_strExtendedModel = "ExtendedModel";

        private string m_strFullSoftwareVersion = "FullSoftwareVersion";

        /// <summary>
        /// Capability flags cached by LoadProperties, except the connection-kind flag, which the
        /// constructor sets. The feature properties and GetReasonOfOnlineInactiveFeatures read only
        /// these flags and do not query the device.
        /// </summary>
        private bool m_bSupportsSclCommands;
        private bool m_bIsCyberSecurityDevice;
        private bool m_bIsRemoteDevice;
        private bool m_bIsSATSupported;
        private bool m_bIsGeneralEnableUserEnabled;
        private bool m_bIsIecGroupEnabled;
        private bool m_bIsSerialOrEthernetConnection;
        
        public AIec103CommandControl(IConnectionProxy pConnection)
            : base(pConnection, new AIec103BreakerList())
        {
            // If the connection check throws, for example because pConnection is not an
            // IElementProxy, the success flag makes the object dispose itself before the exception
            // propagates.
            bool success = false;
            try
            {
                // Only serial or Ethernet connection data can allow bank switching. Any other data
                // type leaves this false, which moves SwitchBank to the inactive set on cyber
                // security devices that support SCL commands.
                this.m_bIsSerialOrEthernetConnection = (((IElementProxy)pConnection).Data is DataSerialConnection) || (((IElementProxy)pConnection).Data is DataEthernetConnection);
                success = true;
            }
            finally
            {
                if (!success)
                    this.Dispose(true);
            }
        }


        [HandleProcessCorruptedStateExceptions]
        protected override void Dispose(bool bIsFromUserProgram)
        {
            // Both paths reach Close through OnFinalize, and the explicit path goes through
            // OnDestroy first. The base Dispose sits in finally, so the base is still released if
            // Close throws.
            if (bIsFromUserProgram)
            {
                try
                {
                    this.OnDestroy();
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
                    this.OnFinalize();
                }
                finally
                {
                    base.Dispose(false);
                }
            }
        }
        private void OnDestroy()
        {
            this.OnFinalize();
        }
        private void OnFinalize()
        {
            this.Close();
        }

        [return: MarshalAs(UnmanagedType.U1)]
        public override bool LoadSclCommands()
        {
            Debug.WriteLine("AIec103CommandControl::LoadSclCommands() started...");

            // The base loads its commands first. If that fails, nothing is added and false is
            // returned, so SwitchBank never appears without the base commands.
            bool success = base.LoadSclCommands();
            if (success == false)
            {
                return false;
            }

            // Adds exactly one SCL command, named SwitchBank, bound to this control and its
            // connection.
            AIec103DeviceCommandScl command = new AIec103DeviceCommandScl(this, "SwitchBank", this.Connection);
            base.SclCommands.Add(command);

            return success;
        }

        /// <summary>
        /// Closing does nothing and reports success. Dispose calls it on both of its paths.
        /// </summary>
        [return: MarshalAs(UnmanagedType.U1)]
        public override bool Close()
        {
            return true;
        }

        /// <summary>
        /// Changing the relay address is not offered and gives false for every address.
        /// </summary>
        [return: MarshalAs(UnmanagedType.U1)]
        public override bool SetRelayAddress(int iAddress)
        {
            return false;
        }

        /// <summary>
        /// Reports zero control levels with level 0 as current, and returns true.
        /// </summary>
        [return: MarshalAs(UnmanagedType.U1)]
        public override bool FetchRelayPasswordLevels()
        {
            base.CurrentControlLevel = 0;
            base.NumberOfControlLevels = 0;
            return true;
        }

        /// <summary>
        /// Selecting a password level gives false for every iLevel.
        /// </summary>
        [return: MarshalAs(UnmanagedType.U1)]
        public override bool SetRelayPasswordControl(int iLevel)
        {
            return false;
        }

        /// <summary>
        /// iLevel is not read. The native result from ChangePassword maps as 0 to OK, -1 to
        /// UserCancel and -2 to TunnelClosedByDevice; any other code, such as 5, is logged and
        /// reported as Error.
        /// </summary>
        public override ChangePasswordEnum SetRelayPassword(int iLevel, string strNewPassword, bool defaultPasswordAllowed)
        {
            int result = this.ChangePassword(strNewPassword, defaultPasswordAllowed);
            switch (result)
            {
                case 0:
                    return ChangePasswordEnum.OK;
                case -1:
                    return ChangePasswordEnum.UserCancel;
                case -2:
                    return ChangePasswordEnum.TunnelClosedByDevice;
                default:
                    Debug.WriteLine("Studio::Data::Driver::Command::Iec103::AIec103CommandControl::SetRelayPassword(): " +
                        "Iec103CSChangePassword() failed: " + result);
                    return ChangePasswordEnum.Error;
            }
        }

        public override ChangePasswordEnum SetRelayPasswordForCSEd3(string username, string strNewPassword, bool passwordDisabled)
        {
            //Not supported for IEC103.
            return ChangePasswordEnum.NotSupported;
        }

        /// <summary>
        /// Sends the online logout through the native wrapper and returns its code unchanged. Only
        /// a nonzero code is logged as a failure.
        /// </summary>
        public override int LogOffDevice()
        {
            int result = AIec103FileDll.Iec103SendOnlineLogoutCSDevice();
            if (result != 0)
            {
                Debug.WriteLine("Studio::Data::Driver::Command::Iec103::AIec103CommandControl::LogOffDevice(): " +
                    "AIec103CommandControl::LogOffDevice() failed :" + result);
            }

            return result;
        }

        /// <summary>
        /// Loads the eight device properties in address order and stops at the first LoadProperty
        /// that returns false, leaving the later properties and every capability flag untouched. It
        /// then queries cyber security, remote authentication, SCL, SAT and IEC group support. Any
        /// exception is logged and turned into false.
        /// </summary>
        [return: MarshalAs(UnmanagedType.U1)]
        protected override bool LoadProperties()
        {
            try
            {
                if (this.LoadProperty(AIec103CommandControl.PTR_TYPE, m_strDeviceType) == false) { return false; }
                if (this.LoadProperty(AIec103CommandControl.PTR_SW_VERSION, m_strSoftwareVersion) == false) { return false; }
                if (this.LoadProperty(AIec103CommandControl.PTR_NAME_OF_MANUFACTURER, m_strNameOfManufacturer) == false) { return false; }
                // The F number and IED software version pass a third argument. The other
                // properties use the two-argument overload, which passes null.
                if (this.LoadProperty(AIec103CommandControl.PTR_F_NUMBER, m_strFNumber, SerialNotAvailable) == false) { return false; }
                if (this.LoadProperty(AIec103CommandControl.PTR_IED_SW_VERSION, m_strIEDSWVersion, MinorSoftwareVersionNotAvailable) == false) { return false; }
                if (this.LoadProperty(AIec103CommandControl.PTR_IED_61850_EDITION, m_strIEC61850EditionMode) == false) { return false; }
                if (this.LoadProperty(AIec103CommandControl.PTR_EXTENDED_MODEL, m_strExtendedModel) == false) { return false; }
                if (this.LoadProperty(AIec103CommandControl.PTR_FULL_SOFTWARE_VERSION, m_strFullSoftwareVersion) == false) { return false; }

                // The flag is reset before the query, so a reload on a device that no longer
                // reports cyber security clears it. The property key is added only when the query
                // is true.
                this.m_bIsCyberSecurityDevice = false;
                if (this.IsCyberSecurityDevice())
                {
                    this.Properties.Add(m_strIec103CyberSecurity, "true");
                    this.m_bIsCyberSecurityDevice = true;
                }
                
                // Because && short-circuits, the remote-device query runs only when remote
                // authentication is supported; otherwise the flag stays false.
                bool isRemoteAuthenticationSupported = this.IsRemoteAthenticationSupported();
                this.m_bIsRemoteDevice = false;
                if (isRemoteAuthenticationSupported && this.IsRemoteDevice())
                {
                    this.Properties.Add("Iec103RemoteDevice", "true");
                    this.m_bIsRemoteDevice = true;
                }
                this.m_bSupportsSclCommands = this.IsSclCommandsSupported();
                this.m_bIsSATSupported = this.IsSATSupported();
                this.m_bIsIecGroupEnabled = this.IsIecGroupEnabled();
                // The general enable user is queried only when the IEC group is enabled. With the
                // group disabled it is false, and the SwitchBank reason reports the disabled group
                // instead.
                this.m_bIsGeneralEnableUserEnabled = this.m_bIsIecGroupEnabled ? this.IsGeneralEnableUserEnabled() : false;              
            }
            catch (Exception ex)
            {
                Debug.WriteLine("Studio::Data::Driver::Command::Iec103::AIec103CommandControl::LoadProperties(): Getting some property failed.");
                Debug.WriteLine(ex.Message);
                return false;
            }
            return true;
        }

        /// <summary>
        /// Two-argument overload for properties that have no extra value; it forwards null as the
        /// third argument.
        /// </summary>
        [return: MarshalAs(UnmanagedType.U1)]
        protected bool LoadProperty(int address, string name)
        {
            return this.LoadProperty(address, name, null); 
        }

        /// <summary>
        /// A null password is sent as an empty string. The string is copied into unmanaged ANSI
        /// memory for the native call and freed as soon as the call returns, so the native side
        /// cannot use the pointer afterwards.
        /// </summary>
        private int ChangePassword(string strNewPassword, bool defaultPasswordAllowed)
        {
            if (null == strNewPassword)
                strNewPassword = string.Empty;

            unsafe
            {
                sbyte* psz_newPassword = null == strNewPassword ? null : (sbyte*)Marshal.StringToHGlobalAnsi(strNewPassword).ToPointer();
                var result = AIec103FileDll.Iec103CSChangePassword(psz_newPassword, defaultPasswordAllowed);
                Marshal.FreeHGlobal(new IntPtr(psz_newPassword));
                return result;
            }
        }

        /// <summary>
        /// No password level counts as valid; every iLevel gives false.
        /// </summary>
        [return: MarshalAs(UnmanagedType.U1)]
        private bool IsValidPasswordLevel(int iLevel)
        {
            return false;
        }

        /// <summary>
        /// Empty unless the device reports cyber security. Serial and Ethernet are active only when
        /// SAT is not supported. SwitchBank needs SCL support, a serial or Ethernet link, an
        /// enabled IEC group and an enabled general enable user. DeviceAccessRightsControl is added
        /// for every cyber security device. Example: without SAT and with all SwitchBank conditions
        /// met, the result is Serial|Ethernet|SwitchBank|DeviceAccessRightsControl.
        /// </summary>
        public override OnlineOperations OnlineActiveFeatures
        {
            get
            {
                OnlineOperations result = OnlineOperations.Nothing;
                if (this.m_bIsCyberSecurityDevice)
                {
                    result = this.m_bIsSATSupported ? OnlineOperations.Nothing : OnlineOperations.Serial | OnlineOperations.Ethernet;
                    if (this.m_bSupportsSclCommands && this.m_bIsSerialOrEthernetConnection && this.m_bIsIecGroupEnabled && this.m_bIsGeneralEnableUserEnabled)
                    {
                        result |= OnlineOperations.SwitchBank;
                    }
                    result |= OnlineOperations.DeviceAccessRightsControl;
                }
                return result;
            }
        }

        /// <summary>
        /// Mirrors OnlineActiveFeatures for Serial and Ethernet. SwitchBank is listed here only
        /// with SCL support and at least one unmet condition; without SCL support it appears in
        /// neither set. DeviceAccessRightsControl never appears here. Example: SAT supported, SCL
        /// supported, Ethernet link and IEC group disabled gives Serial|Ethernet|SwitchBank.
        /// </summary>
        public override OnlineOperations OnlineInactiveFeatures
        {
            get
            {
                OnlineOperations result = OnlineOperations.Nothing;
                if (this.m_bIsCyberSecurityDevice)
                {
                    result = this.m_bIsSATSupported ? OnlineOperations.Serial | OnlineOperations.Ethernet : OnlineOperations.Nothing;
                    if (this.m_bSupportsSclCommands)
                    {
                        if (!this.m_bIsSerialOrEthernetConnection || !this.m_bIsIecGroupEnabled || !this.m_bIsGeneralEnableUserEnabled)
                        {
                            result |= OnlineOperations.SwitchBank;
                        }
                    }
                }
                return result;
            }
        }

        /// <summary>
        /// Returns localized text only for Serial and SwitchBank; any other operation, Ethernet
        /// included, gives an empty string. For SwitchBank the first unmet condition wins, checked
        /// in the order connection type, IEC group, general enable user, so a serial link with the
        /// group disabled reports the disabled group. SCL support is not checked here.
        /// </summary>
        public override string GetReasonOfOnlineInactiveFeatures(OnlineOperations operation)
        {
            string reason = string.Empty;
            switch (operation)
            {
                case OnlineOperations.Serial:
                    if (this.m_bIsCyberSecurityDevice && this.m_bIsSATSupported)
                    {
                        reason = LanguageResources.GetString("ThisFunctionalityNotAvailableSAT");
                    }
                    break;
                case OnlineOperations.SwitchBank:
                    if (this.m_bIsCyberSecurityDevice)
                    {
                        if (!this.m_bIsSerialOrEthernetConnection)
                        {
                            reason = LanguageResources.GetString("SwitchingBanksCanBeDoneOnlyViaSerialOrEth");
                        }
                        else if (!this.m_bIsIecGroupEnabled)
                        {
                            reason = LanguageResources.GetString("FunctionGroupIECIsDisabled");
                        }
                        else if (!this.m_bIsGeneralEnableUserEnabled)
                        {
                            reason = LanguageResources.GetString("GeneralEnableUserSetToNo");
                        }
                    }
                    break;
            }
            return reason;
        }
    }
}
