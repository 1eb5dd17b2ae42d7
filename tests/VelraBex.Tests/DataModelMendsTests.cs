using System;
using System.IO;
using System.Text;
using System.Xml;
using DataModel;
using DataModel.G5;
using DataModel.ISaGRAF.Models;
using DataModel.iec61850;
using VelraBex.Infrastructure.Enums;
using VelraBex.Infrastructure.Services;
using Xunit;

namespace VelraBex.Tests
{
    /// <summary>
    /// DataModel (005): the device's connection events, a value binder following its parameter,
    /// SCL data types, and the logic workbench's solution file, PXF archive and configuration.
    /// </summary>
    public class DataModelMendsTests
    {
        private class Relay : Device
        {
            public Relay() : base(Guid.NewGuid())
            {
            }
        }

        [Fact]
        public void LinkLostDuringARebootIsReportedClosed()
        {
            var device = new Relay();
            int opened = 0, closed = 0;
            device.OnOpened += (d, c) => opened++;
            device.OnClosed += (d, c) => closed++;

            device.UpdateConnectionStatus(Device.ConnectionState.Connected, Device.EventCause.UserRequest);
            device.UpdateConnectionStatus(Device.ConnectionState.Rebooting, Device.EventCause.Reboot);
            device.UpdateConnectionStatus(Device.ConnectionState.Offline, Device.EventCause.GeneralError);

            Assert.Equal(1, opened);
            Assert.Equal(1, closed);
        }

        [Fact]
        public void BinderShowsTheNewDeviceValue()
        {
            var parameter = new Parameter("IPickUp") { Range = RangeType.Range, RangeOptions = new[] { "0.10", "5.00" } };
            parameter.SetDeviceValue(0, "1.20");
            var binder = new ValueBinder(parameter);
            Assert.Equal(1.2, binder.FloatValue);

            parameter.SetDeviceValue(0, "1.50");

            Assert.Equal(1.5, binder.FloatValue);
        }

        [Fact]
        public void DataTypeKeepsItsIedTypeWhenWritten()
        {
            var doc = new XmlDocument();
            doc.LoadXml(@"<SCL xmlns=""http://www.iec.ch/61850/2003/SCL""><DataTypeTemplates>
  <DAType id=""Vector_1"" iedType=""P5""><BDA name=""mag"" bType=""FLOAT32"" /></DAType>
</DataTypeTemplates></SCL>");
            var templates = new DataTypeTemplates();
            Assert.True(templates.Read(doc));

            var text = new StringBuilder();
            using (var writer = XmlWriter.Create(text, new XmlWriterSettings { OmitXmlDeclaration = true }))
            {
                templates.DATypes["Vector_1"].WriteXML(writer, new SCLSettings());
            }

            Assert.Contains("iedType=\"P5\"", text.ToString());
        }

        [Fact]
        public void SolutionFindsItsNestedProjectFolder()
        {
            var folder = TestSetup.TempFolder();
            File.WriteAllLines(Path.Combine(folder, "Demo.isasln"), new[]
            {
                "Isa Solution File, Format Version 1.00",
                "Project(\"{307ED3E6-E129-41A2-9BBC-33854E83E5F9}\") = (\"Demo\", \"Demo/Demo.acfproj\", \"{307ED3E6-E129-41A2-9BBC-33854E83E5F9}\")",
            });
            Directory.CreateDirectory(Path.Combine(folder, "Demo", "Demo"));
            File.WriteAllText(Path.Combine(folder, "Demo", "Demo.acfproj"), "<Project />");

            using (var solution = new ISaGRAFSolution(null, folder))
            {
                Assert.Equal(Path.Combine(folder, "Demo", "Demo"), solution.NestedProjDirectoryPath);
            }
        }

        private class FailingArchive : IArchiveIsagrafCreator
        {
            public bool Compress(string sourcePath, string destinationPath) => false;

            public void Decompress(string sourceFileName, string targetDirectory)
            {
            }
        }

        [Fact]
        public void PxfIsNotReportedCreatedWhenTheArchiveFails()
        {
            TestSetup.RegisterContainer();
            var folder = TestSetup.TempFolder();
            var resource = Path.Combine(folder, "Demo", "Demo", "DemoCFG1", "AdvancedLogic");
            Directory.CreateDirectory(resource);
            File.WriteAllLines(Path.Combine(folder, "Demo.isasln"), new[]
            {
                "Project(\"{307ED3E6-E129-41A2-9BBC-33854E83E5F9}\") = (\"Demo\", \"Demo/Demo.acfproj\", \"{307ED3E6-E129-41A2-9BBC-33854E83E5F9}\")",
            });
            File.WriteAllText(Path.Combine(folder, "Demo", "Demo.acfproj"), "<Project />");
            File.WriteAllText(Path.Combine(folder, "Demo", "Demo", "Summary.xml"), "<Summary />");
            File.WriteAllText(Path.Combine(folder, "Demo", "Demo", "DemoCFG1", "DemoCFG1_NetworkConf.xtc"), "");
            foreach (var name in new[] { "AdvancedLogic_Conf.xtc", "AdvancedLogic_SymbolsTarget.xtc", "DwlOrder.txt", "Compile.ics" })
            {
                File.WriteAllText(Path.Combine(resource, name), "COMPILED");
            }

            using (var solution = new ISaGRAFSolution(null, folder))
            {
                Assert.NotNull(solution.Config);
                Assert.False(new PXFCreator(TestSetup.TempFolder(), solution).CreatePXF(new FailingArchive()));
            }
        }

        [Fact]
        public void ConfigurationWithAnUnreadableResourceFileFailsToLoad()
        {
            TestSetup.RegisterContainer();
            var folder = TestSetup.TempFolder();
            var configuration = Path.Combine(folder, "DemoCFG1.isaxml");
            File.WriteAllText(configuration, "<Configuration Name=\"DemoCFG1\"><Resource Name=\"AdvancedLogic\" /></Configuration>");
            Directory.CreateDirectory(Path.Combine(folder, "AdvancedLogic"));
            File.WriteAllText(Path.Combine(folder, "AdvancedLogic", "AdvancedLogic.isaxml"), "<Resource Name=");

            Assert.Throws<InvalidOperationException>(() => new PxfConfiguration(configuration));
        }
    }
}
