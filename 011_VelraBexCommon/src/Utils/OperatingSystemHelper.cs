/*
 * Reads the Windows version string from the Version property of the first Win32_OperatingSystem
 * instance that WMI returns. Any exception, or no instance, gives an empty string; a property
 * value that is not a string gives null through the as cast.
 */
using System;
using System.Management;

namespace VelraBex.Common.Utils
{
    public static class OperatingSystemHelper
    {       
        public static string GetOperatingSystemVersion()
        {
            try
            {
            var managementObject = GetManagementObject("Win32_OperatingSystem");
            if (managementObject == null)
            {
                return string.Empty;
            }
            return managementObject["Version"] as string;

            }
            catch (Exception)
            {

                return string.Empty;
            }
        }        

        private static ManagementObject GetManagementObject(string className)
        {
            var mc = new ManagementClass(className);
            var moc = mc.GetInstances();
            // Null entries are skipped and the first non-null instance is returned.
            foreach (ManagementObject managementObject in moc)
            {
                if (managementObject != null)
                {
                    return managementObject;
                }
            }

            return null;
        }
    }
}
