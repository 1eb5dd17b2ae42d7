/*
 * An exception that records which drive could not be found and its DriveType. GetID reduces the
 * given identifier to a short form: a UNC server prefix, a drive letter with a colon, or an
 * upper-cased first letter. Both constructors and the DriverID setter go through GetID, so a null
 * or empty id throws ArgumentException instead of creating or updating the exception.
 */
using System;
using System.Collections.Generic;
using System.IO;
using TORVATRA.Driver.Interface;

namespace TORVATRA.Driver.Exceptions
{
    /// <summary>
    /// CD-ROM not found.
    /// </summary>
    [Serializable]
    public class CDRomNotFoundException : Exception
    {
        /// <summary>
        /// Holds only the reduced form produced by GetID, never the raw identifier.
        /// </summary>
        private string mDriveID = string.Empty;
        private DriveType mDriveType;

        /// <summary>
        /// Constructor.
        /// </summary>
        public CDRomNotFoundException(string driverId, DriveType driveType, string message)
            : base(message)
        {
            mDriveID = GetID(driverId);
            mDriveType = driveType;
        }

        /// <summary>
        /// Constructor.
        /// </summary>
        public CDRomNotFoundException(string driverId, DriveType driveType)
            : this(driverId, driveType, string.Empty) { }

        /// <summary>
        /// Drive ID.
        /// </summary>
        public string DriverID
        {
            get { return mDriveID; }
            set { mDriveID = GetID(value); }
        }

        /// <summary>
        /// Drive type.
        /// </summary>
        public DriveType DriveType
        {
            get { return mDriveType; }
            set { mDriveType = value; }
        }
        /// <summary>
        /// Return relative ID.
        /// Samples of parameter id:
        /// \\machine\share
        /// \\machine
        /// machine
        /// \\machine\
        /// d:\
        /// machine\share
        /// </summary>
        private static string GetID(string id)
        {
            if (string.IsNullOrEmpty(id))
                throw new ArgumentException(@"Id is wrong !");

            // UNC form: "\\machine\share" loses its leading backslash pairs to become
            // "machine\share", and the text before the next backslash is appended to "\\", giving
            // "\\machine". Otherwise a one-character id "d" becomes "d:", and a longer one such as
            // "d:\" or "machine\share" becomes its upper-cased first letter, "D" or "M".
            if (id.StartsWith(@"\"))
            {
                string shareMachinePrefix = @"\\";

                while (id.StartsWith(@"\"))
                    id = id.Remove(0, 2);

                // With no further backslash, as in "\\machine" or "\\machine\", the whole
                // remainder after stripping is the machine name.
                int separatorIndex = id.IndexOf('\\');
                if (separatorIndex == -1)
                    shareMachinePrefix += id;
                else
                    shareMachinePrefix += id.Substring(0, separatorIndex);


                return shareMachinePrefix;
            }
            else if (id.Length == 1)
                return id + ':';
            else
                return id.Substring(0, 1).ToUpper();
        }
    }
}
