/*
 * Scan outcome codes stored as unsigned 16-bit values; zero is success, failures run 9 to 14.
 */
using System;

namespace VelraBex.Common.DataTypes
{
    public enum ScanResultCode : UInt16
    {
        Success = 0,
        DeviceNotFound = 9,
        DeviceNotReady = 10,
        ScanCancelled = 11,
        IncorrectSetting = 12,
        DeviceOffline = 13,
        UnknownError = 14
    }
}
