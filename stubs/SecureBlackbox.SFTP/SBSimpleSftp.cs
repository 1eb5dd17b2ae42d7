// Stand-in for the SecureBlackbox SFTP client library: the simple SFTP client, doing its work
// through SSH.NET's SftpClient. Log-in uses the key store's private keys when set, else the password.
using System;
using System.Collections;
using System.Collections.Generic;
using System.IO;
using System.Net.Sockets;
using System.Text;
using Renci.SshNet;
using Renci.SshNet.Common;
using Renci.SshNet.Sftp;
using SBSftpCommon;
using SBSocket;
using SBSSHCommon;
using SBSSHKeyStorage;
using SBUtils;

namespace SBSimpleSftp
{
    public class TElSimpleSFTPClient
    {
        private SftpClient mClient;
        private readonly Dictionary<string, string> mHandles = new Dictionary<string, string>();
        private int mNextHandle;

        public string Address { get; set; }
        public int Port { get; set; }
        public string Username { get; set; }
        public string Password { get; set; }
        public TElSSHMemoryKeyStorage KeyStorage { get; set; }
        public int PipelineLength { get; set; }
        public int UploadBlockSize { get; set; }
        public bool AutoAdjustTransferBlock { get; set; }

        public event TSSHErrorEvent OnError;
        public event TSSHKeyValidateEvent OnKeyValidate;

        public TElSimpleSFTPClient()
        {
            Port = 22;
            ServerSoftwareName = string.Empty;
        }

        public bool Active
        {
            get { return mClient != null && mClient.IsConnected; }
        }

        public string ServerSoftwareName { get; private set; }

        public void Open()
        {
            if (!SBUtils.__Global.Licensed)
            {
                throw new EElSFTPError(-1, "SecureBlackbox: no valid licence key");
            }
            List<AuthenticationMethod> methods = new List<AuthenticationMethod>();
            if (KeyStorage != null && KeyStorage.Count > 0)
            {
                List<IPrivateKeySource> keys = new List<IPrivateKeySource>();
                foreach (TElSSHKey key in KeyStorage.Keys)
                {
                    if (key.PrivateKey != null)
                    {
                        keys.Add(key.PrivateKey);
                    }
                }
                methods.Add(new PrivateKeyAuthenticationMethod(Username, keys.ToArray()));
            }
            if (!string.IsNullOrEmpty(Password))
            {
                methods.Add(new PasswordAuthenticationMethod(Username, Password));
            }
            if (methods.Count == 0)
            {
                methods.Add(new NoneAuthenticationMethod(Username));
            }

            ConnectionInfo info = new ConnectionInfo(Address, Port, Username, methods.ToArray());
            SftpClient client = new SftpClient(info);
            client.HostKeyReceived += delegate(object sender, HostKeyEventArgs e)
            {
                bool validate = false;
                if (OnKeyValidate != null)
                {
                    OnKeyValidate(this, new TElSSHKey(e.HostKeyName, e.HostKey), ref validate);
                }
                e.CanTrust = validate;
            };
            try
            {
                client.Connect();
            }
            catch (Exception ex)
            {
                if (info.ServerVersion != null)
                {
                    ServerSoftwareName = info.ServerVersion.StartsWith("SSH-2.0-") ? info.ServerVersion.Substring(8) : info.ServerVersion;
                }
                client.Dispose();
                Exception mapped = Map(ex);
                if (OnError != null)
                {
                    OnError(this, mapped is EElSocketError ? ((EElSocketError)mapped).ErrorCode : ((EElSFTPError)mapped).ErrorCode);
                }
                throw mapped;
            }
            ServerSoftwareName = info.ServerVersion.StartsWith("SSH-2.0-") ? info.ServerVersion.Substring(8) : info.ServerVersion;
            mClient = client;
        }

        public void Close(bool Silent)
        {
            if (mClient == null)
            {
                return;
            }
            try
            {
                mClient.Disconnect();
            }
            catch (Exception)
            {
                if (!Silent)
                {
                    throw;
                }
            }
            finally
            {
                mClient.Dispose();
                mClient = null;
                mHandles.Clear();
            }
        }

        public void UploadFile(string LocalFile, string RemoteFile, TSBFileTransferMode Mode)
        {
            Run(delegate
            {
                using (FileStream stream = File.OpenRead(LocalFile))
                {
                    Connected.UploadFile(stream, RemoteFile, true);
                }
            });
        }

        public void DownloadFile(string RemoteFile, string LocalFile, TSBFileTransferMode Mode)
        {
            Run(delegate
            {
                // The remote file is looked up first, so a missing file leaves no empty local file.
                Connected.GetAttributes(RemoteFile);
                using (FileStream stream = File.Create(LocalFile))
                {
                    Connected.DownloadFile(RemoteFile, stream);
                }
            });
        }

        public void RemoveFile(string FileName)
        {
            Run(delegate { Connected.DeleteFile(FileName); });
        }

        public void SetAttributes(string Path, TElSftpFileAttributes Attributes)
        {
            Run(delegate
            {
                SftpFileAttributes attributes = Connected.GetAttributes(Path);
                if (Attributes.ATime != default(DateTime))
                {
                    attributes.LastAccessTimeUtc = ToUtc(Attributes.ATime);
                }
                if (Attributes.MTime != default(DateTime))
                {
                    attributes.LastWriteTimeUtc = ToUtc(Attributes.MTime);
                }
                Connected.SetAttributes(Path, attributes);
            });
        }

        public byte[] OpenDirectory(string Path)
        {
            byte[] handle = null;
            Run(delegate
            {
                if (!Connected.GetAttributes(Path).IsDirectory)
                {
                    throw new SftpPathNotFoundException(Path + " is not a directory");
                }
                string key = (mNextHandle++).ToString();
                mHandles[key] = Path;
                handle = Encoding.ASCII.GetBytes(key);
            });
            return handle;
        }

        public void ReadDirectory(byte[] Handle, ArrayList Listing)
        {
            string path = Lookup(Handle);
            Run(delegate
            {
                foreach (Renci.SshNet.Sftp.ISftpFile file in Connected.ListDirectory(path))
                {
                    TElSftpFileAttributes attributes = new TElSftpFileAttributes();
                    attributes.Directory = file.IsDirectory;
                    attributes.Size = file.Length;
                    attributes.ATime = file.LastAccessTimeUtc;
                    attributes.MTime = file.LastWriteTimeUtc;
                    string longName = string.Format("{0} {1,12} {2:yyyy-MM-dd HH:mm} {3}", file.IsDirectory ? "d" : "-", file.Length, file.LastWriteTimeUtc, file.Name);
                    Listing.Add(new TElSftpFileInfo(file.Name, longName, attributes));
                }
            });
        }

        public void CloseHandle(byte[] Handle)
        {
            mHandles.Remove(Encoding.ASCII.GetString(Handle));
        }

        private string Lookup(byte[] handle)
        {
            string path;
            if (handle == null || !mHandles.TryGetValue(Encoding.ASCII.GetString(handle), out path))
            {
                throw new EElSFTPError(9, "Invalid handle");
            }
            return path;
        }

        private SftpClient Connected
        {
            get
            {
                if (mClient == null || !mClient.IsConnected)
                {
                    throw new EElSocketError(10057, "Not connected");
                }
                return mClient;
            }
        }

        private static DateTime ToUtc(DateTime time)
        {
            return time.Kind == DateTimeKind.Utc ? time : DateTime.SpecifyKind(time, DateTimeKind.Local).ToUniversalTime();
        }

        private static void Run(Action action)
        {
            try
            {
                action();
            }
            catch (EElSFTPError)
            {
                throw;
            }
            catch (EElSocketError)
            {
                throw;
            }
            catch (Exception ex)
            {
                throw Map(ex);
            }
        }

        private static Exception Map(Exception ex)
        {
            SocketException socketError = ex as SocketException;
            if (socketError != null)
            {
                return new EElSocketError((int)socketError.SocketErrorCode, ex.Message);
            }
            if (ex is SftpPathNotFoundException)
            {
                return new EElSFTPError(2, ex.Message);
            }
            if (ex is SftpPermissionDeniedException)
            {
                return new EElSFTPError(3, ex.Message);
            }
            if (ex is SshConnectionException)
            {
                return new EElSocketError(10054, ex.Message);
            }
            return new EElSFTPError(4, ex.Message);
        }
    }
}
