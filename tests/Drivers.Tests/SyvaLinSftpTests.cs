using System;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Net;
using System.Net.Sockets;
using System.Reflection;
using System.Threading;
using SyvaLin;
using SyvaLin.SFTPCommunication;
using Xunit;

namespace Drivers.Tests
{
    /// <summary>
    /// 096's file transfer over SFTP, through its dispatcher, to an OpenSSH server the test starts
    /// on 127.0.0.1 (its own host key, config and client key). The server is chrooted into a
    /// folder that stands for the device's file system.
    /// </summary>
    public class SyvaLinSftpTests : IDisposable
    {
        private readonly string mDir;
        private readonly string mDevice;
        private readonly Process mSshd;
        private readonly int mPort;

        public SyvaLinSftpTests()
        {
            // sshd wants a chroot whose every path component is root-owned and not writable by
            // others, which rules out /tmp.
            mDir = Path.Combine("/run", "drivers-tests-" + Guid.NewGuid().ToString("N"));
            mDevice = Path.Combine(mDir, "device");
            Directory.CreateDirectory(Path.Combine(mDevice, "rfsdata/sftp/filetransfer"));
            Directory.CreateDirectory("/run/sshd");
            Run("ssh-keygen", "-q -t ed25519 -N \"\" -f " + Path.Combine(mDir, "host_key"));
            Run("ssh-keygen", "-q -t ed25519 -N \"\" -f " + Path.Combine(mDir, "client_key"));
            File.Copy(Path.Combine(mDir, "client_key.pub"), Path.Combine(mDir, "authorized_keys"));

            TcpListener probe = new TcpListener(IPAddress.Loopback, 0);
            probe.Start();
            mPort = ((IPEndPoint)probe.LocalEndpoint).Port;
            probe.Stop();
            File.WriteAllText(Path.Combine(mDir, "sshd_config"), string.Join("\n", new[]
            {
                "Port " + mPort,
                "ListenAddress 127.0.0.1",
                "HostKey " + Path.Combine(mDir, "host_key"),
                "PidFile " + Path.Combine(mDir, "sshd.pid"),
                "AuthorizedKeysFile " + Path.Combine(mDir, "authorized_keys"),
                "StrictModes no",
                "UsePAM no",
                "PasswordAuthentication no",
                "KbdInteractiveAuthentication no",
                "PermitRootLogin prohibit-password",
                "Subsystem sftp internal-sftp",
                "ChrootDirectory " + mDevice,
                "ForceCommand internal-sftp",
                ""
            }));
            mSshd = Process.Start(new ProcessStartInfo("/usr/sbin/sshd", "-D -e -f " + Path.Combine(mDir, "sshd_config"))
            {
                UseShellExecute = false,
                RedirectStandardError = true
            });
            for (int i = 0; i < 100; i++)
            {
                try
                {
                    using (TcpClient client = new TcpClient("127.0.0.1", mPort))
                    {
                        return;
                    }
                }
                catch (SocketException)
                {
                    Thread.Sleep(100);
                }
            }
            throw new InvalidOperationException("sshd did not start: " + mSshd.StandardError.ReadToEnd());
        }

        public void Dispose()
        {
            if (!mSshd.HasExited)
            {
                mSshd.Kill();
                mSshd.WaitForExit();
            }
            Directory.Delete(mDir, true);
        }

        private static void Run(string file, string args)
        {
            using (Process p = Process.Start(new ProcessStartInfo(file, args) { UseShellExecute = false }))
            {
                p.WaitForExit();
                Assert.Equal(0, p.ExitCode);
            }
        }

        [Fact]
        public void SendListReceiveOverSftp()
        {
            CP30CALVITEC_CommDispatcher comm = new CP30CALVITEC_CommDispatcher(Path.Combine(mDir, "work"), Path.Combine(mDir, "work", "log.txt"));
            Assert.Equal(0, comm.setProtocol("SFTP"));
            Assert.Equal(0, comm.setEthernetComParam("127.0.0.1", "255.0.0.0"));
            // The device's SSH port (22) is fixed in the code; the test server listens elsewhere.
            typeof(CRJVCommSFTP).GetField("parPort", BindingFlags.NonPublic | BindingFlags.Static).SetValue(null, mPort);
            comm.setSFTPUserAuthorisation(Environment.UserName, "");
            Assert.Equal(0, comm.setSFTPPrivateKey(Path.Combine(mDir, "client_key")));
            Assert.Equal(0, comm.SFTPConnect());
            Assert.Equal(2, comm.SFTPgetConnectionState());

            string local = Path.Combine(mDir, "settings.bin");
            File.WriteAllText(local, "relay settings");
            Assert.Equal(0, comm.SetFile2Send(local));
            Assert.Equal(0, comm.sendFile());
            string onDevice = Path.Combine(mDevice, "rfsdata/sftp/filetransfer/settings.bin");
            Assert.Equal("relay settings", File.ReadAllText(onDevice));
            // The transfer flag file is raised for the send and taken away after it.
            Assert.False(File.Exists(Path.Combine(mDevice, "rfsdata/sftp/filetransfer/transfer.lock")));

            Assert.Equal(0, comm.CmdOpenDirectory("rfsdata/sftp/filetransfer"));
            Assert.Equal("/rfsdata/sftp/filetransfer/", comm.getCurrentDirectory());
            string item = comm.getFirstItem();
            while (item != "settings.bin" && !string.IsNullOrEmpty(item))
            {
                item = comm.getNextItem();
            }
            Assert.Equal("settings.bin", comm.getFileName());
            Assert.True(comm.isFile());
            Assert.Equal("14", comm.getFileSize());

            File.WriteAllText(onDevice, "changed on the device");
            Assert.Equal(0, comm.receiveFile("/rfsdata/sftp/filetransfer/settings.bin", "back.bin"));
            Assert.Equal("changed on the device", File.ReadAllText(comm.getReceivedFileSpec()));

            // A missing remote file gives the SFTP status (2, no such file) as -(2000 + status).
            Assert.Equal(-2002, comm.receiveFile("/rfsdata/sftp/filetransfer/missing.bin", "missing.bin"));
            Assert.Equal("", comm.getReceivedFileSpec());

            Assert.Equal(0, comm.SFTPDisconnect());
            Assert.Equal(1, comm.SFTPgetConnectionState());
        }
    }
}
