using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Net;
using System.Net.Sockets;
using System.Xml.Linq;
using TORVATRA.Driver.Common;
using TORVATRA.Driver.Drivers;
using TORVATRA.Driver.Exceptions;
using TORVATRA.Driver.Interface;
using TORVATRA.Driver.ServiceClasses;
using TORVATRA.Driver.ServiceSharedClasses;
using Xunit;

namespace Torvatra.Tests
{
    /// <summary>
    /// The driver's own files (009): the caching configuration the service keeps, and the driver's jobs run through the
    /// service.
    /// </summary>
    [Collection("service")]
    public class TORVATRADriverTests
    {
        private const string Language = "en-GB";

        private readonly ServiceFixture mService;

        public TORVATRADriverTests(ServiceFixture service)
        {
            mService = service;
        }

        [Fact]
        public void TheCachingConfigurationKeepsItsServerAndCachePathOnceSavedAndLoaded()
        {
            string file = Path.Combine(mService.Root, Guid.NewGuid().ToString("N"), "caching.config");
            string cachePath = Path.Combine(mService.Root, "cache");
            new IndexCachingConfiguration
            {
                RemoteServerData = new SourceData("local", "127.0.0.1:8080/Index/index.xml", new StdAuthData("engineer", "secret"), SourceTypeEnum.Http),
                RemoteIndexCachePath = cachePath
            }.SaveWithEncrypt(file);

            IndexCachingConfiguration loaded = IndexCachingConfiguration.LoadWithDecrypt(file);

            Assert.Equal("127.0.0.1:8080/Index/index.xml", loaded.RemoteServerData.Address);
            Assert.Equal("engineer", ((StdAuthData)loaded.RemoteServerData.AuthObject).Username);
            Assert.Equal(cachePath, loaded.RemoteIndexCachePath);
        }

        [Fact]
        public void IndexesACourierDatabaseWhoseNameHoldsNoNav()
        {
            string tree = Path.Combine(mService.Root, Guid.NewGuid().ToString("N"));
            Directory.CreateDirectory(Path.Combine(tree, "Courier", "P14D"));
            File.WriteAllText(Path.Combine(tree, "Courier", "P14D", "P14D.DBF"), string.Empty);

            mService.Succeeds(mService.Facade.IndexRemoteDataModels(Language, tree));

            XDocument details = XDocument.Load(Path.Combine(tree, "Index", "Courier", "P14D.xml"));
            Assert.Contains(details.Root.Elements("DBF"), f => ((string)f.Element("Path")).EndsWith("P14D.DBF"));
        }

        [Fact]
        public void UninstallingOneLanguageOfAModelLeavesItsOtherLanguageListed()
        {
            mService.Install("P148", "en");
            mService.Install("P148", "fr");
            IModelFile english = Installed("P148").ModelFiles.Single(m => m.FileSource.EndsWith("P148EN.LNG"));
            english.Selected = true;

            mService.Succeeds(mService.Facade.RemoveDataModels(Language, new List<IModelFile> { english }, new List<IModelFile>()));

            Assert.Equal(new[] { "fr" }, Installed("P148").AvalibleLanguagesAsReadOnlyStrings);
        }

        [Fact]
        public void AnAccessCheckRefusedAsBusyLeavesTheRunningCheckItsOperation()
        {
            // A server that takes the connection and never answers keeps the first check running.
            TcpListener silent = new TcpListener(IPAddress.Loopback, 0);
            silent.Start();
            try
            {
                string url = "http://127.0.0.1:" + ((IPEndPoint)silent.LocalEndpoint).Port + "/";
                AuthData anonymous = new StdAuthData(TORVATRAAuth.AnonymousUser, string.Empty);
                RemoteAccessDriver driver = RemoteAccessDriver.Instance(new OperationStatusMonitor());
                OperationDescription running = new OperationDescription { OperationId = "running" };
                driver.StartCheckAccessToRemote(running, url, anonymous);

                Assert.Throws<SourceDriverException>(() => driver.StartCheckAccessToRemote(new OperationDescription { OperationId = "refused" }, url, anonymous));
                Assert.Same(running, driver.CurrentOperation);
            }
            finally
            {
                silent.Stop();
            }
        }

        [Fact]
        public void ACredentialUpdateStartedDuringAnAccessCheckLeavesTheCheckItsAccessRights()
        {
            // The server refuses both requests, once both runs have started.
            TcpListener server = new TcpListener(IPAddress.Loopback, 0);
            server.Start();
            try
            {
                string url = "http://127.0.0.1:" + ((IPEndPoint)server.LocalEndpoint).Port + "/";
                AuthData anonymous = new StdAuthData(TORVATRAAuth.AnonymousUser, string.Empty);
                OperationStatusMonitor monitor = new OperationStatusMonitor();
                string check = monitor.CreateOperation(Melrovex.Common.OperationType.CheckAccessToRemotePath);
                string update = monitor.CreateOperation(Melrovex.Common.OperationType.CheckAccessToRemotePath);
                RemoteAccessDriver driver = RemoteAccessDriver.Instance(monitor);
                System.Threading.ManualResetEvent checkedAccess = new System.Threading.ManualResetEvent(false);
                driver.AccessChecked += (s, e) => checkedAccess.Set();
                driver.StartCheckAccessToRemote(new OperationDescription { OperationId = check }, url, anonymous);
                driver.StartSetServiceCredentials(new OperationDescription { OperationId = update }, url, new RemoteCredential { AuthObject = anonymous });

                for (int i = 0; i < 2; i++)
                    using (TcpClient client = server.AcceptTcpClient())
                    using (StreamReader reader = new StreamReader(client.GetStream()))
                    {
                        while (!string.IsNullOrEmpty(reader.ReadLine())) { }
                        byte[] answer = System.Text.Encoding.ASCII.GetBytes("HTTP/1.0 401 Unauthorized\r\nContent-Length: 0\r\n\r\n");
                        client.GetStream().Write(answer, 0, answer.Length);
                    }

                Assert.True(checkedAccess.WaitOne(20000));
                Assert.False(monitor.GetAccessRights(check));
            }
            finally
            {
                server.Stop();
            }
        }

        private IType Installed(string name)
        {
            mService.Succeeds(mService.Facade.GetLocalIndex(Language));
            return mService.Facade.GetLocalModelsList().OfType<IType>().Single(t => t.Name == name);
        }
    }
}
