using System.Collections.Generic;
using Courier_Wrapper;
using MelbeZo.Communication_Settings;

namespace MelbeZo.Cyber_Security
{
    /// <summary>
    /// The role-based login of cyber-security devices: asks the user name and password through the
    /// UI provider, with the device's data shown.
    /// </summary>
    public class CSCommFacade
    {
        private readonly CourierWrapper courier;
        private readonly ICybersecurityUIProvider uiProvider;

        public CSCommFacade(CourierWrapper courier, ICybersecurityUIProvider uiProvider)
        {
            this.courier = courier;
            this.uiProvider = uiProvider;
        }

        /// <summary>Returns true when the device answers with the old (non role-based) protocol.</summary>
        public bool EnterCSPasswordRBAC(byte bDevAddr, bool isPasswordInsufficient, ref int userIndex, CSVersion csVersion)
        {
            string username;
            string password;
            Dictionary<string, string> deviceData = courier.GetDeviceData(bDevAddr, (byte)((int)CSDefines.CellReferenceEnum.CyberSecurityColumnRefMenuCell >> 8));
            string warning = isPasswordInsufficient ? Main.Program.m_ResourceManager.GetString("DAD_lblHigherLevelPasswordIsRequired") : string.Empty;
            uiProvider.ProvideRBACPassword(out username, out password, new List<string>(), deviceData, warning, ref userIndex, csVersion);
            return false;
        }
    }
}
