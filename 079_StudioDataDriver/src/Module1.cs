// The module-level helpers of the driver (the C++ global functions): string buffers handed to the
// native bridge DLLs and the password callbacks the bridges call, passed on to the data
// security request handler.
using System;
using System.Collections.Generic;
using System.Runtime.InteropServices;
using System.Text;
using Studio.Data.Security;
using Studio.Logger;

internal static class Module1
{
    /// <summary>
    /// A wide (UTF-16) copy of the string in unmanaged memory; freed by _FreeWcs.
    /// </summary>
    internal static unsafe char* _Wcs(string text)
    {
        return (char*)Marshal.StringToHGlobalUni(text);
    }

    internal static unsafe void _FreeWcs(void* buffer)
    {
        Marshal.FreeHGlobal((IntPtr)buffer);
    }

    /// <summary>
    /// A wide copy of the string (a CString of the Unicode bridge); freed by FreeCString.
    /// </summary>
    internal static unsafe char* MarshalCStringFromStringUTF8(string text)
    {
        return (char*)Marshal.StringToHGlobalUni(text);
    }

    internal static unsafe void FreeCString(void* buffer)
    {
        Marshal.FreeHGlobal((IntPtr)buffer);
    }

    /// <summary>
    /// A single-byte (ANSI) copy of the string; freed by FreeString.
    /// </summary>
    internal static unsafe sbyte* ToAnsiString(string text)
    {
        return (sbyte*)Marshal.StringToHGlobalAnsi(text);
    }

    /// <summary>
    /// A wide copy of the string; freed by FreeString.
    /// </summary>
    internal static unsafe char* ToWideString(string text)
    {
        return (char*)Marshal.StringToHGlobalUni(text);
    }

    /// <summary>
    /// Frees a buffer of ToAnsiString or ToWideString; null is allowed.
    /// </summary>
    internal static unsafe void FreeString(void* buffer)
    {
        if (buffer != null)
        {
            Marshal.FreeHGlobal((IntPtr)buffer);
        }
    }

    private static unsafe Dictionary<string, string> DeviceData(DeviceInfo* deviceInfo)
    {
        Dictionary<string, string> data = new Dictionary<string, string>();
        if (deviceInfo != null)
        {
            data.Add("typeValue", ToString(deviceInfo->type));
            data.Add("softwareVersionValue", ToString(deviceInfo->softwareVersion));
            data.Add("fNumberValue", ToString(deviceInfo->serialNumber));
        }
        return data;
    }

    private static unsafe string ToString(sbyte* text)
    {
        return text == null ? string.Empty : new string(text);
    }

    /// <summary>
    /// Copies the text into the bridge's buffer of the given size, cut to fit with its terminator.
    /// </summary>
    private static unsafe void CopyTo(sbyte** buffer, int size, string text)
    {
        if (buffer == null || *buffer == null || size <= 0)
        {
            return;
        }
        byte[] bytes = Encoding.Default.GetBytes(text ?? string.Empty);
        int length = Math.Min(bytes.Length, size - 1);
        for (int i = 0; i < length; i++)
        {
            (*buffer)[i] = (sbyte)bytes[i];
        }
        (*buffer)[length] = 0;
    }

    /// <summary>
    /// Asks the user for the device password; 0 when one was given, 1 when the prompt was aborted.
    /// </summary>
    internal static unsafe int GetPassword(DeviceInfo* deviceInfo, sbyte** password, int passwordSize, int* level, int option, int mode)
    {
        string userPassword;
        if (!DeviceAuthenticationRequestHandler.Instance.GetPassword((DeviceAuthenticationRequestHandler.AuthenticationMode)mode, option != 0, 0, 0,
            out userPassword, passwordSize - 1, DeviceData(deviceInfo)))
        {
            SecurityContext.PasswordExchangeStatus = SecurityContext.ExchangeStatus.Aborted;
            return 1;
        }
        CopyTo(password, passwordSize, userPassword);
        SecurityContext.PasswordExchangeStatus = SecurityContext.ExchangeStatus.UserPasswordSended;
        return 0;
    }

    /// <summary>
    /// Asks the user for username and password; the username buffer holds the proposed user.
    /// </summary>
    internal static unsafe int GetUsernameAndPassword(DeviceInfo* deviceInfo, sbyte** username, int usernameSize, sbyte** password, int* passwordSize, int option, int mode, int flags)
    {
        List<string> usernames = new List<string>();
        if (username != null && *username != null)
        {
            usernames.Add(new string(*username));
        }
        int userIndex = 0;
        string userPassword;
        int maxPassword = passwordSize == null ? 0 : *passwordSize;
        if (!DeviceAuthenticationRequestHandler.Instance.GetUsernameAndPassword((DeviceAuthenticationRequestHandler.AuthenticationMode)mode, 0, 0,
            usernames, ref userIndex, out userPassword, maxPassword - 1, DeviceData(deviceInfo)))
        {
            SecurityContext.PasswordExchangeStatus = SecurityContext.ExchangeStatus.Aborted;
            return 1;
        }
        if (userIndex >= 0 && userIndex < usernames.Count)
        {
            CopyTo(username, usernameSize, usernames[userIndex]);
        }
        CopyTo(password, maxPassword, userPassword);
        SecurityContext.PasswordExchangeStatus = SecurityContext.ExchangeStatus.Done;
        return 0;
    }

    /// <summary>
    /// Asks the user of a cyber-security edition 3 device for username and password.
    /// </summary>
    internal static unsafe int GetUsernameAndPasswordCSEd3(DeviceInfo* deviceInfo, sbyte** username, int usernameSize, sbyte** password, int passwordSize, sbyte** extra, int extraSize, int option, int mode)
    {
        string currentUsername = (username != null && *username != null) ? new string(*username) : string.Empty;
        List<string> usernames = new List<string>();
        if (currentUsername.Length > 0)
        {
            usernames.Add(currentUsername);
        }
        string userPassword;
        if (!DeviceAuthenticationRequestHandler.Instance.GetUsernameAndPasswordCSEd3((DeviceAuthenticationRequestHandler.AuthenticationMode)mode, 0, 0,
            usernames, ref currentUsername, usernameSize - 1, out userPassword, passwordSize - 1, DeviceData(deviceInfo),
            option, 0, string.Empty, string.Empty, false, true, 0))
        {
            SecurityContext.PasswordExchangeStatus = SecurityContext.ExchangeStatus.Aborted;
            return 1;
        }
        CopyTo(username, usernameSize, currentUsername);
        CopyTo(password, passwordSize, userPassword);
        SecurityContext.PasswordExchangeStatus = SecurityContext.ExchangeStatus.Done;
        return 0;
    }

    internal static unsafe int PasswordAccepted(sbyte* password)
    {
        SecurityContext.PasswordExchangeStatus = SecurityContext.ExchangeStatus.Idle;
        return 0;
    }

    internal static unsafe int UsernameAndPasswordAccepted(sbyte* username)
    {
        SecurityContext.PasswordExchangeStatus = SecurityContext.ExchangeStatus.Idle;
        return 0;
    }

    /// <summary>
    /// Writes a security event the bridge reports to the event log.
    /// </summary>
    internal static unsafe int LogSecurityEvent(sbyte* source, ushort eventId, sbyte* message, byte* firstData, byte* secondData)
    {
        EventLogger.Instance.WriteInformation(string.Format("{0} ({1}): {2}", ToString(source), eventId, ToString(message)));
        return 0;
    }
}
