using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Threading;
using Melrovex.Common;
using Microsoft.Win32;
using TORVATRA.Driver.Common;
using TORVATRA.Driver.Interface;
using TORVATRA.Driver.ServiceClasses;
using TORVATRA.Driver.ServiceSharedClasses;
using TORVATRA.EnterpriseServices;
using Xunit;

namespace Torvatra.Tests
{
    /// <summary>
    /// Runs the data-model service with /console for the tests, on a data folder and a data-model folder of its own
    /// (registered as the installer does), and reaches it through the COM facade.
    /// </summary>
    public sealed class ServiceFixture : IDisposable
    {
        private readonly Process mService;

        private readonly HttpFolderServer mSourceServer;

        public ServiceFixture()
        {
            Root = Path.Combine(Path.GetTempPath(), "torvatra-tests-" + Guid.NewGuid().ToString("N"));
            DataFolder = Path.Combine(Root, "data");
            ModelsFolder = Path.Combine(Root, "models");
            Directory.CreateDirectory(DataFolder);
            // An installed product holds files at the top of a protocol's data-model folder; the wizard offers Remove and
            // Export only then.
            Directory.CreateDirectory(Path.Combine(ModelsFolder, "Courier"));
            File.WriteAllText(Path.Combine(ModelsFolder, "Courier", "shared.txt"), string.Empty);
            // The installed models are listed from the (here empty) indexes the installer leaves.
            Directory.CreateDirectory(Path.Combine(DataFolder, "Index"));
            File.WriteAllText(Path.Combine(DataFolder, "Index", "index.xml"), EmptyIndex);
            using (RegistryKey key = Registry.LocalMachine.CreateSubKey(@"SOFTWARE\Melrovex"))
            {
                key.SetValue("DataDir", DataFolder);
            }
            // The installer registers the one data-model folder for each protocol.
            foreach (string protocol in new[] { "Courier", "Modbus", "IEC870-5-103" })
            {
                using (RegistryKey key = Registry.LocalMachine.CreateSubKey(@"SOFTWARE\Melrovex\" + protocol))
                {
                    key.SetValue("InstallDir", ModelsFolder);
                }
            }

            string folder = Path.GetDirectoryName(new Uri(typeof(ServiceFixture).Assembly.CodeBase).LocalPath);
            ProcessStartInfo start = new ProcessStartInfo("mono", "TORVATRA.WindowsService.exe /console")
            {
                WorkingDirectory = folder,
                UseShellExecute = false,
                RedirectStandardInput = true,
                RedirectStandardOutput = true
            };
            start.EnvironmentVariables["MONO_IOMAP"] = "all";
            mService = Process.Start(start);
            mService.StandardOutput.ReadLine();

            // The service reads its data-model server (the address of its index file) from its caching configuration; here
            // a folder of the test served over HTTP.
            SourceFolder = Path.Combine(Root, "source");
            Directory.CreateDirectory(SourceFolder);
            mSourceServer = new HttpFolderServer(SourceFolder);
            string[] serviceFolders;
            for (int i = 0; (serviceFolders = Directory.GetDirectories(DataFolder, "Service", SearchOption.AllDirectories)).Length == 0 && i < 100; i++)
            {
                Thread.Sleep(100);
            }
            string serviceFolder = serviceFolders[0];
            new IndexCachingConfiguration { RemoteServerData = new SourceData("local", new Uri(mSourceServer.Url).Authority + "/models/Index/index.xml", new StdAuthData(TORVATRAAuth.AnonymousUser, string.Empty), SourceTypeEnum.Http) }
                .SaveWithEncrypt(Path.Combine(serviceFolder, "caching.config"));

            Facade = new DataModelsManagerCOMService();
            for (int i = 0; i < 100 && !Answers(); i++)
            {
                Thread.Sleep(100);
            }
        }

        private const string EmptyIndex = "<?xml version=\"1.0\" encoding=\"utf-8\"?>\n<Types Version=\"5.1.0.0\">\n</Types>";

        public string Root { get; }

        public string DataFolder { get; }

        public string ModelsFolder { get; }

        public string SourceFolder { get; }

        public DataModelsManagerCOMService Facade { get; }

        private bool Answers()
        {
            try
            {
                return Facade.Echo("SEDMMWinService") == "SEDMMWinService";
            }
            catch
            {
                return false;
            }
        }

        /// <summary>
        /// Waits until the operation the service started has ended and gives its end state.
        /// </summary>
        public OperationState? Wait(string operationId)
        {
            Assert.False(string.IsNullOrEmpty(operationId), "the service started no operation");
            for (int i = 0; i < 600 && Facade.IsOperationRunning(operationId); i++)
            {
                Thread.Sleep(50);
            }
            return Facade.GetOperationState(operationId);
        }

        /// <summary>
        /// Waits for the operation and checks that it ended well (else gives its messages).
        /// </summary>
        public void Succeeds(string operationId)
        {
            OperationState? state = Wait(operationId);
            Assert.True(state == OperationState.FinishedWithSuccess,
                state + ": " + string.Join("; ", Facade.GetOperationMessages(operationId)));
        }

        /// <summary>
        /// Waits until no operation runs in the service (one a client left behind ends by itself).
        /// </summary>
        public void WaitUntilIdle()
        {
            for (int i = 0; i < 600 && !string.IsNullOrEmpty(Facade.GetIdOfRunningOperation()); i++)
            {
                Thread.Sleep(50);
            }
        }

        /// <summary>
        /// A Courier model tree with an English and a French menu file, indexed by the service.
        /// </summary>
        public string IndexedTree(string name)
        {
            string tree = Path.Combine(Root, Guid.NewGuid().ToString("N"));
            string type = Path.Combine(tree, "Courier", name);
            Directory.CreateDirectory(type);
            File.WriteAllText(Path.Combine(type, name + "EN.LNG"), "Model: " + name + "\nLanguage: English\n\nmenu text");
            File.WriteAllText(Path.Combine(type, name + "FR.LNG"), "Model: " + name + "\nLanguage: French\n\ntexte");

            string operationId = Facade.IndexRemoteDataModels("en-GB", tree);
            Succeeds(operationId);
            return tree;
        }

        /// <summary>
        /// Installs the model of the given name, in the given language, from a tree of its own.
        /// </summary>
        public void Install(string name, string language)
        {
            Install(ListSource(IndexedTree(name)), language);
        }

        /// <summary>
        /// The one model type a source (an index folder or a server) lists.
        /// </summary>
        public IType ListSource(string source)
        {
            // The wizard hands the server's credentials in; an anonymous user here.
            AuthData anonymous = new StdAuthData(TORVATRAAuth.AnonymousUser, string.Empty);
            string operationId = Facade.GetRemoteIndex("en-GB", source, anonymous, Path.Combine(Root, "download"), 1, false);
            Succeeds(operationId);
            return Assert.IsAssignableFrom<IType>(Assert.Single(Facade.GetModelsList(operationId)));
        }

        public void Install(IType type, string language)
        {
            Assert.True(type.SetLanguageSelected(true, language));
            List<IModelFile> files = type.SelectedModelFilesAsReadOnly.ToList();
            Succeeds(Facade.InstallDataModels("en-GB", files, null, new List<string> { language }, Path.Combine(Root, "download"), 1, 2));
        }

        public void Dispose()
        {
            mService.StandardInput.WriteLine();
            if (!mService.WaitForExit(5000))
            {
                mService.Kill();
            }
            mSourceServer.Dispose();
            Directory.Delete(Root, true);
        }
    }

    [CollectionDefinition("service")]
    public class ServiceCollection : ICollectionFixture<ServiceFixture>
    {
    }
}
