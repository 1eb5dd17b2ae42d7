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
    /// on 127.0.0.1 (its own host key, config and client key), chrooted into a folder that stands
    /// for the device's file system. The SFTP library's licence check stays in force: with the
    /// code's placeholder key the link is refused before any file moves.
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
        public void TheUnlicensedSftpLibraryRefusesTheLinkBeforeAnyTransfer()
        {
            CP30CALVITEC_CommDispatcher comm = new CP30CALVITEC_CommDispatcher(Path.Combine(mDir, "work"), Path.Combine(mDir, "work", "log.txt"));
            Assert.Equal(0, comm.setProtocol("SFTP"));
            Assert.Equal(0, comm.setEthernetComParam("127.0.0.1", "255.0.0.0"));
            // The device's SSH port (22) is fixed in the code; the test server listens elsewhere.
            typeof(CRJVCommSFTP).GetField("parPort", BindingFlags.NonPublic | BindingFlags.Static).SetValue(null, mPort);
            comm.setSFTPUserAuthorisation(Environment.UserName, "");
            Assert.Equal(0, comm.setSFTPPrivateKey(Path.Combine(mDir, "client_key")));
            Assert.NotEqual(0, comm.SFTPConnect());
            Assert.NotEqual(2, comm.SFTPgetConnectionState());
            Assert.Empty(Directory.GetFiles(Path.Combine(mDevice, "rfsdata/sftp/filetransfer")));
        }
    }
}
