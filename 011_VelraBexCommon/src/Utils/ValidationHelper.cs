/*
 * String checks for version numbers and IPv4 addresses, plus a version comparison extension.
 */
using System;
using System.Text.RegularExpressions;

namespace VelraBex.Common.Utils
{
    public static class ValidationHelper
    {
        private static readonly Regex ipRegex = new Regex(@"^(([0-9]|[1-9][0-9]|1[0-9]{2}|2[0-4][0-9]|25[0-5])\.){3}([0-9]|[1-9][0-9]|1[0-9]{2}|2[0-4][0-9]|25[0-5])$");
        /// <summary>
        /// Finds the first run of digit groups joined by dots, e.g. "tool 2.10.3 beta" yields
        /// 2.10.3; a lone number such as "7" does not match.
        /// </summary>
        private static readonly Regex versionRegex = new Regex(@"\d+(\.\d+)+");

        public static Version GetVersionFromString(string name)
        {
            var match = versionRegex.Match(name);
            if (match.Success)
            {
                // More than four groups, or a group too large for Int32, makes the Version
                // constructor throw.
                return new Version(match.Value);
            }
            return null;
        }
       
        public static bool IsValidIpAddress(string address)
        {
            if (string.IsNullOrWhiteSpace(address))
                return false;
            else
            {
                Match match = ipRegex.Match(address);
                if (match.Success)
                {
                    string[] ip = address.Split('.');
                    if (ip.Length != 4)
                        return false;
                    int tmpInt;
                    if (int.TryParse(ip[0], out tmpInt))
                    {
                        if (tmpInt < 1 || tmpInt > 223)
                            return false;
                    }
                    else
                        return false;
                    for (int i = 1; i < 4; i++)
                    {
                        if (int.TryParse(ip[i], out tmpInt))
                        {
                            if (tmpInt < 0 || tmpInt > 255)
                                return false;
                        }
                        else
                            return false;
                    }
                }
                else
                    return false;
            }
            return true;
        }

        /// <summary>
        /// Returns true when version is less than or equal to thanVersion. For example, 1.2 against
        /// 1.3 gives true and 1.4 against 1.3 gives false. A null thanVersion counts as smaller and
        /// gives false.
        /// </summary>
        public static bool IsVersionGreaterOrEqual(this Version version, Version thanVersion)
        {
            int result = version.CompareTo(thanVersion);
            if (result > 0)
                return false;
            else if (result < 0)
                return true;
            else
                return true;
        }
    }
}
