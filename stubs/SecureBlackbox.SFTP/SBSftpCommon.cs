// Stand-in for the SecureBlackbox SFTP client library: file attributes, directory entries and the
// SFTP error (ErrorCode is the SFTP status code: 2 no such file, 3 permission denied, 4 failure).
using System;

namespace SBSftpCommon
{
    public class TElSftpFileAttributes
    {
        public DateTime ATime { get; set; }
        public DateTime MTime { get; set; }
        public DateTime CTime { get; set; }
        public DateTime CATime { get; set; }
        public int IncludedAttributes { get; set; }
        public bool Directory { get; set; }
        public long Size { get; set; }
    }

    public class TElSftpFileInfo
    {
        public TElSftpFileInfo(string name, string longName, TElSftpFileAttributes attributes)
        {
            Name = name;
            LongName = longName;
            Attributes = attributes;
        }

        public string Name { get; private set; }
        public string LongName { get; private set; }
        public TElSftpFileAttributes Attributes { get; private set; }

        public override string ToString()
        {
            return LongName;
        }
    }

    public class EElSFTPError : Exception
    {
        public EElSFTPError(int errorCode, string message)
            : base(message)
        {
            ErrorCode = errorCode;
        }

        public int ErrorCode { get; private set; }
    }
}
