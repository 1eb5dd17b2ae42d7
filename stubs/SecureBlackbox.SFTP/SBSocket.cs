// Stand-in for the SecureBlackbox SFTP client library: the socket error it raises.
using System;

namespace SBSocket
{
    public class EElSocketError : Exception
    {
        public EElSocketError(int errorCode, string message)
            : base(message)
        {
            ErrorCode = errorCode;
        }

        public int ErrorCode { get; private set; }
    }
}
