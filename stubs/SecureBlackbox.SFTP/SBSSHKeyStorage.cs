// Stand-in for the SecureBlackbox SFTP client library: SSH keys (a server's host key, or a private
// key loaded from a file for public-key log-in) and the key store handed to the client.
using System.Collections.Generic;
using System.IO;
using Renci.SshNet;

namespace SBSSHKeyStorage
{
    public class TElSSHKey
    {
        internal PrivateKeyFile PrivateKey;

        public TElSSHKey()
        {
        }

        internal TElSSHKey(string algorithm, byte[] hostKey)
        {
            Algorithm = algorithm;
            HostKey = hostKey;
        }

        public string Algorithm { get; private set; }

        public byte[] HostKey { get; private set; }

        /// <summary>Loads a private key (OpenSSH or PEM); 0 on success, else an error code.</summary>
        public int LoadPrivateKey(string FileName, string Passphrase)
        {
            try
            {
                PrivateKey = string.IsNullOrEmpty(Passphrase) ? new PrivateKeyFile(FileName) : new PrivateKeyFile(FileName, Passphrase);
                return 0;
            }
            catch (IOException)
            {
                return -1;
            }
            catch (Renci.SshNet.Common.SshException)
            {
                return -2;
            }
        }
    }

    public class TElSSHMemoryKeyStorage
    {
        internal readonly List<TElSSHKey> Keys = new List<TElSSHKey>();

        public int Add(TElSSHKey Key)
        {
            Keys.Add(Key);
            return Keys.Count - 1;
        }

        public int Count
        {
            get { return Keys.Count; }
        }
    }
}
