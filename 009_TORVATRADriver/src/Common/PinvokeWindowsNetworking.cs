using System;
using System.Runtime.InteropServices;
using System.Text;

namespace TORVATRA.Driver.Common
{
    /// <summary>
    /// Connections to network shares through the Windows networking API (mpr.dll).
    /// </summary>
    public static class PinvokeWindowsNetworking
    {
        private const int RESOURCETYPE_DISK = 1;
        private const int CONNECT_TEMPORARY = 4;

        [StructLayout(LayoutKind.Sequential)]
        private class NETRESOURCE
        {
            public int dwScope;
            public int dwType = RESOURCETYPE_DISK;
            public int dwDisplayType;
            public int dwUsage;
            public string lpLocalName;
            public string lpRemoteName;
            public string lpComment;
            public string lpProvider;
        }

        [DllImport("mpr.dll", CharSet = CharSet.Unicode)]
        private static extern int WNetAddConnection2(NETRESOURCE netResource, string password, string username, int flags);

        [DllImport("mpr.dll", CharSet = CharSet.Unicode)]
        private static extern int WNetCancelConnection2(string name, int flags, bool force);

        [DllImport("mpr.dll", CharSet = CharSet.Unicode)]
        private static extern int WNetGetConnection(string localName, StringBuilder remoteName, ref int length);

        /// <summary>
        /// Connects to the share with the credentials; 0 on success, else the Windows error code.
        /// </summary>
        public static int ConnectToRemote(string remoteUnc, string username, string password)
        {
            NETRESOURCE resource = new NETRESOURCE { lpRemoteName = remoteUnc };
            return WNetAddConnection2(resource, password, username, CONNECT_TEMPORARY);
        }

        public static int DisconnectRemote(string remoteUnc)
        {
            return WNetCancelConnection2(remoteUnc, CONNECT_TEMPORARY, true);
        }

        /// <summary>
        /// The share a drive letter ("X:") is mapped to; null when it is not a mapped drive or there is no Windows networking.
        /// </summary>
        public static string GetMappedShare(string drive)
        {
            try
            {
                StringBuilder remoteName = new StringBuilder(512);
                int length = remoteName.Capacity;
                return WNetGetConnection(drive, remoteName, ref length) == 0 ? remoteName.ToString() : null;
            }
            catch (DllNotFoundException)
            {
                return null;
            }
            catch (EntryPointNotFoundException)
            {
                return null;
            }
        }
    }
}
