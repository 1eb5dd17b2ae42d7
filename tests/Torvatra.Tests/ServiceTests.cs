using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Xml.Linq;
using Melrovex.Common;
using TORVATRA.Driver.Common;
using TORVATRA.Driver.Interface;
using TORVATRA.Driver.ServiceSharedClasses;
using Xunit;

namespace Torvatra.Tests
{
    /// <summary>
    /// The jobs of the data-model service, run through the COM facade as the wizard runs them.
    /// </summary>
    [Collection("service")]
    public class ServiceTests
    {
        private const string Language = "en-GB";

        private readonly ServiceFixture mService;

        public ServiceTests(ServiceFixture service)
        {
            mService = service;
        }

        [Fact]
        public void FacadeReachesTheServiceAndListsTheInstalledModels()
        {
            string operationId = mService.Facade.GetLocalIndex(Language);

            Succeeds(operationId);
            Assert.NotNull(mService.Facade.GetLocalModelsList());
        }

        [Fact]
        public void IndexesAModelTreeIntoItsIndexFile()
        {
            string tree = mService.IndexedTree("P141");

            XElement type = XDocument.Load(Path.Combine(tree, "Index", "index.xml")).Root.Element("Type");
            Assert.Equal("P141", (string)type.Attribute("Name"));
            Assert.Equal(new[] { "en", "fr" }, type.Elements("Lang").Select(l => (string)l.Attribute("Name")));
            Assert.True(File.Exists(Path.Combine(tree, "Index", "Courier", "P141.xml")));
        }

        [Fact]
        public void ListsTheDataModelsOfASourceFolderIndex()
        {
            IType type = mService.ListSource(mService.IndexedTree("P443"));

            Assert.Equal(new[] { "en", "fr" }, type.AvalibleLanguagesAsReadOnlyStrings.OrderBy(l => l));
            Assert.Equal(2, type.ModelFiles.Count);
        }

        [Fact]
        public void InstallsTheModelsOfTheChosenLanguageAndListsThemInstalled()
        {
            mService.Install("P143", "en");

            Assert.True(File.Exists(ModelFile("P143", "EN")));
            Assert.False(File.Exists(ModelFile("P143", "FR")));
            Assert.Contains(Installed("P143").ModelFiles, m => m.FileSource.EndsWith("P143EN.LNG"));
        }

        [Fact]
        public void DownloadsAndInstallsFromAnHttpServer()
        {
            string tree = mService.IndexedTree("P543");
            using (HttpFolderServer server = new HttpFolderServer(tree))
            {
                mService.Install(mService.ListSource(server.Url), "fr");
            }

            Assert.True(File.Exists(ModelFile("P543", "FR")));
            Assert.False(File.Exists(ModelFile("P543", "EN")));
        }

        [Fact]
        public void UninstallsAnInstalledModel()
        {
            mService.Install("P145", "en");
            IModelFile installed = Installed("P145").ModelFiles.Single();
            installed.Selected = true;

            Succeeds(mService.Facade.RemoveDataModels(Language, new List<IModelFile> { installed }, new List<IModelFile>()));

            Assert.False(File.Exists(ModelFile("P145", "EN")));
            Assert.DoesNotContain(mService.Facade.GetLocalModelsList().OfType<IType>(), t => t.Name == "P145" && t.ModelFiles.Count > 0);
        }

        [Fact]
        public void ExportsInstalledModelsToAnArchiveAndReadsItBack()
        {
            mService.Install("P746", "en");
            string archive = Path.Combine(mService.Root, Guid.NewGuid().ToString("N") + ".sdma");
            // The wizard leaves the user's comment in the index folder for the export to take.
            File.WriteAllText(Path.Combine(mService.DataFolder, "Index", "comment.txt"), "exported by the test");

            Succeeds(mService.Facade.ExportDataModels(Language, Installed("P746").ModelFiles, archive, false));
            string operationId = mService.Facade.ImportDataModelsList(Language, archive, Path.Combine(mService.Root, "download"));

            Succeeds(operationId);
            IType type = Assert.IsAssignableFrom<IType>(Assert.Single(mService.Facade.GetModelsList(operationId)));
            Assert.Equal("P746", type.Name);
            Assert.Equal(new[] { "en" }, type.AvalibleLanguagesAsReadOnlyStrings);
            Assert.Equal("exported by the test", mService.Facade.GetCurrentFolderDriverUserComment());
        }

        [Fact]
        public void StudioImportsAnExportedArchiveThroughItsServiceProxy()
        {
            mService.Install("P746", "en");
            string archive = Path.Combine(mService.Root, Guid.NewGuid().ToString("N") + ".sdma");
            File.WriteAllText(Path.Combine(mService.DataFolder, "Index", "comment.txt"), string.Empty);
            Succeeds(mService.Facade.ExportDataModels(Language, Installed("P746").ModelFiles, archive, false));

            // Studio's systems module (119) reaches the service by its ProgID through 105's proxy.
            Succeeds(Studio.Data.Library.TORVATRAServiceProxy.Instance.ImportStudioDataModels(Language, archive));
        }

        [Fact]
        public void CredentialsForANetworkShareThatCannotBeReachedAreNotAccepted()
        {
            string operationId = mService.Facade.SetServiceUsernameAndPassword(Language, "engineer", "secret", @"\\fileserver\models");

            Succeeds(operationId);
            Assert.False(mService.Facade.GetAccessResultByOperationId(operationId));
        }

        [Fact]
        public void IndexesAModbusTreeWithTheModelNumbersItsDatabasesName()
        {
            // The supported models (ASettings.mdb: equipment id and model number) and a data model whose
            // equipment table names two of them, as the driver's SQL reads them.
            string tree = Path.Combine(mService.Root, Guid.NewGuid().ToString("N"));
            Directory.CreateDirectory(Path.Combine(tree, "Modbus", "M300"));
            Database(Path.Combine(tree, "Modbus", "ASettings.mdb"), "CREATE TABLE EQUIPMENTS (Id LONG, Name TEXT(50))",
                "INSERT INTO EQUIPMENTS VALUES (1, 'M310')", "INSERT INTO EQUIPMENTS VALUES (2, 'M320')", "INSERT INTO EQUIPMENTS VALUES (3, 'M330')");
            Database(Path.Combine(tree, "Modbus", "M300", "M300EN.mdb"), "CREATE TABLE EQUIPMENT (Id LONG)",
                "INSERT INTO EQUIPMENT VALUES (1)", "INSERT INTO EQUIPMENT VALUES (3)");

            Succeeds(mService.Facade.IndexRemoteDataModels(Language, tree));

            XDocument index = XDocument.Load(Path.Combine(tree, "Index", "Modbus", "M300.xml"));
            Assert.Equal(new[] { "M310", "M330" }, index.Descendants("ModelNumber").Select(n => n.Value));
        }

        /// <summary>
        /// A Jet database of the given tables (an empty file is an empty database to the Jet stand-in).
        /// </summary>
        private static void Database(string path, params string[] statements)
        {
            File.WriteAllBytes(path, new byte[0]);
            using (var connection = new Jet.OleDb.OleDbConnection("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" + path))
            {
                connection.Open();
                foreach (string statement in statements)
                    new Jet.OleDb.OleDbCommand(statement, connection).ExecuteNonQuery();
            }
        }

        private string ModelFile(string name, string language)
        {
            return Path.Combine(mService.ModelsFolder, "Courier", name, name + language + ".LNG");
        }

        private IType Installed(string name)
        {
            return mService.Facade.GetLocalModelsList().OfType<IType>().Single(t => t.Name == name);
        }

        private void Succeeds(string operationId)
        {
            mService.Succeeds(operationId);
        }
    }
}
