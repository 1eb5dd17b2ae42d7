using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Text;
using System.Xml.Linq;
using Melrovex.Common;
using Studio.Data.Model.Configuration;
using Studio.View.Module.Systems.Managers.Utils;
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
        public void StudioExportsTheDataModelsOfItsDevices()
        {
            mService.Install("P747", "en");
            mService.Install(mService.ListSource(Iec103Tree("P132", "601")), "en");
            string archive = Path.Combine(mService.Root, Guid.NewGuid().ToString("N") + ".sdma");

            // Studio's systems module (119) hands the service the system's devices through 105's proxy: here an IEC 103
            // device, its model number made of its type and model.
            DataDevice device = new DataDevice(null) { ProtocolType = 3, Type = "P132", Model = "601" };
            Assert.Equal(OperationResult.Success, Run(new DmmsExport(new[] { device }, archive)));

            string operationId = mService.Facade.ImportDataModelsList(Language, archive, Path.Combine(mService.Root, "download"));
            Succeeds(operationId);
            IType type = Assert.IsAssignableFrom<IType>(Assert.Single(mService.Facade.GetModelsList(operationId)));
            Assert.Equal("P132", type.Name);
        }

        [Fact]
        public void StudioImportsTheArchiveItExported()
        {
            mService.Install("P746", "en");
            string archive = Path.Combine(mService.Root, Guid.NewGuid().ToString("N") + ".sdma");
            Assert.Equal(OperationResult.Success, Run(new DmmsExport(Devices("P746"), archive)));
            IType installed = Installed("P746");
            installed.Selected = true;
            Succeeds(mService.Facade.RemoveDataModels(Language, installed.ModelFiles.ToList(), new List<IModelFile>()));

            Assert.Equal(OperationResult.Success, Run(new DmmsImport(archive)));

            Assert.True(File.Exists(ModelFile("P746", "EN")));
            Assert.Contains(Installed("P746").ModelFiles, m => m.FileSource.EndsWith("P746EN.LNG"));
        }

        [Fact]
        public void StudioUpdatesTheDataModelsOfItsDevicesFromTheDataModelServer()
        {
            mService.Install("P749", "en");
            // The data-model server holds a later menu file of the model.
            string type = Path.Combine(mService.SourceFolder, "Courier", "P749");
            Directory.CreateDirectory(type);
            File.WriteAllText(Path.Combine(type, "P749EN.LNG"), "Model: P749\nLanguage: English\n\nnew menu text");
            File.SetLastWriteTime(Path.Combine(type, "P749EN.LNG"), DateTime.Now.AddDays(1));
            Succeeds(mService.Facade.IndexRemoteDataModels(Language, mService.SourceFolder));

            Assert.Equal(OperationResult.Success, Run(new DmmsUpdate(Devices("P749"))));

            Assert.Contains("new menu text", File.ReadAllText(ModelFile("P749", "EN")));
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

        /// <summary>
        /// Courier devices of a system, of the given model numbers.
        /// </summary>
        private static DataDevice[] Devices(params string[] models)
        {
            return models.Select(m => new DataDevice(null) { ProtocolType = 1, Type = m, Model = m }).ToArray();
        }

        /// <summary>
        /// Runs a data-model job of Studio as its worker does once the service answers: the access check (a local
        /// file, or the data-model server), then the job.
        /// </summary>
        private static OperationResult Run(DmmsOperation operation)
        {
            operation.Init(null);
            OperationResult access = operation.CheckAccess();
            return access == OperationResult.Success ? operation.Run() : access;
        }

        /// <summary>
        /// A tree holding an IEC 103 data model of the given device type and data revision (its headers as the driver
        /// reads them) in the folder Studio's IEC 103 driver reads, indexed by the service.
        /// </summary>
        private string Iec103Tree(string type, string revision)
        {
            string tree = Path.Combine(mService.Root, Guid.NewGuid().ToString("N"));
            string folder = Path.Combine(tree, "IEC870-5-103", "S&R-103", "DMOD");
            Directory.CreateDirectory(folder);
            // A skipped classification and revision, the device header (data revision at 12, device type at 80), the
            // file header (language code at 40: English).
            string device = new string(' ', 12) + revision.PadRight(68) + type.PadRight(20);
            string file = new string(' ', 40) + "044 ";
            byte[] content = new byte[] { 4, 0, 0, 0, 0, (byte)device.Length }.Concat(Encoding.ASCII.GetBytes(device))
                .Concat(new[] { (byte)file.Length }).Concat(Encoding.ASCII.GetBytes(file)).ToArray();
            File.WriteAllBytes(Path.Combine(folder, "gpx13212." + revision), content);
            Succeeds(mService.Facade.IndexRemoteDataModels(Language, tree));
            return tree;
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
