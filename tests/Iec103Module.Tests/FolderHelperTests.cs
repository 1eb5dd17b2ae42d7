using Studio.Data.Model;
using Studio.Data.Model.Configuration;
using Studio.View.Module.General.NodeHelper;
using Studio.View.Module.IEC103;
using Xunit;

namespace Iec103Module.Tests
{
    public class FolderHelperTests
    {
        private static DataFileFolder Folder(ProtocolTypeEnum protocol, FileFolderEnum type)
        {
            var port = new DataDevicePort(-1, (int)protocol, true, null);
            return new DataFileFolder(-1, (int)type, type.ToString(), type.ToString(), string.Empty, "*.*", port);
        }

        [Fact]
        public void Iec103FolderHelpers_ClaimTheIec103DevicesFoldersOnly()
        {
            TestEnvironment.Init();
            var cases = new (INodeHelper helper, FileFolderEnum folder)[]
            {
                (new IEC103DRFolderNodeHelper(), FileFolderEnum.DR),
                (new IEC103LogFolderNodeHelper(), FileFolderEnum.Log),
                (new IEC103BTCFolderNodeHelper(), FileFolderEnum.BTC),
                (new IEC103IEC61850FolderNodeHelper(), FileFolderEnum.IEC61850),
                (new IEC103SettingsFolderNodeHelper(), FileFolderEnum.Settings),
            };
            foreach (var c in cases)
            {
                Assert.True(c.helper.IsCompatible(Folder(ProtocolTypeEnum.IEC103, c.folder)), c.helper.GetType().Name);
                Assert.False(c.helper.IsCompatible(Folder(ProtocolTypeEnum.Courier, c.folder)), c.helper.GetType().Name);
            }
        }
    }
}
