/*
 * Reports whether a named value exists under a given HKLM subkey, read through the 32-bit registry
 * view.
 */
using System;
using Microsoft.Win32;

namespace SclMng.Helpers
{
    public class SclMngCmdUtility
    {
        /// <summary>
        /// True only when both the subkey and the value exist; the value's content does not matter.
        /// A SecurityException counts as absent and returns false.
        /// </summary>
        public static bool RegistryKeyExists(String key,String name)
        {
            bool ret = false;
            try
            {
                using (RegistryKey regkey = RegistryKey.OpenBaseKey(RegistryHive.LocalMachine, RegistryView.Registry32))
                {
                    using (RegistryKey regSubKey = regkey.OpenSubKey(key,false))
                    {
                        if (regSubKey != null)
                        {
                            if (regSubKey.GetValue(name) != null)
                            {
                                ret = true;
                            }
                        }
                    }
                }
            }
            catch (System.Security.SecurityException)
            {
                // really not interested: just a try
            }
            return (ret);
        }
    }
}
