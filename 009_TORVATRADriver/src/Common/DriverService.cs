/*
 * Checks whether a rooted path lies on a drive of a given DriveType by comparing the path's first
 * character with the drive letters of matching drives.
 */
using TORVATRA.Logger;
using System;
using System.Collections.Generic;
using System.IO;

namespace TORVATRA.Driver.Common
{
    public static class DriverService
    {
        /// <summary>
        /// Returns false for null, empty or invalid-character paths and when no drive of the type
        /// exists, but throws ArgumentException for relative paths. Example: "d:\data" with fixed
        /// drive "D:\" compares "d" to "D" and returns true, while a UNC path starting with "\\"
        /// matches no letter and returns false.
        /// </summary>
        public static bool CheckPath(string path, DriveType driveType)
        {
            // Not a RFC compliant method, but path must not contain invalid chars
            // and must be rooted and must have a valid drive type
            if (string.IsNullOrEmpty(path) || path.IndexOfAny(Path.GetInvalidPathChars()) >= 0)
            {
                return false;
            }

            if (!Path.IsPathRooted(path))
            {
                throw new ArgumentException(string.Format("Path: {0} must be rooted.", path));
            }

            List<string> allDriveTypes = ReadDrives(driveType);
            if (allDriveTypes == null || allDriveTypes.Count == 0)
            {
                return false;
            }

            string rootDrive = path.Substring(0, 1);
            // It is very important, that the driveLetter comparison is case insensitive!!
            foreach (string driveLetter in allDriveTypes)
            {
                if (driveLetter.Equals(rootDrive, StringComparison.InvariantCultureIgnoreCase))
                {
                    return true;
                }
            }

            return false;
        }

        /// <summary>
        /// Collects the first letter of each matching drive's Name. Returns null when drive
        /// enumeration throws, which CheckPath treats the same as no drives.
        /// </summary>
        private static List<string> ReadDrives(DriveType type)
        {
            try
            {
                List<string> allDriveTypes = new List<string>();
                DriveInfo[] allDrives = DriveInfo.GetDrives();
                foreach (DriveInfo driveInfo in allDrives)
                {
                    if (driveInfo.DriveType == type)
                    {
                        allDriveTypes.Add(driveInfo.Name.Substring(0, 1));
                    }
                }

                return allDriveTypes;
            }
            catch (Exception ex)
            {
                TORVATRALog.Debug(string.Format("Exception occured {0}", ex.Message));
            }

            return null;
        }
    }
}
