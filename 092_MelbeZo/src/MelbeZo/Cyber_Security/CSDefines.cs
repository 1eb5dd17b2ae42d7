/*
 * Gathers cyber-security constants: authentication outcomes, numeric references to device menu
 * cells, labels for device information, and RBAC hash and salt lengths. The types are nested in
 * one static class, so callers qualify them, as in CSDefines.AuthenticationMode.
 */
using System;

namespace MelbeZo.Cyber_Security
{
    public static class CSDefines
    {
        /// <summary>
        /// Init is zero, so a field of this type starts as Init until a result is assigned.
        /// </summary>
        public enum AuthenticationMode
        {
            Init,
            OK,
            Insufficient,
            Invalid,
            InvalidCyberSecurity,
            BlockedCyberSecurity,
            UnknownError,
            NoDeviceConnection,
            InvalidUsername
        }

        /// <summary>
        /// Some members share a value: RelayBannerMenuCell equals LanguageMenuCell (0x01), and
        /// PasswordAttemptsRemainingMenuCell equals SoftwareReferenceMenuCell (0x11). Converting
        /// such a value back to a name may yield either member, and one switch cannot hold both as
        /// separate cases.
        /// </summary>
        public enum CellReferenceEnum : int
        {
            LanguageMenuCell = 0x01,
            PasswordMenuCell = 0x02,
            DescriptionMenuCell = 0x04,
            PlantReferenceMenuCell = 0x05,
            ModelNumberMenuCell = 0x06,
            SerialNumberMenuCell = 0x08,
            FrequencyMenuCell = 0x09,
            CircuitBreakerControlMenuCell = 0x10,
            SoftwareReferenceMenuCell = 0x11,
            ActiveAccessLevelMenuCell = 0xD0,
            PasswordControlMenuCell = 0xD1,
            CyberSecurityFeatureMenuCell = 0xDF, // row 223
            EncryptedPasswordMenuCell = 0xE1, // row 225
            CurierType = 0x18, // row 24
            SettingTransferMenuCell = 0xBF03, // row 48899
            ReadOnlyModeMenuCell = 0xBF07, // row 48903
            EncryptionKeyMenuCell = 0xBF10, // row 48912
            ConnectedInterfaceMenuCell = 0xBF11, // row 48913
            CyberSecurityColumnRefMenuCell = 0xBF12,
            CyberSecurityFirstPortControlRefMenuCell = 0xBF13,
            CyberSecurityLastPortControlRefMenuCell = 0xBF14,

            // Internal cells
            // column
            RelayBannerMenuCell = 0x01,
            // row
            PasswordAttemptsRemainingMenuCell = 0x11, // row 17
            BlockedPasswordTimerLeftMenuCell = 0x12, // row 18
            CyberSecurityBrickIntSaltCell = 0xE5, // row 229
            CyberSecurityBrickIntUsernameCell = 0xF1, // row 241
            CyberSecurityBrickIntNumUsersCell = 0xF2, // 242
            CyberSecurityBrickIntUserName1Cell = 0x2501, // 9505
            CyberSecurityIsBasicCell = 0xF4, // 244
        };


        public static class DeviceInfoElements
        {
            public const string DeviceModel = "Model Number";
            public const string DeviceDescription = "Description";
            public const string DevicePlantRef = "Plant Ref";
            public const string DeviceSerialVersion = "Serial Version";
            public const string DeviceSoftwareReference = "Software Reference";
            public const string DeviceRelayBanner = "Relay Banner";
        }

        /// <summary>
        /// As const fields, these lengths are compiled into every assembly that reads them, so
        /// changing them needs those callers rebuilt.
        /// </summary>
        public const int PasswordHashLengthRBAC = 64;
        public const int SaltLengthRBAC = 16;
    }
}
