/*
 * Declares the contract a user interface fulfils to supply a device password, or an RBAC username
 * and password chosen from a list, given device data, a warning and a CSVersion.
 */
using System.Collections.Generic;
using MelbeZo.Communication_Settings;

namespace Courier_Wrapper
{
    public interface ICybersecurityUIProvider
    {
        bool ProvidePassword(out string password, Dictionary<string, string> deviceData, string passwordWarning, CSVersion csVersion);

        bool ProvideRBACPassword(out string username, out string password, List<string> availableUsernames, Dictionary<string, string> deviceData, string passwordWarning, ref int userIndex, CSVersion csVersion);
    }
}
