using System;

namespace Studio.Iec61850Bridge.Interface
{
    /// <summary>
    /// Asks the user to log in to a cyber-secure device; returns 0 when the user gave a username
    /// and password.
    /// </summary>
    public delegate int LoginUserDelegate(string type, string softwareVersion, string fNumber, string[] availableUsernames,
        ref string username, int usernameMaxLength, ref string password, int passwordMaxLength,
        int errorCode, int errorArg, int authenticationMode, int failedLoginCnt, string lastSuccessfulLogin, string lastFailedLogin,
        bool configDisabled, bool defaultPasswordAllowed, int signatureKeysSupport);

    /// <summary>
    /// Tells the user the device accepted the login.
    /// </summary>
    public delegate int LoginAcceptedDelegate(string type, string softwareVersion);

    /// <summary>
    /// The IEC 60870-5-103 (VDEW) operations the bridge runs on a device.
    /// </summary>
    public enum VdewOperationTypeEnum
    {
        UPLOAD,
        DOWNLOAD,
        SWITCH,
        UploadCfg,
        DownloadCfg,
        ActivateCfg
    }

    /// <summary>
    /// The outcome of a VDEW operation, as the bridge's int results carry it.
    /// </summary>
    public enum VdewOperationResultEnum
    {
        OK,
        FAIL,
        NOT_CONNECTED,
        NOT_CONFIGURED,
        NOT_ALLOWED,
        NOT_RESPONDING,
        TIMEOUT,
        LDEVICE_SWITCH_FAIL,
        LDEVICE_RESET_FAIL
    }

    /// <summary>
    /// What the bridge's device operations share: the connection to use, the login callbacks and
    /// cancelling.
    /// </summary>
    public interface ICommons
    {
        int SwitchActiveBank(Studio.Data.Model.IConnectionParameters connectionParameters, IntPtr tunnelHandle, LoginUserDelegate loginUserHandler, LoginAcceptedDelegate loginAcceptedHandler);

        void CancelCurrentOperation();

        void SetLoginUserDelegate(LoginUserDelegate handler);

        void SetLoginAcceptedDelegate(LoginAcceptedDelegate handler);

        int SetConnectionParameters(Studio.Data.Model.IConnectionParameters connParameters, IntPtr tunnelHandle);
    }
}
