using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using DataModel.G5;
using RelayCom.VepsetStack;
using VelraBex.Common;
using VelraBex.Common.Common;
using VelraBex.Common.Common.Utils;
using VelraBex.Infrastructure.Enums;
using VelraBex.Infrastructure.Enums.Comparison;
using VelraBex.Services.Domain.Comparison;
using VelraBex.Services.Domain.Synchronization;
using VelraBex.Services.Interfaces;
using Xunit;

namespace VelraBex.Tests
{
    public class ServicesTests
    {
        private static readonly string[] Current = { "0.10", "5.00" };
        // Three options: a two-option choice is a check box, whose converter is WPF (not loadable under Mono).
        private static readonly string[] OffOn = { "Off", "On", "Blocked" };

        public ServicesTests()
        {
            TestSetup.RegisterContainer();
        }

        private static ParameterDB Relay(string name, string pickUp, string mode) =>
            TestSetup.Configuration(name, "VS_Protection",
                ("IPickUp", RangeType.Range, Current, pickUp),
                ("Mode", RangeType.Set, OffOn, mode));

        /// <summary>
        /// An output matrix view: each row (input) connects to the outputs whose bits are set.
        /// (Value views are not compared here: every value comparison converts check box values
        /// with DataModel's WPF converter, which cannot load under Mono.)
        /// </summary>
        private static ParameterDB Matrix(string name, string di1, string di2)
        {
            var db = new ParameterDB(new Device(name));
            var view = db.AddMenu("VS_OutputMatrix", "Output matrix", DataModel.G5.ParameterFlag.CheckboxMatrix).VS_DBItem;
            view.RangeOptions = new[] { "T1", "T2" };
            db.AddItem(view, "DI1", "Digital input 1", RangeType.None, null, 0, 2).SetDeviceValue(di1, false);
            db.AddItem(view, "DI2", "Digital input 2", RangeType.None, null, 0, 2).SetDeviceValue(di2, false);
            return db;
        }

        [Fact]
        public void ComparisonFindsTheDifferentConnection()
        {
            var service = IoC.Resolve<IComparisonService>();

            var model = service.GetComparisonModel(Matrix("A", "1", "2"), "A", Matrix("B", "1", "0"), "B",
                new List<DescriptedFolder>(), new string[0], new string[0], false);

            var matrix = model.Folders.SelectMany(f => f.Groups).Single(g => g.Name == "VS_OutputMatrix").Parameters.OfType<MatrixModel>().Single();
            var same = matrix.Connections.Single(c => c.Input.Name == "DI1" && c.Output.Name == "T1");
            var leftOnly = matrix.Connections.Single(c => c.Input.Name == "DI2" && c.Output.Name == "T2");
            Assert.Equal(MatrixConnectionType.Value, same.LeftConnectionType);
            Assert.Equal(MatrixConnectionType.Value, same.RightConnectionType);
            Assert.Equal(MatrixConnectionType.Value, leftOnly.LeftConnectionType);
            Assert.Equal(MatrixConnectionType.Empty, leftOnly.RightConnectionType);
        }

        [Fact]
        public void SynchronizationTakesTheViewValue()
        {
            var source = Relay("A", "1.20", "Off");
            var destination = Relay("B", "1.50", "On");
            var metadata = new SynchronizationMetadata
            {
                Parameters = new List<SynchronizedParameter> { new SynchronizedSimpleParameter("Mode") { Value = "Off" } },
                SourceConfigurationDatabase = source,
                DestinationConfigurationDatabase = destination,
                SynchronizationOperationType = CopyOperationType.Analysis,
                TaskHandler = new SingleTaskHandler(destination.Device, false),
                MessageLogger = new MessageLogger(),
                IsFile2FileSync = true
            };

            IoC.Resolve<ISynchronizationService>().SynchronizeParameters(metadata);

            Assert.Equal("Off", destination.FindDBItem("Mode").GetUserValue(0));
            Assert.Equal("1.50", destination.FindDBItem("IPickUp").GetUserValue(0));
        }

        [Fact]
        public void CopyGroupTakesTheValuesOfTheView()
        {
            var source = Relay("A", "1.20", "Off");
            var destination = Relay("B", "1.50", "On");
            var logger = new MessageLogger();

            var status = IoC.Resolve<IDeviceService>().CopyToAnotherView(source, destination, source.FindPGroup("VS_Protection"),
                new SingleTaskHandler(destination.Device, false), logger, CopyOperationType.Defineval);

            Assert.Equal(CopyTaskStatus.Ok, status);
            Assert.Equal("1.20", destination.FindDBItem("IPickUp").GetUserValue(0));
            Assert.Equal("Off", destination.FindDBItem("Mode").GetUserValue(0));
            Assert.Contains(logger.Messages, m => m.Type == TaskTreeItemType.Info);
        }

        private static ParameterDB Logic(string name, params string[] outputs)
        {
            var db = new ParameterDB(new Device(name));
            var view = db.AddMenu("VS_Logic", "Logic", ParameterFlag.LogmatElement).VS_DBItem;
            foreach (var output in outputs)
            {
                db.AddItem(view, output, output, RangeType.None, null, 0, 2, DBItem.ItemType.matrix).SetDeviceValue(1, "1", false);
            }

            return db;
        }

        [Fact]
        public void CopyLogicClearsTheConnectionOfOutputsOnlyTheDestinationHas()
        {
            var source = Logic("A", "OMC_LMatrix1");
            var destination = Logic("B", "OMC_LMatrix1", "OMC_LMatrix2");

            var status = IoC.Resolve<IDeviceService>().CopyToAnotherView(source, destination, source.FindPGroup("VS_Logic"),
                new SingleTaskHandler(destination.Device, false), new MessageLogger(), CopyOperationType.Defineval);

            Assert.Equal(CopyTaskStatus.Ok, status);
            Assert.Equal("1", destination.FindDBItem("OMC_LMatrix1").GetUserValue(1));
            Assert.Equal("0", destination.FindDBItem("OMC_LMatrix2").GetUserValue(1));
        }

        [Fact]
        public void ValueArraysOfDifferentCountsAreChanged()
        {
            Assert.True(ParameterValuesHelper.CheckChangesIgnoreCase(new[] { "a", "b" }, new[] { "A" }));
            Assert.False(ParameterValuesHelper.CheckChangesIgnoreCase(new[] { "a", "b" }, new[] { "A", "B" }));
        }

        [Fact]
        public void CopyToMissingViewIsAnError()
        {
            var source = Relay("A", "1.20", "Off");
            var destination = TestSetup.Configuration("B", "VS_Other", ("Mode", RangeType.Set, OffOn, "On"));
            var logger = new MessageLogger();

            var status = IoC.Resolve<IDeviceService>().CopyToAnotherView(source, destination, source.FindPGroup("VS_Protection"),
                new SingleTaskHandler(destination.Device, false), logger, CopyOperationType.Defineval);

            Assert.Equal(CopyTaskStatus.Error, status);
            Assert.Contains(logger.Messages, m => m.Type == TaskTreeItemType.Error);
        }

        [Fact]
        public void CopyToReadOnlyViewIsAnErrorAndKeepsItsValues()
        {
            var source = Relay("A", "1.20", "Off");
            var destination = Relay("B", "1.50", "On");
            destination.FindDBItem("IPickUp").Parameter.IsReadOnly = true;
            destination.FindDBItem("Mode").Parameter.IsReadOnly = true;

            var status = IoC.Resolve<IDeviceService>().CopyToAnotherView(source, destination, source.FindPGroup("VS_Protection"),
                new SingleTaskHandler(destination.Device, false), new MessageLogger(), CopyOperationType.Defineval);

            Assert.Equal(CopyTaskStatus.Error, status);
            Assert.Equal("1.50", destination.FindDBItem("IPickUp").GetUserValue(0));
        }

        [Fact]
        public void ConvertKeepsValuesTheTargetCannotTake()
        {
            var source = TestSetup.Configuration("A", "VS_Protection",
                ("IPickUp", RangeType.Range, new[] { "0.10", "10.00" }, "9.00"),
                ("Mode", RangeType.Set, OffOn, "Off"));
            var destination = Relay("B", "1.50", "On");
            var logger = new MessageLogger();

            var result = IoC.Resolve<IDeviceService>().ConvertAllToAnotherConfig(source, destination, new string[0],
                new SingleTaskHandler(destination.Device, false), logger);

            Assert.Equal("Off", destination.FindDBItem("Mode").GetUserValue(0));
            Assert.Equal("1.50", destination.FindDBItem("IPickUp").GetUserValue(0));
            Assert.Equal(TaskTreeItemType.Warning, result);
            Assert.Contains(logger.Messages, m => m.Type == TaskTreeItemType.Warning);
        }

        private static ParameterDB AdvancedLogic(string name, params string[] programFiles)
        {
            var db = new ParameterDB(new Device(name));
            db.AddMenu("VS_AdvancedLogic", "Advanced logic", ParameterFlag.ADVANCED_LOGIC_UI);
            db.ConfigurationStructure = new ConfigurationStructure(Guid.NewGuid(), (string)null);
            foreach (var file in programFiles)
            {
                File.WriteAllText(Path.Combine(db.ConfigurationStructure.P5AdvancedTempPath, file), "PROGRAM " + name);
            }

            db.ConfigurationStructure.ReadFiles();
            return db;
        }

        [Fact]
        public void AdvancedLogicWithAProgramFileOnlyOnTheRightIsDifferent()
        {
            var left = AdvancedLogic("A", "Main.st");
            var right = AdvancedLogic("B", "Main.st", "Timer.st");
            File.Copy(Path.Combine(left.ConfigurationStructure.P5AdvancedTempPath, "Main.st"), Path.Combine(right.ConfigurationStructure.P5AdvancedTempPath, "Main.st"), true);

            var model = IoC.Resolve<IComparisonService>().GetComparisonModel(left, "A", right, "B",
                new List<DescriptedFolder>(), new string[0], new string[0], false);

            var group = model.Folders.SelectMany(f => f.Groups).Single(g => g.Name == "VS_AdvancedLogic");
            Assert.Equal(ComparisonStatus.Different, group.GetGroupComparisonStatus());
        }

        [Fact]
        public void SynchronizationGoesOnWhenTheDestinationLacksAListOrDataConfiguration()
        {
            var source = Relay("A", "1.20", "Off");
            var destination = Relay("B", "1.50", "On");
            var metadata = new SynchronizationMetadata
            {
                Parameters = new List<SynchronizedParameter>
                {
                    new SynchronizedProfibusParameter("ProfibusDataMap"),
                    new SynchronizedIec103DataConfigParameter("VS_Iec103DataConfig") { Values = new[] { "0" } }
                },
                SourceConfigurationDatabase = source,
                DestinationConfigurationDatabase = destination,
                SynchronizationOperationType = CopyOperationType.Analysis,
                TaskHandler = new SingleTaskHandler(destination.Device, false),
                MessageLogger = new MessageLogger(),
                IsFile2FileSync = true
            };

            Assert.Null(Record.Exception(() => IoC.Resolve<ISynchronizationService>().SynchronizeParameters(metadata)));
        }

        [Fact]
        public void ProfibusEntryRunningPastTheListIsNotCopied()
        {
            ProfibusListEntry Free() => new ProfibusListEntry { Values = new[] { "-", "-", "-", "0" } };
            var entry = new SynchronizedProfibusEntryParameter { Offset = "2", Length = 2, Value = "1" };
            var checker = new ProfibusCopyRuleChecker(new ProfibusList { Entries = new[] { Free(), Free(), Free() } }, new[] { entry });

            Assert.False(checker.CanCopy(entry));
        }
    }
}
