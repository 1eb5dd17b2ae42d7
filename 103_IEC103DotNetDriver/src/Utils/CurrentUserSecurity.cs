using Studio.Logger;
using System.IO;
using System.Security.AccessControl;
using System.Security.Principal;

namespace IEC103DotNetDriver.Utils
{
    /// <summary>
    /// Works out whether the current Windows user holds a given file system right on a file or
    /// folder by reading its access rules directly.
    /// </summary>
    public class CurrentUserSecurity
    {
        private readonly WindowsIdentity _currentUser;
        private readonly WindowsPrincipal _currentPrincipal;

        public CurrentUserSecurity()
        {
            _currentUser = WindowsIdentity.GetCurrent();
            // Builds its own principal from a fresh identity, used to test group membership of
            // each rule's SID.
            _currentPrincipal = new WindowsPrincipal(WindowsIdentity.GetCurrent());
        }

        public bool HasAccess(DirectoryInfo directory, FileSystemRights right)
        {
            var acl = directory.GetAccessControl();
            // Both explicit and inherited rules are read as SIDs, so the cast to
            // SecurityIdentifier in the check succeeds.
            var rules = acl.GetAccessRules(true, true, typeof(SecurityIdentifier));
            return HasFileOrDirectoryAccess(right, rules);
        }

        public bool HasAccess(FileInfo file, FileSystemRights right)
        {
            var acl = file.GetAccessControl();
            var rules = acl.GetAccessRules(true, true, typeof(SecurityIdentifier));
            return HasFileOrDirectoryAccess(right, rules);
        }

        /// <summary>
        /// Rules: an explicit deny wins at once, an explicit allow beats any inherited deny, and an
        /// inherited allow counts only with no inherited deny. An allow rule counts only if it covers
        /// every bit of right; a deny rule counts if it covers any bit of right.
        /// </summary>
        private bool HasFileOrDirectoryAccess(FileSystemRights right, AuthorizationRuleCollection acl)
        {
            var allow = false;
            var inheritedAllow = false;
            var inheritedDeny = false;

            for (var i = 0; i < acl.Count; i++)
            {
                var currentRule = (FileSystemAccessRule)acl[i];

                // Skips rules for SIDs that are neither the user nor a group the user belongs to.
                if (!_currentUser.User.Equals(currentRule.IdentityReference) && !_currentPrincipal.IsInRole((SecurityIdentifier)currentRule.IdentityReference))
                    continue; // Not in current user's group

                if (currentRule.AccessControlType.Equals(AccessControlType.Deny))
                {
                    if ((currentRule.FileSystemRights & right) != 0)
                    {
                        if (currentRule.IsInherited)
                            inheritedDeny = true;
                        else
                            return false;
                    }
                }

                if (currentRule.AccessControlType.Equals(AccessControlType.Allow))
                {
                    if ((currentRule.FileSystemRights & right) == right)
                    {
                        if (currentRule.IsInherited)
                            inheritedAllow = true;
                        else
                            allow = true;
                    }
                }
            }

            // Reached only when no explicit deny matched, so an explicit allow decides.
            if (allow)
                return true;

            return inheritedAllow && !inheritedDeny;
        }
    }
}
