// Stand-in for the SecureBlackbox SFTP client library: its SSH event delegates.
using SBSSHKeyStorage;

namespace SBSSHCommon
{
    public delegate void TSSHErrorEvent(object Sender, int ErrorCode);

    public delegate void TSSHKeyValidateEvent(object Sender, TElSSHKey ServerKey, ref bool Validate);
}
