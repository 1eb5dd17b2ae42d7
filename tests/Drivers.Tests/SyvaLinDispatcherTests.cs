using System;
using System.IO;
using SyvaLin;
using Xunit;

namespace Drivers.Tests
{
    /// <summary>
    /// 096's dispatcher jobs that need no device: browsing the remote folders and naming a local
    /// data-model file.
    /// </summary>
    public class SyvaLinDispatcherTests : IDisposable
    {
        private readonly string mDir;
        private readonly CP30CALVITEC_CommDispatcher mComm;

        public SyvaLinDispatcherTests()
        {
            mDir = Path.Combine(Path.GetTempPath(), "syvalin-tests-" + Guid.NewGuid().ToString("N"));
            Directory.CreateDirectory(mDir);
            mComm = new CP30CALVITEC_CommDispatcher(Path.Combine(mDir, "work"), Path.Combine(mDir, "log.txt"));
        }

        public void Dispose()
        {
            mComm.Destroy();
            Directory.Delete(mDir, true);
        }

        [Fact]
        public void FolderUpStopsAtTheTopFolder()
        {
            Assert.Equal(0, mComm.setProtocol("SFTP"));
            mComm.setCurrentDirectory("/ffsdata");
            Assert.Equal("/ffsdata/", mComm.getCurrentDirectory());
            Assert.Equal(0, mComm.CmdDirectoryUp());
            Assert.Equal(0, mComm.CmdDirectoryUp());
            Assert.Equal("/", mComm.getCurrentDirectory());
        }

        [Fact]
        public void ADataModelOfAnUnknownCountryGetsNoName()
        {
            // Three length-prefixed records: any, then version and device type, then the country
            // code at characters 39 to 43.
            string header = "Daten-Rev:  640.12  Klasse:   0000 0000  Addr.:000  Archiv: 00:00:00  00.00.0000PX 432 nnn SE       000";
            string file = Path.Combine(mDir, "model.dat");
            File.WriteAllText(file, (char)3 + "abc" + (char)header.Length + header + (char)44 + new string(' ', 39) + "  999");
            Assert.Equal("", mComm.getDataModelName(file));
            File.WriteAllText(file, (char)3 + "abc" + (char)header.Length + header + (char)44 + new string(' ', 39) + "   49");
            Assert.Equal("GPX43202.640", mComm.getDataModelName(file));
        }
    }
}
