using System;
using System.Diagnostics;
using System.Runtime.InteropServices;
using Studio.Data.Driver.IEC103DllWrapper;

namespace Studio.Data.Driver.Command.Iec103
{
    /// <summary>
    /// The device properties and capabilities the command control reads from the connected
    /// device through the bridge, and the clock setting.
    /// </summary>
    public partial class AIec103CommandControl
    {
        /// <summary>
        /// Sets the device clock: the date as yyyyMMdd, then the time as HHmmss.
        /// </summary>
        [return: MarshalAs(UnmanagedType.U1)]
        public override bool SetDateTime(ValueType pDateTime)
        {
            DateTime dateTime = (DateTime)pDateTime;
            int iResult = AIec103FileDll.Iec103SetDeviceDate(dateTime.Year * 10000 + dateTime.Month * 100 + dateTime.Day);
            if (iResult == 0)
            {
                iResult = AIec103FileDll.Iec103SetDeviceTime(dateTime.Hour * 10000 + dateTime.Minute * 100 + dateTime.Second);
            }
            Debug.WriteLineIf(iResult != 0, "Studio::Data::Driver::Command::Iec103::AIec103CommandControl::SetDateTime(): failed: " + iResult);
            return iResult == 0;
        }

        /// <summary>
        /// Reads the online cell at the address into Properties[name]. When the device gives no
        /// value, the fallback is stored; without a fallback the property fails.
        /// </summary>
        [return: MarshalAs(UnmanagedType.U1)]
        protected unsafe bool LoadProperty(int address, string name, string fallback)
        {
            sbyte* pValue = null;
            int iResult = AIec103FileDll.Iec103GetOnlineCellValueOptimal(address, &pValue);
            string value = (iResult == 0 && pValue != null) ? new string(pValue) : string.Empty;
            if (string.IsNullOrEmpty(value))
            {
                if (fallback == null)
                {
                    Debug.WriteLine("Studio::Data::Driver::Command::Iec103::AIec103CommandControl::LoadProperty(): " +
                        "Iec103GetOnlineCellValueOptimal() failed for " + name + ": " + iResult);
                    return false;
                }
                value = fallback;
            }
            this.Properties[name] = value;
            return true;
        }

        private unsafe int GetCyberSecurityVersion()
        {
            int csVersion = 0;
            if (AIec103FileDll.Iec103ReadOnlineCSVersion(&csVersion) != 0)
            {
                return 0;
            }
            return csVersion;
        }

        [return: MarshalAs(UnmanagedType.U1)]
        protected virtual bool IsCyberSecurityDevice()
        {
            return GetCyberSecurityVersion() > 0;
        }

        /// <summary>
        /// Remote (server) authentication came with the second edition of the cyber security.
        /// </summary>
        [return: MarshalAs(UnmanagedType.U1)]
        protected virtual bool IsRemoteAthenticationSupported()
        {
            return GetCyberSecurityVersion() >= 2;
        }

        /// <summary>
        /// A device whose users are authenticated remotely rather than by the device itself.
        /// </summary>
        [return: MarshalAs(UnmanagedType.U1)]
        protected virtual unsafe bool IsRemoteDevice()
        {
            int mode = 0;
            return AIec103FileDll.Iec103ReadAuthenticationMode(&mode) == 0 && mode != 0;
        }

        /// <summary>
        /// The configuration bank can be switched on devices that take an MCL.
        /// </summary>
        [return: MarshalAs(UnmanagedType.U1)]
        protected virtual bool IsSclCommandsSupported()
        {
            return AIec103FileDll.Iec103CheckOnlineWhetherMCLIsSupported();
        }

        [return: MarshalAs(UnmanagedType.U1)]
        protected virtual unsafe bool IsSATSupported()
        {
            bool isSATSupported = false;
            return AIec103FileDll.Iec103DetermineCSSATSupported(&isSATSupported) == 0 && isSATSupported;
        }

        [return: MarshalAs(UnmanagedType.U1)]
        protected virtual unsafe bool IsIecGroupEnabled()
        {
            bool isGroupEnabled = false;
            return AIec103FileDll.Iec103CheckIfIecFunctionGroupIsEnabled(&isGroupEnabled) == 0 && isGroupEnabled;
        }

        [return: MarshalAs(UnmanagedType.U1)]
        protected virtual unsafe bool IsGeneralEnableUserEnabled()
        {
            bool generalEnableUserEnabled = false;
            return AIec103FileDll.Iec103CheckIfGeneralEnableUserIsEnabled(&generalEnableUserEnabled) == 0 && generalEnableUserEnabled;
        }
    }
}
