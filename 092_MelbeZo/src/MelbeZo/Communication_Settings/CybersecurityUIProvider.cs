/*
 * Collects device login credentials by showing a modal DeviceAuthenticationDialog, with a
 * password-only variant and a username-and-password (RBAC) variant. Both variants return true and
 * fill their out parameters from the dialog when it ends with OK. Otherwise they set the outputs
 * to null, show a localized warning, and return false.
 */
using System.Collections.Generic;
using System.Text;
using System.Windows.Forms;
using Courier_Wrapper;
namespace MelbeZo.Communication_Settings
{
public class CybersecurityUIProvider :
    Courier_Wrapper.ICybersecurityUIProvider
{
    public bool ProvidePassword (out string password,
        Dictionary < string, string > deviceData,
        string passwordWarning, CSVersion csVersion)
    {
        DeviceAuthenticationDialog authDialog =
            new DeviceAuthenticationDialog(
                deviceData, passwordWarning, csVersion);

        // Any dialog result other than OK, such as Cancel or closing the window, is treated as the
        // user aborting the login.
        if (authDialog.ShowDialog() != DialogResult.OK)
        {
            // Out parameters must be assigned on every path, so the failure path sets null before
            // returning.
            password = null;
            Globals.MsgBox.Show (Main.Program.m_ResourceManager.GetString (
                "DAD_LoginProcessAbortedByUser"), Globals.MsgType.Warning,
                Globals.MsgBoxButtons.Ok);
            return false;
        }
        password = authDialog.Password;
        return true;
    }

    public bool ProvideRBACPassword (out string username, out string password,
        List < string > availableUsernames,
        Dictionary < string, string > deviceData,
        string passwordWarning, ref int userIndex, CSVersion csVersion)
    {
        DeviceAuthenticationDialog authDialog;

        authDialog = new DeviceAuthenticationDialog (availableUsernames,
            deviceData, passwordWarning, userIndex, csVersion);
        if (authDialog.ShowDialog() != DialogResult.OK)
        {
            username = null;
            password = null;
            Globals.MsgBox.Show (Main.Program.m_ResourceManager.GetString (
                "DAD_LoginProcessAbortedByUser"), Globals.MsgType.Warning,
                Globals.MsgBoxButtons.Ok);
            return false;
        }
        username = authDialog.Username;
        password = authDialog.Password;
        // Because userIndex is passed by ref, it is only overwritten when the user confirms, so on
        // abort the caller keeps the index it passed in.
        userIndex = authDialog.UserIndex;
        return true;
    }
}

}
