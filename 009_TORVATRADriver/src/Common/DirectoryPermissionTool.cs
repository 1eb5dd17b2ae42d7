using System;
using System.IO;
using System.Security.AccessControl;
using System.Security.Principal;

namespace TORVATRA.Driver.Common
{
  /// <summary>
  /// DirectoryPermissionTool.
  /// use to add Users group Modify permission for file/directory
  /// </summary>
  public static class DirectoryPermissionTool
  {
    /// <summary>
    /// Grants the Users group Modify on the file first so the delete is not refused by its access
    /// list.
    /// </summary>
    public static void ForceDeleteFile(string fileFullPath)
    {
      AddUsersGroupPermissions(fileFullPath, recursively : false);
      // delete file
      File.Delete(fileFullPath);
    }

    /// <summary>
    /// Directory.Delete without recursion throws if anything is still inside, so the directory must
    /// already be empty.
    /// </summary>
    public static void ForceDeleteDirectory(string fullPath)
    {
      AddUsersGroupPermissions(fullPath, recursively : true);
      
      // make sure the dir empty, if throw exception means we failed fix the issue or we have bug!
      Directory.Delete(fullPath);
    }

    /// <summary>
    /// Adds an Allow Modify rule for the local Users group. The group name is translated from its
    /// well-known SID so it also works on localized Windows. Paths that do not exist are ignored.
    /// </summary>
    public static void AddUsersGroupPermissions(string fileFullPath, bool recursively)
    {
      if (File.Exists(fileFullPath) || Directory.Exists(fileFullPath))
      {
        try
        {
          var sid = new SecurityIdentifier(WellKnownSidType.BuiltinUsersSid, null);
          var usersGroupName = (sid.Translate(typeof (NTAccount)) as NTAccount).ToString();

          // File access-control calls are used for directories too.
          var fileSecurity = File.GetAccessControl(fileFullPath);
          fileSecurity.AddAccessRule(new FileSystemAccessRule(usersGroupName, FileSystemRights.Modify,
            AccessControlType.Allow));
          File.SetAccessControl(fileFullPath, fileSecurity);
          
          if (recursively && Directory.Exists(fileFullPath))
          {
            var dir = new DirectoryInfo(fileFullPath);
            foreach (var subDir in dir.GetDirectories())
            {
              AddUsersGroupPermissions(subDir.FullName, recursively);
            }

            foreach (var file in dir.GetFiles())
            {
              AddUsersGroupPermissions(file.FullName, recursively);
            }
          }
        }
        catch (UnauthorizedAccessException)
        {
          // file locked or owned by SYSTEM account
        }
        catch (PlatformNotSupportedException)
        {
          // a file system without Windows access rules (Mono) keeps its own permissions
        }
      }
    }

    /// <summary>
    /// Returns true when an Allow rule for the Users group grants both a write-type right and Read,
    /// unless a Deny rule for the Users group on those rights comes first.
    /// </summary>
    public static bool HasUserGroupModifyPermission(string fileFullPath)
    {
      if (File.Exists(fileFullPath) || Directory.Exists(fileFullPath))
      {
        var sid = new SecurityIdentifier(WellKnownSidType.BuiltinUsersSid, null);
        
        var fileSecurity = File.GetAccessControl(fileFullPath);
        var accessControlCollection = fileSecurity.GetAccessRules(true, true, typeof (SecurityIdentifier));

        foreach (FileSystemAccessRule rule in accessControlCollection)
        {
          if (!sid.Equals(rule.IdentityReference))
          {
            continue;
          }
          if (rule.AccessControlType == AccessControlType.Deny)
          {
            if ((rule.FileSystemRights & FileSystemRights.Modify) != 0)
            {
              return false;
            }
            continue;
          }
          if ((rule.FileSystemRights & (FileSystemRights.Write | FileSystemRights.Delete | FileSystemRights.Modify)) > 0 
            && (rule.FileSystemRights & FileSystemRights.Read) > 0)
          {
            return true;
          }
        }
        return false;
      }
      return false;
    }
  }
}
