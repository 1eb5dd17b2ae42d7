/*
 * Handles file-system and network-share paths. Access is checked by listing the directory.
 * Credentials are applied by connecting the share with a user name and password, not by setting
 * the global authentication object.
 */
using System;
using System.IO;
using TORVATRA.Driver.Common;
using TORVATRA.Driver.ServiceSharedClasses;

namespace TORVATRA.Driver.Workers.RemoteAccess.Strategy
{
    public class RemoteAccessLocalStrategy : RemoteAccessCommonStrategy
    {
        public override bool CheckAccess(string path)
        {
            try
            {
                // The entries are discarded; only whether listing throws matters. Refused access
                // becomes false, and a missing directory is rethrown, since it is not a web error.
                Directory.GetFileSystemEntries(path, "*.*");
            }
            catch (Exception ex)
            {
                return ProcessExceptions(ex);
            }

            return true;
        }

        /// <summary>
        /// Only StdAuthData credentials are supported. The connect call's return code decides the
        /// answer: 0 counts as accepted and any other code as refused. CheckAccess is not run
        /// afterwards.
        /// </summary>
        public override bool SetAccess(string path, RemoteCredential credentials)
        {
            StdAuthData auth = credentials.AuthObject as StdAuthData;

            if (auth == null)
                throw new NotSupportedException();

            var result = PinvokeWindowsNetworking.ConnectToRemote(path, auth.Username, auth.Password);

            return result == 0;
        }
    }
}
