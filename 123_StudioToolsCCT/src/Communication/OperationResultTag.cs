/*
 * Lists outcome codes for operations, each pinned to an explicit integer from zero, Ok, to nine,
 * RelayBlocked.
 */
namespace Studio.Tools.CCT.Communication
{
    public enum OperationResultTag
    {
        Ok = 0,
        Failed = 1,
        InvalidParameter = 2,
        InitializationFailed = 3,
        OperationNotSupported = 4,
        PasswordEntered = 5,
        PasswordRequired = 6,
        OperationCanceled = 7,
        NoDeviceConnection = 8,
        RelayBlocked = 9
    };
}
