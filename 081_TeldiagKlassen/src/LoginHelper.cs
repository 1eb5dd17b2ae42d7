/*
 * Forwards login callbacks to the handlers that P30MCLKlass's setLogin*Handler methods store in
 * these three static fields. LoginRequest and LoginCofirmationRequest return whatever their
 * handler returns, or -1 when none is set. LoginCancelled calls its handler if present and
 * otherwise does nothing. The fields are shared across the process, so the handler set last is the
 * one used.
 */
using System.Runtime.InteropServices;

public class LoginHelper
{
    public static TeldiagKlassen.P30MCLKlass.dLoginRequiredCS_delegate LoginUserHandler;
    public static TeldiagKlassen.P30MCLKlass.dLoginConfirmationCS_delegate LoginAcceptedHandler;
    public static TeldiagKlassen.P30MCLKlass.dLoginCancelledCS_delegate LoginCancelledHandler;

    public static int LoginRequest(string type, string softwareVersion, string fNumber, string[] availableUsernames,
            ref string username, int usernameMaxLength, ref string password, int passwordMaxLength,
            int errorCode, int errorArg, int authenticationMode, int failedLoginCnt, string lastSuccessfulLogin, string lastFailedLogin,
            [MarshalAs(UnmanagedType.U1)] bool configDisabled, [MarshalAs(UnmanagedType.U1)] bool defaultPasswordAllowed, int signatureKey)
    {
        if(LoginUserHandler != null)
            return LoginUserHandler(type, softwareVersion, fNumber, availableUsernames,
                    ref username, usernameMaxLength, ref password, passwordMaxLength,
                    errorCode, errorArg, authenticationMode, failedLoginCnt, lastSuccessfulLogin, lastFailedLogin, configDisabled, defaultPasswordAllowed, signatureKey);
        // Without a handler, username and password come back unchanged and -1 is returned, so the
        // caller cannot tell this apart from a handler that itself returns -1.
        return -1;
    }

    public static int LoginCofirmationRequest(string deviceType, string softwareVersion)
    {
        if(LoginAcceptedHandler != null)
            return LoginAcceptedHandler(deviceType, softwareVersion);
        return -1;
    }

    public static void LoginCancelled()
    {
        if(LoginCancelledHandler != null)
            LoginCancelledHandler();
    }
}
