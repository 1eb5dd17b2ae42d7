using System;
using System.IO;
using System.Linq;
using System.Text;
using ISaGRAF.Acf;
using ISaGRAF.Acf.Core.Shell;
using ISaGRAF.ISaGRAF5.Control.Iec61131;
using IsagrafAutomatedImportExportAddin;
using log4net;
using Xunit;

namespace VelraBex.Tests
{
    /// <summary>
    /// The workbench add-in's export and import, run as the workbench runs it (the arguments the
    /// suite passes on the command line), in the stand-in workbench.
    /// </summary>
    public class ImportExportTests
    {
        private static string Encode(string path) => Convert.ToBase64String(Encoding.UTF8.GetBytes(path));

        private static Isa5Library Library(string name, string folder)
        {
            var library = new Isa5Library(name, Path.Combine(folder, name + ".sln"));
            var configuration = new Isa5Configuration("Config1");
            library.Configurations.Add(configuration);
            configuration.Resources.Add(new Isa5Resource("Res1"));
            return library;
        }

        [Fact]
        public void ExportedLogicIsImportedIntoAnotherProject()
        {
            var folder = TestSetup.TempFolder();
            var source = Library("Source", folder);
            var resource = (Isa5Resource)source.Configurations[0].Resources[0];
            resource.Pous.Add(new Isa5Pou("Main") { Body = "Q := A AND B;" });
            var target = Library("Target", folder);
            var solution = new AcfSolution();
            solution.Projects.Add(source);
            solution.Projects.Add(target);
            var shell = new AcfUIShell();
            var logger = LogManager.GetLogger(typeof(ImportExportTests));
            var archive = Path.Combine(folder, "logic.zip");
            IAcfServiceProviderElement Find(string name) => name == "Source" ? source : name == "Target" ? (IAcfServiceProviderElement)target : null;

            ImportExportAddin.Execute("epro.export:" + Encode(archive) + "epro.project:Source", solution, shell, Find, logger);
            ImportExportAddin.Execute("epro.import:" + Encode(archive) + "epro.project:Target", solution, shell, Find, logger);

            Assert.Empty(shell.Errors);
            Assert.True(File.Exists(archive));
            var imported = ((Isa5Resource)target.Configurations.Single().Resources.Single()).Pous.Single();
            Assert.Equal("Main", imported.Name);
            Assert.Equal("Q := A AND B;", imported.Body);
        }

        [Fact]
        public void UnknownProjectIsReported()
        {
            var shell = new AcfUIShell();

            var done = ImportExportAddin.Execute("epro.project:Nothing", new AcfSolution(), shell, name => null, null);

            Assert.False(done);
            Assert.Single(shell.Errors);
        }
    }
}
