using System.Drawing;
using Studio.Data.Model;
using Studio.Data.Model.Configuration;
using Studio.View.Module.General.TLV;
using Studio.View.Module.Systems.TLV;
using Xunit;

namespace SystemsModule.Tests
{
    public class ImportSelectionTests
    {
        [Fact]
        public void ImportAtVoltageLevel_GreysTheLevelsAboveABay_AndLeavesTheBayChoosable()
        {
            TestEnvironment.Init();
            DataStorage storage = new DataStorage("System", string.Empty, TestEnvironment.EventLogFolder, null);
            DataSubStation substation = new DataSubStation(-1, "S1", string.Empty, storage);
            DataVoltageLevel voltageLevel = new DataVoltageLevel(-1, "V1", string.Empty, substation);
            DataBay bay = new DataBay(-1, "B1", string.Empty, voltageLevel);
            storage.Elements.Add(substation);
            substation.Elements.Add(voltageLevel);
            voltageLevel.Elements.Add(bay);
            var model = new SelectableTLVModel(SystemStructureLevelEnum.VoltageLevel, TestEnvironment.General.NodeHelpers, new ImportNodeSelector(), SelectableTLVModel.SelectableTLVModelFilter.NotSpecified);
            model.Insert(storage);

            Assert.Equal(Color.Gray, model.FindNodeInFlatList(substation).ForeColor);
            Assert.Equal(Color.Gray, model.FindNodeInFlatList(voltageLevel).ForeColor);
            Assert.Equal(Color.Black, model.FindNodeInFlatList(bay).ForeColor);
            Assert.True(model.FindNodeInFlatList(bay).IsActive);
        }
    }
}
