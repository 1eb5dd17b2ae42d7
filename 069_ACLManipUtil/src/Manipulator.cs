using System;
using System.IO;
using System.Security.AccessControl;
using System.Security.Principal;

namespace ACLManipUtil
{
    /// <summary>
    /// Utility class responsible for manipulation of ACL.
    /// </summary>
    internal class Manipulator
    {
        /// <summary>
        /// Private constructor to prevent instantiation.
        /// </summary>
        private Manipulator()
        {
        }

        /// <summary>
        /// Methods removes all access rules associated with the security identifier on file/folder defined by path.
        /// </summary>
        /// <param name="path">Path to file or folder.</param>
        /// <param name="sid">Security identifier of user who's rights will be removed (Everyone user - alias of all authenticated user).</param>
        /// <returns>True if ACL manipulation was successful, otherwise false.</returns>
        public static bool PurgeExplicitAccessRules(String path, SecurityIdentifier sid)
        {
            // check input first
            if (!VerifyPurgeExplicitAccessRulesInput(path, sid))
            {
                // Invalid input is reported as failure instead of throwing, so one bad entry in a
                // listing does not stop the rest.
                return false;
            }

            // perform manipulation on specific type of object
            return File.Exists(path) ? PurgeExplicitAccessRulesOnFile(path, sid) : PurgeExplicitAccessRulesOnDirectory(path, sid);
        }

        /// <summary>
        /// Verifies PurgeExplicitAccessRules input.
        /// </summary>
        /// <param name="path">Path to file or folder.</param>
        /// <param name="sid">Security identifier of user who's rights will be removed (Everyone user - alias of all authenticated user).</param>
        /// <returns>True if paramters are valid, false otherwise.</returns>
        private static bool VerifyPurgeExplicitAccessRulesInput(String path, SecurityIdentifier sid)
        {
            if (string.IsNullOrEmpty(path))
            {
                ProgramLog.Warning("Path is empty.");
                return false;
            }

            if (sid == null)
            {
                ProgramLog.Warning("Security identifier is null.");
                return false;
            }

            // A path that exists as neither file nor directory is rejected here, so the caller can
            // assume one of the two exists.
            if (!File.Exists(path) && !Directory.Exists(path))
            {
                ProgramLog.Warning(String.Format("Path target is neither file nor directory (path is probably invalid). Path: '{0}'.", path));
                return false;
            }

            return true;
        }

        /// <summary>
        /// Methods removes all access rules associated with the security identifier on file defined by path.
        /// </summary>
        /// <param name="path">Path to file.</param>
        /// <param name="sid">Security identifier of user who's rights will be removed (Everyone user - alias of all authenticated user).</param>
        /// <returns>True if ACL manipulation was successful, otherwise false.</returns>
        private static bool PurgeExplicitAccessRulesOnFile(string path, SecurityIdentifier sid)
        {
            // Any exception, including access denied or the path vanishing after validation,
            // becomes a logged warning and a false result.
            try
            {
                // get file security
                FileSecurity fileSecurity = File.GetAccessControl(path);

                // remove all access rules associated with the security identifier
                fileSecurity.PurgeAccessRules(sid);

                // set new security descriptor
                File.SetAccessControl(path, fileSecurity);
            }
            catch (Exception ex)
            {
                // Only the exception message is logged, without the stack trace.
                ProgramLog.Warning(string.Format("Exception occurred while purging access rules on file: '{0}'. Exception: '{1}'.", path, ex.Message));
                return false;
            }

            return true;
        }

        /// <summary>
        /// Methods removes all access rules associated with the security identifier on directory defined by path.
        /// </summary>
        /// <param name="path">Path to folder.</param>
        /// <param name="sid">Security identifier of user who's rights will be removed (Everyone user - alias of all authenticated user).</param>
        /// <returns>True if ACL manipulation was successful, otherwise false.</returns>
        private static bool PurgeExplicitAccessRulesOnDirectory(string path, SecurityIdentifier sid)
        {
            // Same pattern as the file variant: read, purge, write back, with every failure turned
            // into false.
            try
            {
                // get directory security
                DirectorySecurity directorySecurity = Directory.GetAccessControl(path);

                // remove all access rules associated with the security identifier
                directorySecurity.PurgeAccessRules(sid);

                // set new security descriptor
                Directory.SetAccessControl(path, directorySecurity);
            }
            catch (Exception ex)
            {
                ProgramLog.Warning(string.Format("Exception occurred while purging access rules on directory: '{0}'. Exception: '{1}'.", path, ex.Message));
                return false;
            }

            return true;
        }
    }
}
