using Studio.Data.Facade.Workers;
using Studio.Data.Library;
using Studio.Data.Model;
using Studio.Data.Model.Configuration;
using Studio.Data.Model.Events;
using Studio.Infrastructure;
using Studio.View.Module.Device;
using Studio.View.Module.Document;
using Xunit;

namespace StudioModules.Tests
{
    /// <summary>
    /// The document module as the shell installs it: services injected, command handlers registered.
    /// </summary>
    public class DocumentModuleTests
    {
        private static FolderOperationEventArgs ExtractAll(int folderType)
        {
            DataDevice device = new DataDevice(null) { ProtocolType = (int)ProtocolTypeEnum.Courier };
            DataFileFolder folder = new DataFileFolder(-1, folderType, "Folder", "Folder", string.Empty, "*.*", device);
            IFileFolderProxy proxy = (IFileFolderProxy)TestEnvironment.Facade.CreateProxy(folder);
            FolderOperationEventArgs args = new FolderOperationEventArgs(proxy, FileFolderOperationEnum.ExtractAll, new OperationReporter());
            CommandManager.GetCommand("FileFolderOperation").Execute(null, args);
            return args;
        }

        [Fact]
        public void Install_RegistersTheExtractAllHandlerOfTheEventsFolder_UninstallRemovesIt()
        {
            TestEnvironment.Init();
            DocumentModule module = new DocumentModule();
            try
            {
                Assert.True(module.Install());
                Assert.Same(TestEnvironment.Facade, module.DataFacade);

                FolderOperationEventArgs events = ExtractAll((int)FileFolderEnum.Events);
                Assert.True(events.Processed);
                Assert.IsType<ExtractEventsWorker>(Assert.Single(events.Workers));
                Assert.True(events.SupportProgress);

                Assert.False(ExtractAll((int)FileFolderEnum.Log).Processed);
            }
            finally
            {
                module.Uninstall();
            }
            Assert.False(ExtractAll((int)FileFolderEnum.Events).Processed);
        }
    }
}
